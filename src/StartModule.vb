' Program entry point that reads command-line switches, builds a HelpConfig from them and opens
' the resolved help topic in a modal WebBrowserForm. In release builds, starting with no arguments
' writes a usage file and exits. The splash screen stays up only while arguments are parsed and
' the title and topic URI are resolved; the browser opens after the splash is disposed. Any
' exception is shown to the user, and the whole command line is then logged.
Imports CynoDor.Help.Fehler

Module StartModule
    <STAThread>
    Public Sub Main()

        Try
#If Not DEBUG Then
            If (My.Application.CommandLineArgs.Count = 0) Then
                PrintHelp()

                Exit Sub
            End If
#End If

            Dim title = String.Empty
            Dim uri As Uri = Nothing


            Using splash As New SplashScreen()
                splash.Show()

                Dim debug = False

                ' Initial all params
                Dim configName As String = ""
                ' TryParse sets the target to 0 when the value is not an integer, so topicId and
                ' appVersion stay 0 whether the switch is missing or malformed.
                Dim topicId As Integer = 0
                Dim appVersion As Integer = 0
                Dim directory As String = My.Application.Info.DirectoryPath
                Dim offline As Boolean = False

                Dim cultureCod As String = ""

                ' Loop all params and fill vars
                For paramIndex As Integer = 0 To My.Application.CommandLineArgs.Count - 1

                    Select Case My.Application.CommandLineArgs.Item(paramIndex).ToLower.Trim()

                        Case "-config", "-c"
                            ' Each value switch advances the index to consume the following
                            ' argument. If such a switch comes last, the Item call throws and
                            ' control passes to the outer Catch.
                            paramIndex += 1
                            configName = My.Application.CommandLineArgs.Item(paramIndex).Trim()

                        Case "-topicid", "-t"
                            paramIndex += 1
                            Integer.TryParse(My.Application.CommandLineArgs.Item(paramIndex).Trim(), topicId)

                        Case "-version", "-v"
                            paramIndex += 1
                            Integer.TryParse(My.Application.CommandLineArgs.Item(paramIndex).Trim(), appVersion)

                        Case "-helppath", "-p"
                            paramIndex += 1
                            directory = My.Application.CommandLineArgs.Item(paramIndex).Trim()

                        Case "-culture", "-lang"
                            paramIndex += 1
                            cultureCod = My.Application.CommandLineArgs.Item(paramIndex).Trim()

                        Case "-offline"
                            paramIndex += 1
                            ' Accepts "true"/"false" or a number. For example, "1" gives True,
                            ' while "0" or "2" gives False, and any other text leaves offline
                            ' False.
                            If Not Boolean.TryParse(My.Application.CommandLineArgs.Item(paramIndex).Trim(), offline) Then

                                Dim offlineNumber As Integer = 0
                                If Integer.TryParse(My.Application.CommandLineArgs.Item(paramIndex).Trim(), offlineNumber) Then
                                    offline = (offlineNumber = 1)
                                End If

                            End If

                        ' Takes no value, so the index is not advanced.
                        Case "-debug"
                            debug = True

                    End Select

                Next

                ' The directory defaults to the application folder. For example, "-p C:\Help -c
                ' Main" gives C:\Help\Main.
                Dim helpPath = IO.Path.Combine(directory, configName)
                ' Debug traces reuse the error log by wrapping plain messages in Exception
                ' objects.
                If debug Then Protocol.Write(New Exception($"HelpPath: {helpPath}"))

                Dim helpconfig = New HelpConfig(helpPath, directory, appVersion, cultureCod, offline)
                If debug Then Protocol.Write(New Exception($"HelpConfig: {helpconfig}"))

                title = helpconfig.HelpFile.GetTitle()
                uri = helpconfig.GetUri(topicId)

                ' This slash-normalized form is only logged; the browser receives the original
                ' uri.
                Dim url = uri.OriginalString.Replace("\", "/")

                If debug Then Protocol.Write(New Exception($"Url: {url}"))
            End Using

            If uri IsNot Nothing Then
                Dim browser = New WebBrowserForm(title, uri)
                browser.ShowDialog()
            End If

        Catch ex As Exception
            Fehler.Message.Show(ex)

            Dim commandLine = ""

            ' Each argument is appended with a leading space, so the logged line starts with a
            ' space.
            For Each arg In My.Application.CommandLineArgs
                commandLine = $"{commandLine} {arg}"
            Next

            Protocol.Write(New Exception(commandLine))
        End Try
    End Sub

    Private Sub PrintHelp()
        Dim helpText = New Text.StringBuilder()
        helpText.AppendLine("**********************")
        helpText.AppendLine("***   CynoDor Help   ***")
        helpText.AppendLine("**********************")
        helpText.AppendLine("")
        helpText.AppendLine("Das Program kann mit folgenden Parametern ausgeführt werden:")
        helpText.AppendLine("")
        helpText.AppendLine(" -config [ConfigName]")
        helpText.AppendLine(" -version [Version]")
        helpText.AppendLine(" -topicid [TopicID]")
        helpText.AppendLine(" -culture [CultureCod]")
        helpText.AppendLine(" -debug")
        helpText.AppendLine("")
        helpText.AppendLine("Beispiel:")
        helpText.AppendLine("  CynoDorHelp.exe -Config CynoDor_Management -TopicID 1002 -Version 700 -Culture de -debug")

        ' Overwrites ReadMe.txt in the application folder instead of appending.
        Dim file = IO.Path.Combine(My.Application.Info.DirectoryPath, "ReadMe.txt")
        My.Computer.FileSystem.WriteAllText(file, helpText.ToString(), False)
    End Sub

End Module
