''' <summary>
''' The window's jobs, run as a user runs them: the built exe under Mono on the test run's X
''' display, driven with xdotool and read back through the clipboard with xclip.
''' </summary>
Public Class FormJobs
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private Program As Process

    Private Sub Start(Optional svnrev As String = Nothing)
        Dim build As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Folder)
        For Each name In {"pbRevision.exe", "pbRevision.exe.config"}
            File.Copy(Path.Combine(build, name), Path.Combine(Folder, name))
        Next
        If svnrev IsNot Nothing Then File.WriteAllText(Path.Combine(Folder, "svnrev.txt"), svnrev)
        Program = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Folder, "pbRevision.exe") & """") With {.UseShellExecute = False})
    End Sub

    Friend Shared Function Run(tool As String, arguments As String) As String
        Dim p = Process.Start(New ProcessStartInfo(tool, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output = p.StandardOutput.ReadToEndAsync()
        If Not p.WaitForExit(30000) Then p.Kill() : Throw New TimeoutException(tool & " " & arguments)
        Return output.Result
    End Function

    ''' <summary>Runs the xdotool commands on the window named, once it shows, and returns the clipboard.</summary>
    Private Shared Function OnWindow(name As String, commands As String) As String
        Run("xdotool", "search --sync --onlyvisible --name """ & name & """ windowfocus --sync " & commands & " sleep 0.5")
        Return Run("xclip", "-o -selection clipboard")
    End Function

    Private Shared Function WindowText() As String
        Return OnWindow("pbRevision VB", "key ctrl+a ctrl+c")
    End Function

    Private Shared Function MessageText() As String
        Return OnWindow("^OK$", "key ctrl+c")
    End Function

    <Fact>
    Public Sub ListsEachHeadingWithItsValueInTheFilesOrder()
        Start("42" & vbCrLf & "2026/12/01 10:00:00" & vbCrLf & "now" & vbCrLf)
        Assert.StartsWith("$WCREV$:" & vbTab & """42""" & vbCrLf & "$WCDATE$:" & vbTab & """2026/12/01 10:00:00""" & vbCrLf & "$WCNOW$:" & vbTab & """now""" & vbCrLf, WindowText())
    End Sub

    <Fact>
    Public Sub MissingFileTellsToRunFromTheIdeFirstThenShowsTheWindow()
        Start()
        Dim message = MessageText()
        Assert.Contains("svnrev.txt", message)
        Assert.Contains("need run this using the Visual Studio IDE first", message)
        Run("xdotool", "key Return")
        Assert.StartsWith("$WCREV$:" & vbTab & """""svnrev.txt"" file not Found""" & vbCrLf, WindowText())
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgramWithCodeZero()
        Start("42" & vbCrLf)
        OnWindow("pbRevision VB", "mousemove --window %1 20 12 click 1")
        Assert.True(Program.WaitForExit(30000))
        Assert.Equal(0, Program.ExitCode)
    End Sub

    <Fact>
    Public Sub AboutShowsTheCopyright()
        Start("42" & vbCrLf)
        OnWindow("pbRevision VB", "mousemove --window %1 80 12 click 1")
        Assert.Contains("(C) 2008 Jane Doe", MessageText())
        Run("xdotool", "key Return")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Program.HasExited Then Program.Kill()
        Program.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
