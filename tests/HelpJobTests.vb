<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class HelpJobTests
    Friend Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    End Function

    <Fact>
    Public Sub LocalHelpGivesTitleAndTopicPage()
        Dim root = NewFolder()
        Dim pages = Directory.CreateDirectory(Path.Combine(root, "de", "local")).FullName
        File.WriteAllText(Path.Combine(root, "de", HelpConfig.FilenameHelpconfig),
            "<HelpConfig><Settings UseOnlineHelp=""false"" /><HelpFiles><HelpFile Config=""Demo"" Title=""Demo Hilfe"" LocalURL=""local"" /></HelpFiles></HelpConfig>")
        File.WriteAllText(Path.Combine(pages, "Topic.xml"), "<Topic ID=""7"" FileName=""page7.html"" />")

        Dim help = New HelpConfig(Path.Combine(root, "Demo"), root, 0, "de", True)

        Assert.Equal("Demo Hilfe", help.HelpFile.GetTitle())
        Assert.Equal(New Uri(Path.Combine(pages, "page7.html")), help.GetUri(7))
        Assert.Equal(New Uri(Path.Combine(pages, "index.html")), help.GetUri(8))
    End Sub

    <Fact>
    Public Sub ReleaseExeWithoutArgumentsWritesUsageFile()
        Dim exe = GetType(HelpConfig).Assembly.Location
        Dim readMe = Path.Combine(Path.GetDirectoryName(exe), "ReadMe.txt")
        File.Delete(readMe)

        Using program = Diagnostics.Process.Start("mono", $"""{exe}""")
            Assert.True(program.WaitForExit(60000))
        End Using

        Assert.Contains(" -config [ConfigName]", File.ReadAllText(readMe))
    End Sub
End Class
