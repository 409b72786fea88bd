<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the built program as a user would, answers its message boxes under Xvfb with xdotool, and
''' reaches the forms' private members for the tests that run a form in this process.
''' </summary>
Public Module TestSupport
    Public ReadOnly RepoRoot As String = FindRoot()
    Public ReadOnly ProgramDir As String = Path.Combine(RepoRoot, "src", "bin", "Debug", "net48")
    Public ReadOnly DocImpPort As String = If(Environment.GetEnvironmentVariable("DOCIMP_PORT"), "8731")

    Public Class Run
        Public Ended As Boolean
        Public Output As String
        Public Dialogs As Integer
    End Class

    Private Function FindRoot() As String
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "run.sh"))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        Loop
        Return folder
    End Function

    ''' <summary>./run.sh ARGS, answering each message box, until the program ends or the seconds run out.</summary>
    Public Function RunProgram(ByVal seconds As Integer, ParamArray args() As String) As Run
        Dim start As New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot, "run.sh") & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim output As New Text.StringBuilder
        Dim result As New Run
        Using program As Process = Process.Start(start)
            Dim collect As DataReceivedEventHandler = Sub(s, e)
                                                          SyncLock output
                                                              output.AppendLine(e.Data)
                                                          End SyncLock
                                                      End Sub
            AddHandler program.OutputDataReceived, collect
            AddHandler program.ErrorDataReceived, collect
            program.BeginOutputReadLine()
            program.BeginErrorReadLine()
            Dim deadline = DateTime.Now.AddSeconds(seconds)
            Do Until program.WaitForExit(300) OrElse DateTime.Now > deadline
                result.Dialogs += AnswerOpenDialogs()
            Loop
            result.Ended = program.HasExited
            If Not result.Ended Then program.Kill()
            program.WaitForExit()
        End Using
        result.Output = output.ToString()
        Return result
    End Function

    ''' <summary>Runs ./run.sh ARGS again over the image an earlier run left, and asserts the run ends quietly and replaces it.</summary>
    Public Sub RepeatRunReplaces(ByVal image As String, ParamArray args() As String)
        File.SetLastWriteTime(image, New DateTime(2000, 1, 1))
        Dim run = RunProgram(60, args)
        Assert.True(run.Ended, run.Output)
        Assert.Equal(0, run.Dialogs)
        Assert.True(File.GetLastWriteTime(image).Year > 2000)
    End Sub

    ''' <summary>Runs the action on this thread while another one answers the message boxes it shows.</summary>
    Public Function AnswerDialogs(ByVal action As Action) As Integer
        Dim answered As Integer = 0
        Dim done As Boolean = False
        Dim answering As New Threading.Thread(Sub()
                                                  Do Until done
                                                      answered += AnswerOpenDialogs()
                                                      Threading.Thread.Sleep(300)
                                                  Loop
                                              End Sub)
        answering.Start()
        Try
            action()
        Finally
            done = True
            answering.Join()
        End Try
        Return answered
    End Function

    ''' <summary>Clicks the OK button of each message box on the screen; returns how many it clicked.</summary>
    Private Function AnswerOpenDialogs() As Integer
        Dim buttons = RunShell("xdotool search --onlyvisible --name ^OK$").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each button In buttons
            RunShell("xdotool mousemove --window " & button & " 5 5 click 1")
        Next
        Return buttons.Length
    End Function

    ''' <summary>Runs a command line through sh and returns what it printed.</summary>
    Public Function RunShell(ByVal command As String) As String
        Dim start As New ProcessStartInfo("sh", "-c '" & command & "'") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using child As Process = Process.Start(start)
            Dim text = child.StandardOutput.ReadToEnd()
            child.StandardError.ReadToEnd()
            child.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>Makes Build.mdb in the folder from src/Build.sql and the tests' rows, as the README tells a user.</summary>
    Public Sub MakeDatabase(ByVal folder As String)
        File.Delete(Path.Combine(folder, "Build.mdb"))
        RunShell("cd """ & folder & """ && sqlite3 Build.mdb < """ & Path.Combine(RepoRoot, "src", "Build.sql") & """ && sqlite3 Build.mdb < """ &
              Path.Combine(RepoRoot, "tests", "renovation.Tests", "Case.sql") & """")
    End Sub

    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(target, value)
    End Sub

    Public Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(target)
    End Function

    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, args)
    End Function
End Module
