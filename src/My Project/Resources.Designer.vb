Namespace My.Resources

    ''' <summary>
    ''' Reads the strings of Resources.resx for the current UI culture.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CynoDor.Help.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' Format, {0} = the address of the Topic.xml whose download failed.
        ''' </summary>
        Friend ReadOnly Property HelpCanNotBeLoad() As String
            Get
                Return ResourceManager.GetString("HelpCanNotBeLoad")
            End Get
        End Property

        Friend ReadOnly Property HelpNotAvailable() As String
            Get
                Return ResourceManager.GetString("HelpNotAvailable")
            End Get
        End Property

        ''' <summary>
        ''' Format, {0} = the topic ID whose FileName is empty.
        ''' </summary>
        Friend ReadOnly Property InvalidTopic() As String
            Get
                Return ResourceManager.GetString("InvalidTopic")
            End Get
        End Property
    End Module
End Namespace
