' Defines the XML shape of the help config for XmlSerializer: a HelpConfig root holding Settings
' and a HelpFiles list, where each HelpFile describes one help set by its Config name. HelpFile's
' Get methods supply fallbacks for attributes left out of the XML. GetURL maps a topic ID to a
' page by loading a Topic.xml list, either online or from the local help folder. Deserialize
' methods return Nothing for empty input or a parse error, and Serialize methods return Nothing
' when writing fails. In both cases the error goes to Fehler.Protocol.Write instead of being
' thrown.
Imports System.Xml.Serialization
Imports System.Xml
Imports System.IO
Imports System.ComponentModel

Namespace Serializer
    <XmlRoot("HelpConfig")>
    Public Class HelpConfig
        <XmlElement("Settings")>
        Public Property Settings As Settings

        <XmlElement("HelpFiles")>
        Public Property HelpFiles As HelpFiles

        Public Shared Function Deserialize(xmlstring As String) As HelpConfig
            Dim objectOut As HelpConfig = Nothing

            If Not String.IsNullOrEmpty(xmlstring) Then

                Using stringIn As New StringReader(xmlstring)
                    Using xmlIn As New XmlTextReader(stringIn)
                        ' A resolver of Nothing keeps the reader from loading external DTDs or
                        ' entities that the XML refers to.
                        xmlIn.XmlResolver = Nothing
                        Try
                            Dim xmlSer As New XmlSerializer(GetType(HelpConfig))
                            ' XmlSerializer returns Object, so this assignment relies on an
                            ' implicit narrowing conversion to HelpConfig.
                            objectOut = xmlSer.Deserialize(xmlIn)

                        Catch ex As Exception
                            Fehler.Protocol.Write(ex)
                        End Try
                    End Using
                End Using
            End If

            Return objectOut
        End Function

        ''' <summary>
        ''' StringWriter reports UTF-16, so the returned XML declares encoding utf-16.
        ''' </summary>
        Public Function Serialize() As String

            Using writer As New StringWriter
                Try
                    Dim xmlSer As New XmlSerializer(GetType(HelpConfig))
                    xmlSer.Serialize(writer, Me)
                    Return writer.ToString

                Catch ex As Exception
                    Fehler.Protocol.Write(ex)
                End Try
            End Using
            Return Nothing
        End Function

    End Class

    <XmlRoot("HelpFile")>
    Public Class HelpFile
        <XmlAttribute("Config")>
        Public Property Config As String
        <XmlAttribute("Title")>
        Public Property Title As String
        ''' <summary>
        ''' DefaultValue only affects serialization, where a value equal to it is left out of the
        ''' XML. A missing attribute still deserializes to Nothing, which is why GetDefault and
        ''' GetUrlSeparator apply the same fallbacks in code.
        ''' </summary>
        <XmlAttribute("Default"), DefaultValue("index.html")>
        Public Property [Default] As String
        <XmlAttribute("LocalURL")>
        Public Property LocalURL As String
        <XmlAttribute("WebURL")>
        Public Property WebURL As String
        <XmlAttribute("UrlSeparator"), DefaultValue("?")>
        Public Property UrlSeparator As String

        <XmlElement("Topics")>
        Public Property Topics As Topics

        ''' <summary>
        ''' Without a Title, the Config name is shown with underscores as spaces, so User_Manual
        ''' becomes User Manual.
        ''' </summary>
        Public Function GetTitle() As String
            If Not String.IsNullOrEmpty(Me.Title) Then
                Return Me.Title
            Else
                Return Me.Config.Replace("_", " ")
            End If
        End Function

        Public Function GetDefault() As String
            Dim ret As String = Me.[Default]
            If String.IsNullOrEmpty(ret) Then
                ret = "index.html"
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Falls back from LocalURL to WebURL to Config, so an entry with only Config="Manual" uses
        ''' Manual as its local folder name.
        ''' </summary>
        Public Function GetLocalURL() As String
            Dim ret As String = Me.LocalURL
            If String.IsNullOrEmpty(ret) Then
                ret = Me.GetWebURL
            End If
            Return ret
        End Function

        Private Function GetWebURL() As String
            Dim ret As String = Me.WebURL
            If String.IsNullOrEmpty(ret) Then
                ret = Me.Config
            End If
            Return ret
        End Function

        Public Function GetUrlSeparator() As String
            Dim ret As String = Me.UrlSeparator
            If String.IsNullOrEmpty(ret) Then
                ret = "?"
            End If
            Return ret
        End Function

        ''' <summary>
        ''' The result is not stored in Topics, so each call without inline Topics repeats the
        ''' download or file read. GetURL calls this twice for a single match.
        ''' </summary>
        Public Function GetTopics(helpRoot As String, useOnlineHelp As Boolean) As Topics
            Dim ret As Topics = Me.Topics
            If ret Is Nothing Then
                ' The shared temp Topic.xml is removed first, so a copy left by an earlier call
                ' cannot be read as this call's download.
                Dim topicFile As String = Path.Combine(Path.GetTempPath, "Topic.xml")
                If IO.File.Exists(topicFile) Then
                    IO.File.Delete(topicFile)
                End If
                If useOnlineHelp Then
                    Const stdTopicXml As String = "Topic.xml"
                    Dim downloadTopics As String
                    downloadTopics = Helper.UrlCombine(Me.GetWebURL(helpRoot), stdTopicXml)
                    ' A failed download is passed to Fehler.Protocol.Write and surfaces as
                    ' Fehler.InfoException; other exception types propagate unchanged.
                    Try
                        Helper.DownloadFile(downloadTopics, topicFile)

                    Catch ex As Net.WebException
                        Fehler.Protocol.Write(New Exception(String.Format(My.Resources.HelpCanNotBeLoad, downloadTopics), ex))
                        Throw New Fehler.InfoException(My.Resources.HelpNotAvailable)
                    End Try
                Else
                    ' Locally, helpRoot is the help folder. helpRoot\LocalURL\Topic.xml is tried
                    ' first, then helpRoot\Help\Topic.xml, the same folders GetLocalFilePath in
                    ' HelpConfig probes.
                    topicFile = Path.Combine(helpRoot, Path.Combine(Me.GetLocalURL, "Topic.xml"))
                    If Not File.Exists(topicFile) Then
                        topicFile = Path.Combine(helpRoot, Path.Combine("Help", "Topic.xml"))
                    End If
                End If

                If IO.File.Exists(topicFile) Then
                    ' Topic.xml holds topic elements without a root, so its text is wrapped in a
                    ' Topics element before parsing. A missing file is parsed as an empty Topics
                    ' element.
                    ret = Serializer.Topics.Deserialize($"<?xml version=""1.0"" encoding=""utf-16""?><Topics>{My.Computer.FileSystem.ReadAllText(topicFile)}</Topics>")
                Else
                    ret = Serializer.Topics.Deserialize("<?xml version=""1.0"" encoding=""utf-16""?><Topics></Topics>")
                End If
            End If
            Return ret
        End Function

        Public Function GetWebURL(helpRoot As String) As String
            Dim retVal As String = Me.GetWebURL()
            If Not retVal.StartsWith("http://") AndAlso Not retVal.StartsWith("https://") AndAlso Not retVal.StartsWith("www") Then
                retVal = Helper.UrlCombine(helpRoot, retVal)
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Only a topic ID matching exactly one entry returns its FileName. No match or duplicates
        ''' give an empty string, which HelpConfig treats as the default page. A match with an empty
        ''' FileName is logged with the InvalidTopic resource and still returns that empty value.
        ''' </summary>
        Public Function GetURL(topicID As Integer, helpRoot As String, useOnlineHelp As Boolean) As String
            Dim retVal As String
            Dim topicCount As Integer = Me.GetTopics(helpRoot, useOnlineHelp).TopicList.Where(Function(t) t.ID = topicID).Count

            Select Case topicCount
                Case 1
                    Dim onlyTopic As Topic = Me.GetTopics(helpRoot, useOnlineHelp).TopicList.Where(Function(t) t.ID = topicID).First
                    If String.IsNullOrEmpty(onlyTopic.FileName) Then
                        Fehler.Protocol.Write(New Exception(String.Format(My.Resources.InvalidTopic, topicID)))
                    End If
                    retVal = onlyTopic.FileName
                Case Else
                    retVal = String.Empty
            End Select
            Return retVal
        End Function

        ''' <summary>
        ''' Same contract as HelpConfig.Deserialize: Nothing for empty input or on a parse error,
        ''' which is passed to Fehler.Protocol.Write.
        ''' </summary>
        Public Shared Function Deserialize(xmlstring As String) As HelpFile
            Dim objectOut As HelpFile = Nothing

            If Not String.IsNullOrEmpty(xmlstring) Then

                Using stringIn As New StringReader(xmlstring)
                    Using xmlIn As New XmlTextReader(stringIn)
                        xmlIn.XmlResolver = Nothing
                        Try
                            Dim xmlSer As New XmlSerializer(GetType(HelpFile))
                            objectOut = xmlSer.Deserialize(xmlIn)

                        Catch ex As Exception
                            Fehler.Protocol.Write(ex)
                        End Try
                    End Using
                End Using
            End If

            Return objectOut
        End Function

        Public Function Serialize() As String

            Using writer As New StringWriter
                Try
                    Dim xmlSer As New XmlSerializer(GetType(HelpFile))
                    xmlSer.Serialize(writer, Me)
                    Return writer.ToString

                Catch ex As Exception
                    Fehler.Protocol.Write(ex)
                End Try
            End Using
            Return Nothing
        End Function
    End Class


    <XmlRoot("HelpFiles")>
    Public Class HelpFiles

        <XmlElement("HelpFile")>
        Public Property HelpFileList As List(Of HelpFile)

        ''' <summary>
        ''' Matches Config case-insensitively and requires exactly one hit. None or several hits
        ''' yield a new HelpFile carrying only the name, whose getters then fall back to index.html,
        ''' the ? separator, and Config as web and local folder.
        ''' </summary>
        Public Function GetHelpFile(name As String) As HelpFile
            If Me.HelpFileList.Where(Function(h) h.Config.ToLower = name.ToLower).Count = 1 Then
                Return Me.HelpFileList.Where(Function(h) h.Config.ToLower = name.ToLower).First
            Else
                Return New HelpFile With {.Config = name}
            End If
        End Function

        Public Function Serialize() As String

            Using writer As New StringWriter
                Try
                    Dim xmlSer As New XmlSerializer(GetType(HelpFiles))
                    xmlSer.Serialize(writer, Me)
                    Return writer.ToString

                Catch ex As Exception
                    Fehler.Protocol.Write(ex)
                End Try
            End Using
            Return Nothing
        End Function
    End Class

    <XmlRoot("Settings")>
    Public Class Settings
        ''' <summary>
        ''' DefaultValue(True) only omits a True value when serializing. XML without the attribute
        ''' deserializes to False, the Boolean default. HelpConfig overwrites this value and Culture
        ''' after its first load.
        ''' </summary>
        <XmlAttribute("UseOnlineHelp"), DefaultValue(True)>
        Public Property UseOnlineHelp As Boolean
        <XmlAttribute("Version")>
        Public Property Version As Double
        <XmlAttribute("Culture")>
        Public Property Culture As String
    End Class
End Namespace
