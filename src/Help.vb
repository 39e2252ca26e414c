' Resolves which help config file and help folder to use on disk, lazily loads the config, and
' turns a numeric topic ID into a web or file URI. The constructor runs SetHelpDirectory before
' SetFileName, because the file search reads HelpDirectory. Both of those read FileName and
' Culture, which are assigned first. Later lookups go HelpFile → HelpConfigDocument → deserialized
' config, and each is cached in a backing field on first access. In local mode GetURL tries the
' help folder and switches the instance to online mode for good when no local folder is found.
Imports CynoDor.Help.Serializer

Public Class HelpConfig
    ''' <summary>
    ''' Standard config file name. It is compared case-insensitively when deciding whether a missing
    ''' file may be downloaded.
    ''' </summary>
    Public Const FilenameHelpconfig As String = "CynoDor_HelpConfig.xml"
    Private Property FileName As String
    Private Property ConfigName As String
    Private Property HelpDirectory As String
    Private Property Version As Integer
    Private Property Culture As String
    ''' <summary>
    ''' Starts as the inverse of offlineMode. GetURL and SetUseOnlineHelp can later set it to True,
    ''' but nothing sets it back to False.
    ''' </summary>
    Private Property UseOnlineHelp As Boolean

    ''' <summary>
    ''' The constructor can throw Fehler.WarningException from SetFileName, and it may download the
    ''' config from the help root even when offlineMode is True.
    ''' </summary>
    Public Sub New(fName As String, hlpDirectory As String, vers As Integer, cult As String, offlineMode As Boolean)
        Me.FileName = fName
        Me.Version = vers
        Me.Culture = cult
        Me.UseOnlineHelp = Not offlineMode

        Me.SetHelpDirectory(hlpDirectory)
        Me.SetFileName(fName, offlineMode)
    End Sub

    ''' <summary>
    ''' Tries, in order, directory\Culture, the sibling directory\..\Culture, and a sibling folder
    ''' named after FileName's file part, then falls back to directory and creates it if absent. For
    ''' directory C:\App\Help and culture de, the first two candidates are C:\App\Help\de and
    ''' C:\App\de.
    ''' </summary>
    Private Sub SetHelpDirectory(directory As String)
        If Not String.IsNullOrEmpty(Me.Culture) Then
            Me.HelpDirectory = IO.Path.Combine(directory, Me.Culture)
            If Not IO.Directory.Exists(Me.HelpDirectory) Then
                ' DirectoryInfo.FullName resolves the "..", so the stored path is absolute without
                ' parent segments.
                Me.HelpDirectory = New IO.DirectoryInfo(IO.Path.Combine(directory, IO.Path.Combine("..", Me.Culture))).FullName
            End If
        Else
            Me.HelpDirectory = directory
        End If
        If Not IO.Directory.Exists(Me.HelpDirectory) Then
            Me.HelpDirectory = New IO.DirectoryInfo(IO.Path.Combine(directory, IO.Path.Combine("..", IO.Path.GetFileName(Me.FileName)))).FullName
        End If

        If Not IO.Directory.Exists(Me.HelpDirectory) Then
            Me.HelpDirectory = directory
        End If
        If Not IO.Directory.Exists(Me.HelpDirectory) Then
            IO.Directory.CreateDirectory(Me.HelpDirectory)
        End If
    End Sub

    ''' <summary>
    ''' Picks the first existing candidate: fName combined with Culture, HelpDirectory\fName, fName
    ''' as given, HelpDirectory\fName without extension, and finally the standard config name in
    ''' HelpDirectory.
    ''' </summary>
    Private Sub SetFileName(fName As String, offlineMode As Boolean)
        Dim tmp As String = fName
        ' Online, a missing file that carries the standard name is first downloaded to the given
        ' path, so the candidates below can find it.
        If Not offlineMode Then
            If Not IO.File.Exists(tmp) Then
                If IO.Path.GetFileName(tmp).ToLower = HelpConfig.FilenameHelpconfig.ToLower Then
                    Me.DownloadHelpConfig(tmp)
                End If
            End If
        End If

        If Not String.IsNullOrEmpty(Me.Culture) Then
            tmp = IO.Path.Combine(fName, Me.Culture)
        End If

        If Not IO.File.Exists(tmp) Then
            tmp = IO.Path.Combine(Me.HelpDirectory, fName)
        End If
        If Not IO.File.Exists(tmp) Then
            tmp = fName
        End If
        If Not IO.File.Exists(tmp) Then
            tmp = IO.Path.Combine(Me.HelpDirectory, tmp)
        End If
        If Not IO.File.Exists(tmp) Then
            tmp = IO.Path.Combine(Me.HelpDirectory, IO.Path.GetFileNameWithoutExtension(fName))
        End If
        ' ConfigName is derived only here, when no candidate exists. Project_HelpConfig.xml gives
        ' Project_HelpConfig, and cutting at the last underscore leaves Project. The search then
        ' targets the shared standard config in HelpDirectory.
        If Not IO.File.Exists(tmp) Then
            Me.ConfigName = IO.Path.GetFileNameWithoutExtension(fName)
            If Me.ConfigName.ToLower.EndsWith("_helpconfig") Then
                Me.ConfigName = Me.ConfigName.Substring(0, Me.ConfigName.LastIndexOf("_"))
            End If
            tmp = IO.Path.Combine(Me.HelpDirectory, HelpConfig.FilenameHelpconfig)
        End If
        Me.FileName = tmp

        ' A file that is still missing is downloaded in either mode. If the download fails,
        ' DownloadHelpConfig writes a minimal config at that path instead.
        If Not IO.File.Exists(Me.FileName) Then
            If offlineMode Then
                'falls im Offline Modus kein LocalFilename angegeben ist, versuchen wir es im Temp-Ordner
                Me.FileName = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileName(Me.FileName))
            End If
            Me.DownloadHelpConfig(Me.FileName)
        End If
        If Not IO.File.Exists(Me.FileName) Then
            Throw New Fehler.WarningException($"Die Datei [{Me.FileName}] ist nicht vorhanden.")
        End If
    End Sub

    ''' <summary>
    ''' Cache for HelpConfigDocument; RefreshOnlineHelpConfig may replace it with the downloaded
    ''' copy.
    ''' </summary>
    Private _helpConfigDocument As Serializer.HelpConfig
    Private ReadOnly Property HelpConfigDocument As Serializer.HelpConfig
        Get
            If Me._helpConfigDocument Is Nothing Then
                ' The file's settings are overwritten with the constructor's mode and culture only
                ' on this first load. A document replaced by RefreshOnlineHelpConfig keeps the
                ' values from the downloaded XML.
                Me._helpConfigDocument = Serializer.HelpConfig.Deserialize(My.Computer.FileSystem.ReadAllText(Me.FileName))
                Me._helpConfigDocument.Settings.UseOnlineHelp = Me.UseOnlineHelp
                Me._helpConfigDocument.Settings.Culture = Me.Culture
                ' The backing field is already set, so RefreshOnlineHelpConfig's read of
                ' HelpConfigDocument returns this object instead of loading again.
                If Me._helpConfigDocument.Settings.UseOnlineHelp Then RefreshOnlineHelpConfig()
            End If
            Return Me._helpConfigDocument
        End Get
    End Property

    Private _helpFile As Serializer.HelpFile
    Public ReadOnly Property HelpFile As Serializer.HelpFile
        Get
            If Me._helpFile Is Nothing Then
                ' _helpFile is stored before SetUseOnlineHelp runs, and that method itself reads
                ' HelpFile. The nested read therefore gets the cached value rather than recursing.
                Me._helpFile = Me.HelpConfigDocument.HelpFiles.GetHelpFile(Me.ConfigName)
                SetUseOnlineHelp()
            End If
            Return Me._helpFile
        End Get
    End Property

    Private _helpRoot As String
    ''' <summary>
    ''' Built once. With Version 3, UrlCombine drops the root's trailing slash and yields root/3
    ''' with no trailing slash; a Version of 0 or below keeps the bare root.
    ''' </summary>
    Private ReadOnly Property HelpRoot As String
        Get
            If Me._helpRoot Is Nothing Then
                Me._helpRoot = "http://www.helpportal.example/Help/"
                If Me.Version > 0 Then
                    Me._helpRoot = Helper.UrlCombine(Me._helpRoot, Me.Version.ToString)
                End If
            End If
            Return Me._helpRoot
        End Get
    End Property

    ''' <summary>
    ''' Acts only when the instance is in local mode while the loaded settings ask for online help.
    ''' It requests the help file's default page and switches to online mode if that succeeds. A
    ''' WebException keeps local mode, and other exceptions propagate.
    ''' </summary>
    Private Sub SetUseOnlineHelp()
        If Not Me.UseOnlineHelp AndAlso Me.HelpConfigDocument.Settings.UseOnlineHelp Then
            Using client As New System.Net.WebClient
                Dim url As String = Helper.UrlCombine(Me.HelpFile.GetWebURL(Me.HelpRoot), Me.HelpFile.GetDefault)
                Try
                    client.DownloadString(url)
                    Me.UseOnlineHelp = True
                Catch ex As System.Net.WebException
                    'Versions/Permanent Link to CynoDor-Help might not be available in case of online-Update.
                    Fehler.Protocol.Write(New Exception($"Die Onlinehilfe [{url}] kann nicht geladen werden.", ex))
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The document loaded from the original file is kept when the download fails, and on any
    ''' other failure, which is logged.
    ''' </summary>
    Private Sub RefreshOnlineHelpConfig()
        Try
            If Me.HelpConfigDocument.Settings.UseOnlineHelp Then
                ' The copy goes to the temp folder under the current file name, so the local
                ' original is not overwritten; FileName then points at the copy.
                Dim localFileName As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(Me.FileName))
                If Me.DownloadHelpConfig(localFileName) Then
                    Me.FileName = localFileName
                    Me._helpConfigDocument = Serializer.HelpConfig.Deserialize(My.Computer.FileSystem.ReadAllText(Me.FileName))
                End If
            End If
        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The config is always fetched from the unversioned root:
    ''' ".../Help/3/CynoDor_HelpConfig.xml" becomes ".../Help/CynoDor_HelpConfig.xml". On any
    ''' error a minimal config with online help and no help files is written, so destFileName
    ''' exists afterwards unless saving fails, and False is returned.
    ''' </summary>
    Private Function DownloadHelpConfig(destFileName As String) As Boolean
        'Versions/Permanent Link to CynoDor-Help might not be available in case of online-Update.
        Dim srcFile As String = Helper.UrlCombine(Me.HelpRoot, IO.Path.GetFileName(Me.FileName))
        If Me.Version > 0 Then
            srcFile = srcFile.Replace($"/{Me.Version}/", "/")
        End If
        Try
            ' Any failure lands in the catch below, including a failed retry inside
            ' Helper.DownloadFile. The remote name comes from Me.FileName, not from destFileName.
            Helper.DownloadFile(srcFile, destFileName)
            Return True

        Catch ex As Exception
            Dim fallbackConfig As XElement
            fallbackConfig = <HelpConfig>
                                     <Settings UseOnlineHelp="true" Version="2"></Settings>
                                     <HelpFiles></HelpFiles>
                                 </HelpConfig>
            ' Save overwrites destFileName, and an exception from Save leaves this method
            ' uncaught.
            fallbackConfig.Save(destFileName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The whole URL is lowercased before parsing, including local paths and topic file names. The
    ''' Uri constructor throws if the result is not absolute.
    ''' </summary>
    Public Function GetUri(topicID As Integer) As Uri
        Return New Uri(Me.GetURL(topicID).ToLower)
    End Function

    ''' <summary>
    ''' Online, the topic's file name is appended to the default page. Default index.html, separator
    ''' ? and topic page.html give index.html?page.html, which UrlCombine joins to the help file's
    ''' web URL. A topic ID matching zero or several topics yields just the default page.
    ''' </summary>
    Private Function GetURL(topicID As Integer) As String
        Dim retVal As String
        If Me.UseOnlineHelp Then
            Dim helpLink As String = Me.HelpFile.GetDefault
            If Not String.IsNullOrEmpty(Me.HelpFile.GetURL(topicID, Me.HelpRoot, Me.UseOnlineHelp)) Then
                helpLink = $"{helpLink}{Me.HelpFile.GetUrlSeparator}{Me.HelpFile.GetURL(topicID, Me.HelpRoot, Me.UseOnlineHelp)}"
            End If
            retVal = Helper.UrlCombine(Me.HelpFile.GetWebURL(Me.HelpRoot), helpLink)
        Else
            Dim ret = Me.GetLocalURL(topicID)
            ' With no local help folder, the instance switches to online mode permanently and
            ' calls itself once. The flag sends the second call down the online branch, so the
            ' recursion ends there.
            If String.IsNullOrEmpty(ret) Then
                Me.UseOnlineHelp = True
                retVal = Me.GetURL(topicID)
            Else
                retVal = ret
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Unlike the online form, a matching topic's file name replaces the default page instead of
    ''' being appended. HelpDirectory is passed as helpRoot, and GetTopics uses it as the local base
    ''' folder.
    ''' </summary>
    Private Function GetLocalURL(topicID As Integer) As String
        Dim helpLink As String = Me.HelpFile.GetDefault
        If Not String.IsNullOrEmpty(Me.HelpFile.GetURL(topicID, Me.HelpDirectory, Me.UseOnlineHelp)) Then
            helpLink = Me.HelpFile.GetURL(topicID, Me.HelpDirectory, Me.UseOnlineHelp)
        End If
        Return Me.GetLocalFilePath(helpLink)
    End Function

    Private Function GetLocalFilePath(fName As String) As String

        Dim helpFilesDirectory As String = IO.Path.Combine(Me.HelpDirectory, Me.HelpFile.GetLocalURL)
        Dim helpLink As String = Helper.UrlCombine(Me.HelpDirectory, Me.HelpFile.GetLocalURL)
        If Not IO.Directory.Exists(helpFilesDirectory) Then
            helpFilesDirectory = IO.Path.Combine(Me.HelpDirectory, "Help")
            helpLink = Helper.UrlCombine(Me.HelpDirectory, "Help")
        End If
        If IO.Directory.Exists(helpFilesDirectory) Then
            ' A rooted Unix path brings its own leading slash, which would make its first folder the host.
            Return $"file:///{Helper.UrlCombine(helpLink, fName).TrimStart("/"c)}"
        Else
            Return String.Empty
        End If
    End Function
End Class

Public Class Helper
    ''' <summary>
    ''' Joins with exactly one slash by removing a single trailing slash of url1 and a single
    ''' leading slash of url2, so a/b/ and /c give a/b/c. Backslashes are left as they are.
    ''' </summary>
    Public Shared Function UrlCombine(url1 As String, url2 As String) As String
        If url1.EndsWith("/") Then
            Dim ind As Integer = url1.LastIndexOf("/")
            url1 = url1.Substring(0, ind)
        End If
        If url2.StartsWith("/") Then
            url2 = url2.Substring(1)
        End If
        Return $"{url1}/{url2}"
    End Function

    ''' <summary>
    ''' An existing destination is deleted first, so a failed download never leaves the old file in
    ''' place. Any WebException triggers one retry after SetDefaultWebProxy, whether or not
    ''' credentials were entered, and a failed retry propagates.
    ''' </summary>
    Public Shared Sub DownloadFile(address As String, destinationFileName As String)
        If IO.File.Exists(destinationFileName) Then
            IO.File.Delete(destinationFileName)
        End If
        Try
            My.Computer.Network.DownloadFile(address, destinationFileName)
        Catch ex As System.Net.WebException
            Helper.SetDefaultWebProxy(ex)
            My.Computer.Network.DownloadFile(address, destinationFileName)
        End Try

    End Sub

    ''' <summary>
    ''' Acts only on HTTP 407 responses. The entered credentials go on the process-wide default
    ''' proxy and Expect100Continue is switched off globally, so both affect later requests in the
    ''' process, not just this download.
    ''' </summary>
    Private Shared Sub SetDefaultWebProxy(webEx As Net.WebException)
        If webEx.Status = Net.WebExceptionStatus.ProtocolError AndAlso
           TypeOf webEx.Response Is Net.HttpWebResponse AndAlso
           CType(webEx.Response, Net.HttpWebResponse).StatusCode = Net.HttpStatusCode.ProxyAuthenticationRequired Then

            Dim dlg As New UserPasswordDLG
            If dlg.ShowDialog = DialogResult.OK Then
                Dim user As String = dlg.txtUser.Text
                Dim passwd As String = dlg.txtPassword.Text
                Net.WebRequest.DefaultWebProxy.Credentials = New Net.NetworkCredential(user, passwd)
                System.Net.ServicePointManager.Expect100Continue = False
            End If
        End If
    End Sub
End Class
