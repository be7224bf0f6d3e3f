' A small working replacement for TortoiseSVN's SubWCRev, which these machines lack: it fills the
' keywords of a template with the values of a Subversion working copy, read with Debian's svn.
'   subwcrev.exe WorkingCopyFolder TemplateFile OutputFile
Module Program

    Const TimeFormat = "yyyy/MM/dd HH:mm:ss"

    Function Main(args() As String) As Integer
        Dim info = Svn("svn", "info --xml -R", args(0))
        If info Is Nothing Then Return 1
        Dim version = Svn("svnversion", "", args(0))
        Dim properties = Svn("svn", "proplist --xml", args(0))
        If version Is Nothing OrElse properties Is Nothing Then Return 1

        Dim entries = XDocument.Parse(info).Root.<entry>
        Dim folder = entries.First()
        Dim lock = folder.<lock>.FirstOrDefault()
        Dim last = entries.<commit>.OrderBy(Function(c) CInt(c.@revision)).Last()
        Dim range = Split(version.Trim().TrimEnd("M"c, "S"c, "P"c), ":")
        Dim values As New Dictionary(Of String, String) From {
            {"WCREV", last.@revision}, {"WCDATE", LocalTime(last.<date>.Value)},
            {"WCNOW", Now.ToString(TimeFormat)}, {"WCRANGE", range.First() & ":" & range.Last()},
            {"WCURL", folder.<url>.Value}, {"WCLOCKDATE", LocalTime(lock?.<created>.Value)},
            {"WCLOCKOWNER", lock?.<owner>.Value}, {"WCLOCKCOMMENT", lock?.<comment>.Value}}
        Dim flags As New Dictionary(Of String, Boolean) From {
            {"WCMIXED", range.First() <> range.Last()}, {"WCMODS", version.Contains("M")}, {"WCINSVN", True},
            {"WCNEEDSLOCK", properties.Contains("""svn:needs-lock""")}, {"WCISLOCKED", lock IsNot Nothing}}

        ' $NAME$ takes a value, $NAME?a:b$ takes a or b; every other byte stays as it is.
        File.WriteAllText(args(2), Regex.Replace(File.ReadAllText(args(1)), "\$(WC[A-Z]+)(\?([^:$]*):([^$]*))?\$",
            Function(m)
                Dim name = m.Groups(1).Value
                If m.Groups(2).Success AndAlso flags.ContainsKey(name) Then Return If(flags(name), m.Groups(3).Value, m.Groups(4).Value)
                If Not m.Groups(2).Success AndAlso values.ContainsKey(name) Then Return values(name)
                Return m.Value
            End Function))
        Return 0
    End Function

    ''' <summary>Runs the tool on the folder; its errors go to the console and give Nothing.</summary>
    Function Svn(tool As String, options As String, folder As String) As String
        Dim p = Process.Start(New ProcessStartInfo(tool, options & " """ & folder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return If(p.ExitCode = 0, output, Nothing)
    End Function

    Function LocalTime(svnDate As String) As String
        If svnDate Is Nothing Then Return ""
        Return Date.Parse(svnDate, Nothing, Globalization.DateTimeStyles.RoundtripKind).ToLocalTime().ToString(TimeFormat)
    End Function
End Module
