Namespace Fehler
    ''' <summary>
    ''' Warning without logging
    ''' </summary>
    Public Class WarningException
        Inherits Exception
        ''' <summary>
        ''' Message.Show displays only this message, in a warning dialog rather than an error
        ''' dialog.
        ''' </summary>
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Info without logging
    ''' </summary>
    Public Class InfoException
        Inherits Exception
        ''' <summary>
        ''' Message.Show displays only this message, in an information dialog.
        ''' </summary>
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
