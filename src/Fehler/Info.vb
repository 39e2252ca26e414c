' Wraps one exception and derives display and logging text from it. Nested exceptions are followed
' through InnerException recursively: messages take the innermost message, and the stack summary
' joins the innermost exception's frames with those of each enclosing exception. Source file, line
' and method come first from System.Diagnostics stack frames and fall back to regex parsing of the
' StackTrace text when no frame is available. Most helpers swallow their own exceptions and return
' empty values, so callers get text rather than a second error.
Namespace Fehler
    Public Class Info

        ''' <summary>
        ''' Set once by the constructor; every instance member reads from it, so it must not be
        ''' Nothing.
        ''' </summary>
        Private _ex As Exception

        ''' <summary>
        ''' Chooses the layout GetMessage builds: Full adds method, file and line; Short adds a
        ''' trimmed stack; None keeps only the exception's own message.
        ''' </summary>
        Public Enum StackDetail
            Full
            [Short]
            None
        End Enum

#Region "Aufruf eine Methode zum Ermitteln der Basis Exception, relevant bei verschachtelten Exceptions"
        Public Sub New(ex As Exception)
            Me._ex = ex
        End Sub

        ''' <summary>
        ''' Recurses down InnerException and returns the deepest exception, or ex itself when it has
        ''' none. ex must not be Nothing.
        ''' </summary>
        Public Shared Function GetBaseException(ex As Exception) As Exception
            If Not ex.InnerException Is Nothing Then
                Return GetBaseException(ex.InnerException)
            Else
                Return ex
            End If
        End Function
#End Region

        Public ReadOnly Property GetSourceFile() As String
            Get
                Return GetFileName(_ex)
            End Get
        End Property

        Public ReadOnly Property GetFunction() As String
            Get
                Return GetMethod()
            End Get
        End Property

        Public ReadOnly Property GetExceptionTyp() As String
            Get
                Return _ex.GetType().FullName
            End Get
        End Property

        Public Function GetMessage(stackDetail As StackDetail) As String
            Return GetExMessage(stackDetail)
        End Function

        Public ReadOnly Property GetStackStrace() As String
            Get
                ' When the innermost exception contributes no text, the joined string starts with
                ' the separator, and TrimStart removes the leading semicolon.
                Return GetAllStacktrace(_ex).TrimStart(";")
            End Get
        End Property
        ''' <summary>
        '''<para>Methode zum Ermitteln der Stackstrace über verschachtelte Exceptions hinweg</para>
        '''<para>z.B. bei ServerException im Zusammenspiel mit der Client Exception</para>
        ''' </summary>
        ''' <param name="ex"></param>
        ''' <returns>
        ''' File:Zeile - file.line
        ''' ; File:Zeile - file.line</returns>
        Private Function GetAllStacktrace(ex As Exception) As String

            ' The recursion bottoms out here and at the Else branch below. An exception that was
            ' never thrown has neither inner exception nor StackTrace, so it yields "".
            If ex Is Nothing Then
                Return ""
            End If
            Dim trace As String = ""
            ' An inner exception's frames come first, so the result runs from the innermost
            ' exception outward. Only the innermost exception contributes its first stack line
            ' through the ElseIf branch.
            If Not ex.InnerException Is Nothing Then
                trace = trace & GetAllStacktrace(ex.InnerException)
            ElseIf Not ex.StackTrace Is Nothing Then
                trace = GetLineFromStack(ex.StackTrace.Split(Environment.NewLine)(0))
            Else
                Return ""
            End If

            If Not ex.StackTrace Is Nothing Then
                Dim lines As String() = ex.StackTrace.Split(Environment.NewLine)
                ' Starts at index 1, so each level adds its remaining lines, each reduced by
                ' GetLineFromStack to "Class.Method:line" and joined with "; ".
                For i As Integer = 1 To lines.Length - 1
                    trace = trace & "; " & GetLineFromStack(lines(i))
                Next

            End If

            Return trace
        End Function

        Private Function GetExMessage(stackDetail As StackDetail) As String
            Dim entries() As String = Nothing
            ' Zeile für Zeile
            Dim msg As String = _ex.Message

            'Wenn es eine innere Exception gibt, die Meldung zurückgeben
            If Not _ex.InnerException Is Nothing Then
                ' Only the message of the deepest exception is appended; the messages of any
                ' exceptions in between are not included.
                msg = msg + " -> " + GetInnerExeptionMessage(_ex)
            End If
            msg = msg + Environment.NewLine
            msg = msg + "(" + _ex.GetType().FullName + ")" + Environment.NewLine
            Select Case stackDetail
                Case Info.StackDetail.Full
                    msg = msg + Environment.NewLine + "In: " & GetMethod()
                    Dim source As String = GetFileName(_ex)
                    If source IsNot Nothing AndAlso source <> "" Then
                        source = source + " " + GetFileLineNumber(_ex).ToString
                        msg = msg + " (" & source & ")"
                    End If

                Case Info.StackDetail.Short

                    ' Split always returns at least one element, so the "Stack:" section is added
                    ' even for an empty trace.
                    If GetStackStrace IsNot Nothing Then
                        entries = GetStackStrace.Split(";"c)
                    End If
                    If Not entries Is Nothing AndAlso entries.Length > 0 Then
                        msg = msg + vbCrLf & vbCrLf & "Stack:" + vbCrLf
                        Dim stack As String = ""

                        ' Walks from the last entry down to the first, keeping the two highest and
                        ' the two lowest indices and adding a "..." line right after index
                        ' Length-2. With 5 entries the result is "-> e4 -> e3", "...", "-> e1 ->
                        ' e0", and e2 is dropped. With 3 entries nothing is dropped, but the "..."
                        ' line still follows e1.
                        For i As Integer = entries.Length - 1 To 0 Step -1

                            Dim entry As String = entries(i)

                            If (i < 2 Or (i >= entries.Length - 2)) Then
                                stack = stack + " -> " + entry.Trim
                            End If
                            If i = entries.Length - 2 Then
                                stack = stack + Environment.NewLine + "..." & Environment.NewLine
                            End If
                        Next
                        msg = msg + stack
                    End If


                Case Info.StackDetail.None

                    ' Replaces everything built above, so the inner message and the type line are
                    ' dropped; Message.Show uses this mode.
                    msg = _ex.Message & Environment.NewLine
            End Select


            Return msg
        End Function

        ''' <summary>
        ''' Innere exceptions Message, falls es auch weitere 
        ''' innere Exceptions gibt, so werden deren Message zurückgegeben, auch
        ''' </summary>
        ''' <param name="ex"></param>
        ''' <returns></returns>
        Private Function GetInnerExeptionMessage(ex As Exception) As String


            ' Recurses to the innermost exception and returns only that exception's message.
            If ex.InnerException Is Nothing Then
                Return ex.Message
            Else
                Return GetInnerExeptionMessage(ex.InnerException)
            End If
        End Function

