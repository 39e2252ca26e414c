''' <summary>
''' Started with a user and password, the portal answers 407 until a request carries the matching
''' Proxy-Authorization header. Helper.DownloadFile is expected to open a UserPasswordDLG on that
''' answer. AnswerSignIn must arm its timer before the download, because the download blocks until
''' the dialog closes. The timer's ticks keep arriving while the dialog's own modal message loop
''' runs. Pressing OK lets the second request through and the file holds the config. Cancelling lets
''' a WebException with status 407 come out.
''' </summary>
Public Class ProxySignInTests
    Private Const ConfigAddress = "http://www.helpportal.example/Help/CynoDor_HelpConfig.xml"

    <Fact>
    Public Sub SignInDialogLetsTheSecondTryThrough()
        Using New PortalStandIn("anna:geheim")
            Dim target = Path.Combine(HelpJobTests.NewFolder(), HelpConfig.FilenameHelpconfig)
            AnswerSignIn(True)

            Helper.DownloadFile(ConfigAddress, target)

            Assert.Contains("CynoDor_Management", File.ReadAllText(target))
        End Using
    End Sub

    <Fact>
    Public Sub CancelledSignInLeavesTheSecondTryFailing()
        Using New PortalStandIn("anna:geheim")
            Dim target = Path.Combine(HelpJobTests.NewFolder(), HelpConfig.FilenameHelpconfig)
            AnswerSignIn(False)

            Dim failed = Assert.Throws(Of Net.WebException)(Sub() Helper.DownloadFile(ConfigAddress, target))
            Assert.Equal(Net.HttpStatusCode.ProxyAuthenticationRequired, CType(failed.Response, Net.HttpWebResponse).StatusCode)
        End Using
    End Sub

    ''' <summary>
    ''' Fills in the dialog as soon as it is open and presses OK or Abbrechen.
    ''' </summary>
    Private Shared Sub AnswerSignIn(pressOk As Boolean)
        ' A 100 ms Windows Forms timer polls the open forms. It is disposed on the first tick that
        ' finds the dialog, so the dialog is answered only once.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.OfType(Of UserPasswordDLG)().FirstOrDefault()
                If dialog Is Nothing Then Return
                timer.Dispose()
                dialog.txtUser.Text = "anna"
                dialog.txtPassword.Text = "geheim"
                If pressOk Then dialog.btnOk.PerformClick() Else dialog.btnCancel.PerformClick()
            End Sub
        timer.Start()
    End Sub
End Class
