Imports CynoDor.Help.Fehler

Public Class ErrorTests
    ''' <summary>
    ''' The log lies beside the assembly that holds HelpConfig. The online and serializer tests read
    ''' the same file, so they depend on what earlier tests left in it.
    ''' </summary>
    Friend Shared ReadOnly LogFile As String = Path.Combine(Path.GetDirectoryName(GetType(HelpConfig).Assembly.Location), "CynoDor.Debug.dat")

    ''' <summary>
    ''' Both exceptions are really thrown, so each carries a stack trace that names this method,
    ''' which the stack checks below rely on.
    ''' </summary>
    Private Shared Function ThrownWrapped() As Exception
        Try
            Try
                Throw New InvalidOperationException("innen")
            Catch inner As Exception
                Throw New ApplicationException("außen", inner)
            End Try
        Catch outer As Exception
            Return outer
        End Try
        Return Nothing
    End Function

    <Fact>
    Public Sub GetMessageShowsAsMuchAsItsStackDetailAsks()
        Dim info = New Info(ThrownWrapped())

        ' With None only the outer message and a newline remain. Full and Short join the outer and
        ' inner messages with " -> ". Full adds the type in parentheses and an "In:" line with the
        ' namespace-qualified method, while Short lists class.method only.
        Assert.Equal("außen" & Environment.NewLine, info.GetMessage(Info.StackDetail.None))
        Dim full = info.GetMessage(Info.StackDetail.Full)
        Assert.StartsWith("außen -> innen" & Environment.NewLine & "(System.ApplicationException)", full)
        Assert.Contains("In: CynoDor.Help.Tests.ErrorTests.ThrownWrapped", full)
        Dim [short] = info.GetMessage(Info.StackDetail.Short)
        Assert.StartsWith("außen -> innen", [short])
        Assert.Contains("Stack:" & vbCrLf & " -> ErrorTests.ThrownWrapped", [short])
    End Sub

    <Fact>
    Public Sub WriteAppendsOneLineOfElevenColumnsAfterTheHeader()
        ' Deleting first makes the first Write create the file with its header, so header plus two
        ' entries gives exactly three lines.
        File.Delete(LogFile)

        Protocol.Write(New Exception("eins"))
        Protocol.Write(New Exception("zwei; mit Semikolon"))

        Dim lines = File.ReadAllLines(LogFile, Text.Encoding.GetEncoding(1252))
        Assert.Equal(3, lines.Length)
        Assert.Equal("Datum;Uhrzeit;Client;Session;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung;Stacktrace", lines(0))
        ' Were the semicolon in the second message not turned into a comma, the line would split
        ' into twelve fields. Index 9 is the Meldung column.
        Assert.Equal(11, lines(2).Split(";"c).Length)
        Assert.StartsWith("zwei, mit Semikolon", lines(2).Split(";"c)(9))
    End Sub
End Class
