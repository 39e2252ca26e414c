''' <summary>
''' Starts the help portal stand-in (stubs/HelpPortal) with its sample portal on a free local
''' port, and makes it the default web proxy, as http_proxy does for the program.
''' </summary>
Friend Class PortalStandIn
    Implements IDisposable

    Private ReadOnly portal As Diagnostics.Process

    Public Sub New(Optional credentials As String = "")
        Dim port = FreePort()
        portal = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", $"HelpPortal.exe portal {port} {credentials}") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' The stand-in writes its first line once it listens.
        portal.StandardOutput.ReadLine()
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", port)
    End Sub

    Public Shared Function FreePort() As Integer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        portal.Kill()
        portal.Dispose()
    End Sub
End Class
