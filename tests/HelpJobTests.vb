<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class HelpJobTests
    ''' <summary>
    ''' A fresh GUID-named folder under the temp path keeps tests from seeing each other's files.
    ''' </summary>
    Friend Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    End Function

    ''' <summary>
    ''' Writes a help config and the local help folder of its help files into folder, and
    ''' returns that local help folder.
    ''' </summary>
    Friend Shared Function WriteLocalHelp(folder As String) As String
        ' Demo and Own read from the local folder, and Own carries its own topic 7. Web and Secure
        ' have only web addresses, with Web using "#" and a start page named in Default.
        Dim pages = Directory.CreateDirectory(Path.Combine(folder, "local")).FullName
        File.WriteAllText(Path.Combine(folder, HelpConfig.FilenameHelpconfig),
            "<HelpConfig><Settings /><HelpFiles>
                <HelpFile Config=""Demo"" Title=""Demo Hilfe"" LocalURL=""local"" />
                <HelpFile Config=""Own"" LocalURL=""local""><Topics><Topic ID=""7"" FileName=""own.html"" /></Topics></HelpFile>
                <HelpFile Config=""Web"" WebURL=""web"" Default=""start.html"" UrlSeparator=""#""><Topics><Topic ID=""7"" FileName=""own.html"" /></Topics></HelpFile>
                <HelpFile Config=""Secure"" WebURL=""https://secure.helpportal.example/help""><Topics><Topic ID=""7"" FileName=""own.html"" /></Topics></HelpFile>
            </HelpFiles></HelpConfig>")
        ' ID 9 appears twice on purpose, for the duplicate case in TopicRulesPickThePage.
        File.WriteAllText(Path.Combine(pages, "Topic.xml"), "<Topic ID=""7"" FileName=""page7.html"" /><Topic ID=""9"" FileName=""a.html"" /><Topic ID=""9"" FileName=""b.html"" />")
        Return pages
    End Function

    <Fact>
    Public Sub LocalHelpGivesTitleAndTopicPage()
        Dim root = NewFolder()
        ' The help is written under "de" to match the culture passed below.
        Dim pages = WriteLocalHelp(Directory.CreateDirectory(Path.Combine(root, "de")).FullName)

        ' True keeps the lookup on local files. The online tests pass False to fetch the config
        ' first.
        Dim help = New HelpConfig(Path.Combine(root, "Demo"), root, 0, "de", True)

        Assert.Equal("Demo Hilfe", help.HelpFile.GetTitle())
        ' Topic 7 resolves through Topic.xml to page7.html. Topic 8 is listed nowhere, so
        ' index.html in the same folder is used.
        Assert.Equal(New Uri(Path.Combine(pages, "page7.html")), help.GetUri(7))
        Assert.Equal(New Uri(Path.Combine(pages, "index.html")), help.GetUri(8))
    End Sub

    <Fact>
    Public Sub ReleaseExeWithoutArgumentsWritesUsageFile()
        ' The test program runs the built help executable under mono without arguments and waits
        ' up to 60000 ms. Deleting ReadMe.txt beforehand proves the run wrote it anew with its
        ' usage text.
        Dim exe = GetType(HelpConfig).Assembly.Location
        Dim readMe = Path.Combine(Path.GetDirectoryName(exe), "ReadMe.txt")
        File.Delete(readMe)

        Using program = Diagnostics.Process.Start("mono", $"""{exe}""")
            Assert.True(program.WaitForExit(60000))
        End Using

        Assert.Contains(" -config [ConfigName]", File.ReadAllText(readMe))
    End Sub
End Class

Public Class HelpLookupTests
    <Fact>
    Public Sub HelpFolderIsCultureSubfolderElseSiblingCultureFolderElseItself()
        Dim root = HelpJobTests.NewFolder()
        Dim sibling = HelpJobTests.WriteLocalHelp(Directory.CreateDirectory(Path.Combine(root, "de")).FullName)
        Dim itself = HelpJobTests.WriteLocalHelp(root)

        ' root/app has no help and no "de" subfolder of its own, so the "de" folder beside it
        ' serves. With "fr" no culture folder exists, so root itself serves.
        Assert.Equal(New Uri(Path.Combine(sibling, "page7.html")), New HelpConfig(Path.Combine(root, "app", "Demo"), Path.Combine(root, "app"), 0, "de", True).GetUri(7))
        Assert.Equal(New Uri(Path.Combine(itself, "page7.html")), New HelpConfig(Path.Combine(root, "Demo"), root, 0, "fr", True).GetUri(7))
    End Sub

    <Fact>
    Public Sub TopicRulesPickThePage()
        ' An empty culture takes the help straight from folder.
        Dim folder = HelpJobTests.NewFolder()
        Dim pages = HelpJobTests.WriteLocalHelp(folder)

        ' Two topics with ID 9 give the default page.
        Assert.Equal(New Uri(Path.Combine(pages, "index.html")), New HelpConfig(Path.Combine(folder, "Demo"), folder, 0, "", True).GetUri(9))
        ' The config's own topics win over Topic.xml.
        Assert.Equal(New Uri(Path.Combine(pages, "own.html")), New HelpConfig(Path.Combine(folder, "Own"), folder, 0, "", True).GetUri(7))
        ' No local folder for Web: its online address, with its own separator.
        Assert.Equal("http://www.helpportal.example/help/web/start.html#own.html", New HelpConfig(Path.Combine(folder, "Web"), folder, 0, "", True).GetUri(7).OriginalString)
        ' An absolute https address stands as it is.
        Assert.Equal("https://secure.helpportal.example/help/index.html?own.html", New HelpConfig(Path.Combine(folder, "Secure"), folder, 0, "", True).GetUri(7).OriginalString)
    End Sub

    <Fact>
    Public Sub UrlCombineJoinsWithOneSlash()
        ' The four pairs cover each mix of a trailing slash on the first part and a leading slash
        ' on the second.
        For Each pair In {({"a", "b"}), ({"a/", "b"}), ({"a", "/b"}), ({"a/", "/b"})}
            Assert.Equal("a/b", Helper.UrlCombine(pair(0), pair(1)))
        Next
    End Sub
End Class
