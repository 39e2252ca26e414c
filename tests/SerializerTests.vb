Imports CynoDor.Help.Serializer

Public Class SerializerTests
    <Fact>
    Public Sub GetHelpFileMatchesConfigInAnyCaseElseMakesAnEntryFromTheName()
        ' The single entry is stored in mixed case, and the lookup below finds it in other casing.
        Dim files = New HelpFiles With {.HelpFileList = New List(Of HelpFile) From {New HelpFile With {.Config = "CynoDor_Management", .Title = "Verwaltung"}}}

        Assert.Equal("Verwaltung", files.GetHelpFile("cynodor_MANAGEMENT").GetTitle())
        ' An unknown name yields a made-up entry. Its title has underscores turned into spaces,
        ' and its web address appends the name to the given root.
        Dim unknown = files.GetHelpFile("Other_Help")
        Assert.Equal("Other Help", unknown.GetTitle())
        Assert.Equal("http://root/Other_Help", unknown.GetWebURL("http://root/"))
    End Sub

    <Fact>
    Public Sub SerializedConfigReadsBackWithItsHelpFilesAndTopics()
        Dim config = New Serializer.HelpConfig With {
            .Settings = New Settings(),
            .HelpFiles = New HelpFiles With {.HelpFileList = New List(Of HelpFile) From {
                New HelpFile With {.Config = "Demo", .Topics = New Topics With {.TopicList = New List(Of Topic) From {New Topic With {.ID = 7, .FileName = "page7.html"}}}}}}}

        ' A round trip through Serialize and Deserialize must keep the nested help files and
        ' topics.
        Dim back = Serializer.HelpConfig.Deserialize(config.Serialize())

        Assert.Equal("Demo", back.HelpFiles.HelpFileList.Single().Config)
        Assert.Equal("page7.html", back.HelpFiles.HelpFileList.Single().Topics.TopicList.Single().FileName)
    End Sub

    <Fact>
    Public Sub InvalidXmlGivesNothingAndALogLine()
        ' The log is shared and may already hold lines, so the count is taken first. Each failed
        ' Deserialize, one with unclosed XML and one with a non-numeric ID, should add at least
        ' one line, hence lines + 2.
        Dim lines = If(File.Exists(ErrorTests.LogFile), File.ReadAllLines(ErrorTests.LogFile).Length, 0)

        Assert.Null(Serializer.HelpConfig.Deserialize("<HelpConfig><Settings>"))
        Assert.Null(Topics.Deserialize("<Topics><Topic ID=""x"" /></Topics>"))

        Assert.True(File.ReadAllLines(ErrorTests.LogFile).Length >= lines + 2)
    End Sub
End Class