#Region "Function"
        Private Function GetMethod() As String
            Try
                Dim method As String = ""
                Try
                    ' Uses the last frame of the exception's trace, the end opposite to
                    ' GetFirstStackFrame. A missing frame or method raises here, is swallowed, and
                    ' leaves method empty.
                    method = GetLastStackFrame(_ex).GetMethod().ReflectedType.FullName + "." + GetLastStackFrame(_ex).GetMethod().Name
                Catch ex As Exception
                End Try

                If method = "" Then
                    Try
                        ' Falls back to TargetSite, the method that threw. If that also fails, the
                        ' result stays "".
                        method = _ex.TargetSite.ReflectedType.FullName + "." + _ex.TargetSite.Name
                    Catch f As Exception
                    End Try
                End If

                Return method
            Catch ex As Exception : Return Nothing
            End Try

        End Function
        Private Shared Function GetLastStackFrame(ex As Exception) As System.Diagnostics.StackFrame
            Try
                ' Built without file info because only the method is needed here.
                Dim st As New System.Diagnostics.StackTrace(ex)
                Return st.GetFrame(st.FrameCount - 1)
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function GetFirstStackFrame(ex As Exception) As System.Diagnostics.StackFrame
            Try
                ' True captures file and line info, which GetFileName and GetFileLineNumber read.
                ' Without debug symbols those values come back Nothing or 0.
                Dim st As New System.Diagnostics.StackTrace(ex, True)
                Return st.GetFrame(0)
            Catch
                Return Nothing
            End Try
        End Function
#End Region

