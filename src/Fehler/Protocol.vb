' Records exceptions in a debug file in the application directory as one semicolon-separated line
' per exception. Both constructors and the shared Write overloads end in WriteCynoDorDebugDat,
' which takes every column from an Info. The file gets a header when it is newly created or
' replaced, and the method swallows its own failures, so logging never throws to the caller.
Namespace Fehler
    Public Class Protocol
        'Protokollierung von Exceptions , Details in CynoDor.Debug.dat

        Dim mInfo As Info


#Region "Gemeinsam"

        ''' <summary>
        ''' Gibt die Datei mit den Exceptions-Aufzeichnung zurück
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ProtocolFile() As String
            Get
                ' Builds the same path as WriteCynoDorDebugDat; the two must stay in sync.
                Return IO.Path.Combine(My.Application.Info.DirectoryPath, "CynoDor.Debug.dat")
            End Get
        End Property


        Public Sub New(ex As Exception)

            mInfo = New Info(ex)

            WriteCynoDorDebugDat(mInfo)

        End Sub

        ''' <summary>
        ''' Writes straight away but leaves mInfo unset; only the Exception constructor fills it.
        ''' </summary>
        Public Sub New(info As Info)

            WriteCynoDorDebugDat(info)

        End Sub

#End Region

#Region "Öffentliche Methoden" 'OHNE Oberfläche Schreiben in die Dateien

#Region "Variante 1 - Exception"
        Public Shared Sub Write(ex As Exception)
            Write(New Info(ex))
        End Sub
#End Region

#Region "Variante2 - Info "
        Public Shared Sub Write(info As Info)
            WriteCynoDorDebugDat(info)
        End Sub
#End Region

#End Region

#Region "Eintrag in Dateien"

#Region "CynoDor.debug.dat"
        ''' <summary>
        ''' Eintrag in die Datei CynoDor.debug.dat
        ''' aus der AssemblyInfo
        ''' </summary>
        ''' <param name="info"></param>
        ''' <remarks>
        ''' Eintrag im Stream</remarks>
        Private Shared Sub WriteCynoDorDebugDat(info As Info)
            Dim sformat As String
            ' Eleven slots, indices 0 to 10, one for each placeholder in sformat and each header
            ' column.
            Dim columns(10) As String
            Dim protocolFileName As String
            Dim append As Boolean

            Dim sw As IO.StreamWriter = Nothing
            Try

                protocolFileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "CynoDor.Debug.dat")

                Dim strcomputer As String = My.Computer.Name
                ' Always empty; the column is kept so the layout matches the header.
                Dim session As String = ""
                Dim username As String = System.Environment.UserName

                ' Protokolleintrag generieren
                Dim app As String
                Try
                    ' GetEntryAssembly can return Nothing, for example when called from unmanaged
                    ' code; the resulting exception falls through to the title, then to "".
                    app = System.Reflection.Assembly.GetEntryAssembly().GetName().Name
                Catch
                    Try
                        app = My.Application.Info.Title
                    Catch
                        app = ""
                    End Try
                End Try

                Dim stacktrace As String

                stacktrace = info.GetStackStrace
                ' The stack already uses "; " between frames and is the last column, so its
                ' separators only split that final column.
                stacktrace = stacktrace.Replace(Environment.NewLine, ";")


                ' Auf einer Zeile , werden Umbrüche ist CynoDor.debug.dat störend, 
                ' aber übersichtlicher in Message-Box
                Dim msg As String
                msg = info.GetMessage(Fehler.Info.StackDetail.Full)
                ' Newlines become " - " and semicolons become commas, so the message stays on one
                ' line and inside its own column.
                msg = Replace(msg, Environment.NewLine, " - ")
                msg = Replace(msg, ";", ",")

                sformat = "{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10}"

                columns(0) = DateTime.Now.ToShortDateString
                columns(1) = DateTime.Now.ToLongTimeString
                columns(2) = strcomputer
                columns(3) = session
                columns(4) = username
                columns(5) = app
                columns(6) = info.GetSourceFile
                columns(7) = info.GetFunction
                columns(8) = info.GetExceptionTyp
                columns(9) = msg
                columns(10) = stacktrace

                ' The eleven values columns(0) to columns(10) fill the placeholders {0} to {10}.
                sformat = String.Format(sformat, columns)

                append = False
                If (IO.File.Exists(protocolFileName)) Then
                    Dim f As New IO.FileInfo(protocolFileName)
                    ' Rollover: a file of 1,000,000 bytes or more is overwritten. A 1,200,000-byte
                    ' log is replaced by the header and this single entry.
                    append = f.Length < 1000000
                End If

                ' Code page 1252 (Windows-1252) is used, so characters outside it are written as
                ' substitutes.
                Dim encod As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

                Try
                    sw = New IO.StreamWriter(protocolFileName, append, encod)

                    'Wenn neu angelegt , Header mit Spaltenüberschrift an den Anfang
                    If Not append Then
                        ' The column order must match columns(0) to columns(10).
                        sw.WriteLine("Datum;Uhrzeit;Client;Session;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung;Stacktrace")
                    End If
                    sw.WriteLine(sformat)
                Catch
                Finally
                    If Not sw Is Nothing Then
                        sw.Close()
                    End If
                End Try
            Catch
            End Try
        End Sub
#End Region

#End Region

    End Class
End Namespace
