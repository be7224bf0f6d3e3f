''' <summary>
''' The program's jobs, run as a user runs them: the built exe under Mono on the test run's X
''' display, driven with xdotool and read back through the clipboard with xclip.
''' </summary>
Public Class FormJobs
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Every test calls Start, so Dispose can wait on this process.
    ''' </summary>
    Private Program As Process

    ''' <summary>
    ''' Starts a copy of the built exe in Folder; given a debugFolder, in that folder through the
    ''' debugger stand-in with the subwcrev replacement on PATH, as the README's IDE command does.
    ''' </summary>
    Private Sub Start(svnrev As String, Optional debugFolder As String = Nothing)
        Dim build As String = AppDomain.CurrentDomain.BaseDirectory
        ' IDE tests pass a folder inside Folder, so Dispose still deletes it.
        Dim exeFolder = If(debugFolder, Folder)
        Directory.CreateDirectory(exeFolder)
        For Each name In {"pbRevision.exe", "pbRevision.exe.config"}
            File.Copy(Path.Combine(build, name), Path.Combine(exeFolder, name))
        Next
        ' Passing Nothing leaves svnrev.txt absent, which the missing-file and IDE tests rely on.
        If svnrev IsNot Nothing Then File.WriteAllText(Path.Combine(exeFolder, "svnrev.txt"), svnrev)
        Dim exe = """" & Path.Combine(exeFolder, "pbRevision.exe") & """"
        Dim startInfo As New ProcessStartInfo("mono", exe) With {.UseShellExecute = False}
        If debugFolder IsNot Nothing Then
            Dim stubs = Path.GetFullPath(Path.Combine(build, "../../../../stubs"))
            startInfo.Arguments = """" & Path.Combine(stubs, "debugger/bin/Debug/debugger.exe") & """ " & exe
            ' Prepending puts the replacement subwcrev ahead of any other on PATH.
            startInfo.EnvironmentVariables("PATH") = Path.Combine(stubs, "subwcrev/bin/Debug") & ":" & startInfo.EnvironmentVariables("PATH")
        End If
        Program = Process.Start(startInfo)
    End Sub

    Private Shared Function Run(tool As String, arguments As String) As String
        Dim p = Process.Start(New ProcessStartInfo(tool, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading asynchronously keeps a full output pipe from blocking the tool while WaitForExit
        ' waits; after 30 s the tool is killed and the test fails.
        Dim output = p.StandardOutput.ReadToEndAsync()
        If Not p.WaitForExit(30000) Then p.Kill() : Throw New TimeoutException(tool & " " & arguments)
        Return output.Result
    End Function

    ''' <summary>Runs the xdotool commands on the window named, once it shows, and returns the clipboard.</summary>
    Private Shared Function OnWindow(name As String, commands As String) As String
        ' In commands, %1 is the window the search found; the closing sleep lets the copy reach
        ' the clipboard before xclip reads it.
        Run("xdotool", "search --sync --onlyvisible --name """ & name & """ windowfocus --sync " & commands & " sleep 0.5")
        Return Run("xclip", "-o -selection clipboard")
    End Function

    Private Shared Function WindowText() As String
        Return OnWindow("pbRevision VB", "key ctrl+a ctrl+c")
    End Function

    Private Shared Function MessageText() As String
        ' The anchored pattern matches only a window named exactly OK.
        Return OnWindow("^OK$", "key ctrl+c")
    End Function

    Private Sub ClickExit()
        ' The point 20,12 is the Exit item; About is clicked at 80,12.
        OnWindow("pbRevision VB", "mousemove --window %1 20 12 click 1")
        Assert.True(Program.WaitForExit(30000))
    End Sub

    <Fact>
    Public Sub ListsEachHeadingWithItsValueInTheFilesOrder()
        ' The lines appear as heading, tab and the quoted value, joined by CRLF.
        Start("42" & vbCrLf & "2026/12/01 10:00:00" & vbCrLf & "now" & vbCrLf)
        Assert.StartsWith("$WCREV$:" & vbTab & """42""" & vbCrLf & "$WCDATE$:" & vbTab & """2026/12/01 10:00:00""" & vbCrLf & "$WCNOW$:" & vbTab & """now""" & vbCrLf, WindowText())
    End Sub

    <Fact>
    Public Sub MissingFileTellsToRunFromTheIdeFirstThenShowsTheWindow()
        Start(Nothing)
        Dim message = MessageText()
        Assert.Contains("svnrev.txt", message)
        Assert.Contains("need run this using the Visual Studio IDE first", message)
        Run("xdotool", "key Return")
        Assert.StartsWith("$WCREV$:" & vbTab & """""svnrev.txt"" file not Found""" & vbCrLf, WindowText())
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgramWithCodeZero()
        Start("42" & vbCrLf)
        ClickExit()
        Assert.Equal(0, Program.ExitCode)
    End Sub

    <Fact>
    Public Sub AboutShowsTheCopyright()
        Start("42" & vbCrLf)
        OnWindow("pbRevision VB", "mousemove --window %1 80 12 click 1")
        Assert.Contains("(C) 2008 Jane Doe", MessageText())
        Run("xdotool", "key Return")
    End Sub

    <Fact>
    Public Sub FromTheIdeWritesTheTemplateAndTheWorkingCopysValues()
        Dim repository = "file://" & Path.Combine(Folder, "repository")
        Directory.CreateDirectory(Folder)
        Run("svnadmin", "create """ & Path.Combine(Folder, "repository") & """")
        Run("svn", "mkdir -m start """ & repository & "/project""")
        Run("svn", "checkout """ & repository & "/project"" """ & Path.Combine(Folder, "project") & """")
        Dim exeFolder = Path.Combine(Folder, "project", "bin", "Debug")
        Start(Nothing, exeFolder)
        ClickExit()
        Dim values = File.ReadAllLines(Path.Combine(exeFolder, "svnrev.txt"))
        Assert.Equal("1", values(0))
        Assert.Equal(repository & "/project", values(6))
        Assert.Contains("$WCMODS?Modified:Not modified$" & vbCrLf, File.ReadAllText(Path.Combine(exeFolder, "svntemplate.txt")))
    End Sub

    <Fact>
    Public Sub FromTheIdeOutsideAWorkingCopySaysSo()
        Start(Nothing, Path.Combine(Folder, "project", "bin", "Debug"))
        Assert.Contains("not under subversion revision control yet", MessageText())
        Run("xdotool", "key Return")
        ClickExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ends what is left of the program, the debugger stand-in's child too.
        Run("pkill", "-f " & Folder)
        Program.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