#Region "Filename"

        ''' <summary>
        ''' Filename aus dem Stack-Trace
        ''' </summary>
        ''' <param name="valStackTrace"></param>
        ''' <returns></returns>
        ''' <remarks>Unterroutine</remarks>
        Private Shared Function GetFileNameFromStack(valStackTrace As String) As String

            If valStackTrace Is Nothing OrElse valStackTrace = "" Then Return ""
            Dim fileName As String = ""


            Try
                ' Matches a backslash, then a run of letters, digits, underscores or dots, then a
                ' colon, which is the file part of a trace line. The result is "" for empty input
                ' or when nothing matches.
                Dim r As New System.Text.RegularExpressions.Regex("(\\{1}[_a-zA-Z0-9\.]+\:)")
                Dim m As System.Text.RegularExpressions.Match

                m = r.Match(valStackTrace)
                If Not m Is Nothing Then
                    fileName = m.Value.Trim.Replace("\\", "").Replace(":", "")
                End If
            Catch ex As Exception
            End Try

            Return fileName
        End Function

        ''' <summary>
        ''' File:Zeile
        ''' </summary>
        ''' <param name="StackTrace"></param>
        ''' <returns>
        ''' File:Zeile - file.line
        ''' </returns>
        Private Shared Function GetLineNumberFromStack(StackTrace As String) As String
            ' Line number from stack
            Dim lineNumber As String = ""
            'Suche Line ({File}:Zeile {num}
            Try

                ' Matches only the literal word "Zeile" after a colon, followed by digits, and
                ' returns the digits, so ":Zeile 56" gives "56". Traces that use any other word
                ' for the line give "".
                Dim r As New System.Text.RegularExpressions.Regex("(\:{1}Zeile [0-9]+)")
                Dim m As System.Text.RegularExpressions.Match

                m = r.Match(StackTrace)
                If Not m Is Nothing Then
                    lineNumber = m.Value.Replace(":Zeile", "").Trim
                End If
            Catch ex As Exception
            End Try

            Return lineNumber
        End Function

        ''' <summary>
        ''' 1Zeile )
        ''' </summary>
        ''' <param name="stack"></param>
        ''' <returns>
        ''' File:Zeile - file.line
        ''' </returns>
        Private Shared Function GetLineFromStack(stack As String) As String
            '1Zeile )
            Dim msg As String = ""
            Dim flName As String
            Dim Zeile As String
            ' Zerlegen von stack

            For Each t In Split(stack, Environment.NewLine)

                ' Reduces the "..ctor" of constructors to ".ctor" so the dot split below does not
                ' produce an empty segment.
                t = t.Replace("..", ".")

                'CynoDor.xxx.form1.Btn_OK_Click(Object sender,EventArgs e)
                '         56        7     8
                Dim s As String() = t.Split("(")(0).Split(".")

                flName = ""

                ' Keeps only the last two dot-separated parts before "(". For "   bei
                ' Ns.Form1.Btn_OK_Click(Object sender) in C:\x\Form1.vb:Zeile 56" this gives
                ' "Form1.Btn_OK_Click:56".
                If s.Length > 2 Then
                    flName = flName & s(s.Length - 2) & "."
                End If

                flName = flName & s(s.Length - 1)

                'Zeile einlesen
                Zeile = GetLineNumberFromStack(t)

                ' Each iteration overwrites msg, so only the last line of the input survives;
                ' callers pass one line at a time.
                msg = flName & ":" & Zeile
            Next

            Return msg

        End Function

        Private Shared Function GetFileName(ex As Exception) As String
            Dim fileName As String = ""
            Try
                Dim st As System.Diagnostics.StackFrame = GetFirstStackFrame(ex)
                If st IsNot Nothing Then
                    ' Nothing when the frame has no file info; GetExMessage checks for that before
                    ' adding the source.
                    fileName = st.GetFileName()
                Else
                    fileName = GetFileNameFromStack(ex.StackTrace)
                End If
                If fileName IsNot Nothing Then
                    Dim f As New IO.FileInfo(fileName)
                    ' Keeps only the file name without its directory. An empty name makes FileInfo
                    ' throw, and the Catch turns that into "".
                    fileName = f.Name
                End If
            Catch fe As Exception : fileName = ""
            End Try

            Return fileName
        End Function

        Private Shared Function GetFileLineNumber(ex As Exception) As Integer
            Dim lineNumber As Integer = 0

            Try
                Dim st As System.Diagnostics.StackFrame = GetFirstStackFrame(ex)
                If st IsNot Nothing Then
                    lineNumber = st.GetFileLineNumber()
                Else
                    ' An empty result from the text parse makes ToInt32 throw, so the Catch
                    ' returns 0, the same value a frame without line info gives.
                    lineNumber = Convert.ToInt32(GetLineNumberFromStack(ex.StackTrace))
                End If


            Catch fe As Exception : lineNumber = 0
            End Try

            Return lineNumber
        End Function
#End Region
    End Class
End Namespace
