''' <summary>
''' Shows the help page: the caption is the help's title, the browser opens the address.
''' </summary>
Public Class WebBrowserForm
    Public Sub New(title As String, uri As Uri)
        Me.InitializeComponent()
        Me.Text = title
        Me.WebBrowser1.Url = uri
    End Sub
End Class
