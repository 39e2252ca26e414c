''' <summary>
''' Each test points the default web proxy at a local portal process, or at a free port where
''' nothing listens, and builds a HelpConfig for the management config under number 700. Passing
''' False makes the constructor fetch the help config into the empty folder. Topic 1002 then maps to
''' an online start page that uses a "?" separator. With True and no local help folder, the same
''' online address comes back. When the portal cannot be reached, the config file still exists
''' afterwards, and a config already on disk is kept and read. GetUri then throws an InfoException
''' carrying the HelpNotAvailable text, and the log's last line names the Topic.xml address it
''' tried. DefaultWebProxy is shared static state that each test overwrites, which is one reason
''' parallel test runs are switched off.
''' </summary>
Public Class OnlineHelpTests
    Private Const StartPage = "http://www.helpportal.example/help/700/management/index.html?start.html"

    <Fact>
    Public Sub OnlineHelpDownloadsConfigAndGivesOnlineAddress()
        Using New PortalStandIn()
            Dim folder = HelpJobTests.NewFolder()
            Dim help = New HelpConfig(Path.Combine(folder, "CynoDor_Management"), folder, 700, "", False)

            Assert.True(File.Exists(Path.Combine(folder, HelpConfig.FilenameHelpconfig)))
            Assert.Equal("CynoDor Verwaltung", help.HelpFile.GetTitle())
            Assert.Equal(StartPage, help.GetUri(1002).OriginalString)
        End Using
    End Sub

    <Fact>
    Public Sub OfflineWithoutLocalHelpFolderSwitchesToOnlineAddress()
        Using New PortalStandIn()
            Dim folder = HelpJobTests.NewFolder()
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "portal", "Help", HelpConfig.FilenameHelpconfig), Path.Combine(folder, HelpConfig.FilenameHelpconfig))
            Dim help = New HelpConfig(Path.Combine(folder, "CynoDor_Management"), folder, 700, "", True)

            Assert.Equal(StartPage, help.GetUri(1002).OriginalString)
        End Using
    End Sub

    <Fact>
    Public Sub UnreachablePortalEndsInHelpNotAvailable()
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", PortalStandIn.FreePort())
        Dim folder = HelpJobTests.NewFolder()
        Dim help = New HelpConfig(Path.Combine(folder, "CynoDor_Management"), folder, 700, "", False)

        Assert.True(File.Exists(Path.Combine(folder, HelpConfig.FilenameHelpconfig)))
        Dim shown = Assert.Throws(Of Fehler.InfoException)(Function() help.GetUri(1002))
        Assert.Equal(Global.CynoDor.Help.My.Resources.HelpNotAvailable, shown.Message)
        Assert.Contains("http://www.helpportal.example/Help/700/CynoDor_Management/Topic.xml", File.ReadLines(ErrorTests.LogFile).Last())
    End Sub

    <Fact>
    Public Sub UnreachablePortalKeepsTheLocalConfig()
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", PortalStandIn.FreePort())
        Dim folder = HelpJobTests.NewFolder()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "portal", "Help", HelpConfig.FilenameHelpconfig), Path.Combine(folder, HelpConfig.FilenameHelpconfig))

        Assert.Equal("CynoDor Verwaltung", New HelpConfig(Path.Combine(folder, "CynoDor_Management"), folder, 700, "", False).HelpFile.GetTitle())
    End Sub
End Class
