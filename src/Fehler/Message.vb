' Shows an exception to the user in a modal dialog. WarningException and InfoException display
' only their message with a warning or information icon; any other exception is wrapped in Info
' and shown as an error containing only its message. If building or showing the dialog fails, a
' plain error box with ex.ToString is shown instead.
Namespace Fehler
    Public Class Message

#Region "Öffentliche Methoden (Meldung anzeigen,loggen)"

#Region "Variante 1 - Exception"
        ''' <summary>
        ''' Variante 2 - Exception
        ''' </summary>
        ''' <param name="ex"></param>
        Public Shared Sub Show(ex As Exception)
            Try
                ' - Warning
                If TypeOf ex Is Fehler.WarningException Then
                    MessageBox.ShowWarning(ex.Message)

                    '- Info
                ElseIf TypeOf ex Is Fehler.InfoException Then
                    MessageBox.ShowInfo(ex.Message)

                Else
                    Show(New Info(ex))
                End If
            Catch fe As Exception
                ' The fallback shows the full ToString text, including the stack, with an empty
                ' title.
                System.Windows.Forms.MessageBox.Show(ex.ToString, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        End Sub
#End Region

#Region "Variante 2 - Info "

        Private Shared Sub Show(info As Info)
            ' StackDetail.None reduces the text to the exception's own message followed by a line
            ' break.
            MessageBox.ShowError(info.GetMessage(Fehler.Info.StackDetail.None))
        End Sub

#End Region


#End Region


        Private Class MessageBox

#Region "MessageBox.ShowMessage"
            ''' <summary>
            ''' ShowMessagBox
            ''' </summary>
            ''' <param name="msg">Meldung als String</param>
            Public Shared Sub ShowWarning(msg As String)
                Show(msg, MessageBoxIcon.Warning)
            End Sub

            Public Shared Sub ShowInfo(msg As String)
                Show(msg, MessageBoxIcon.Information)
            End Sub

            Public Shared Sub ShowError(msg As String)
                Show(msg, MessageBoxIcon.Error)
            End Sub

            Private Shared Function Show(msg As String, icon As MessageBoxIcon) As DialogResult
                ' Every dialog uses the application title and a single OK button; the returned
                ' DialogResult is ignored by all three wrappers.
                Return System.Windows.Forms.MessageBox.Show(msg, My.Application.Info.Title, MessageBoxButtons.OK, icon)
            End Function

#End Region

        End Class

    End Class
End Namespace
