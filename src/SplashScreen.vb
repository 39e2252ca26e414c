''' <summary>
''' Shows the application's title while the help is looked up. Main runs no message loop
''' meanwhile, so the form handles its pending messages, its painting too, once it is shown.
''' </summary>
Public Class SplashScreen
    Private Sub SplashScreen_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.lblTitle.Text = My.Application.Info.Title
    End Sub

    Protected Overrides Sub SetVisibleCore(value As Boolean)
        MyBase.SetVisibleCore(value)
        If value Then Application.DoEvents()
    End Sub
End Class
