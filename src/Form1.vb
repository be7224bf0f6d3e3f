#Region "Imports"

Imports System.IO

#End Region

Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' get svn revision values using subwcrev.exe and write to output file
        Dim MyProductVersion As String
        Dim MyItems() As String
        Dim MyHeadings() As String
        Dim MyVersion() As String


        ' Order must match the template lines in SvnCreateTemplate, since item i is line i of the
        ' generated file.
        MyHeadings = New String() {"$WCREV$", "$WCDATE$", "$WCNOW$", _
            "$WCRANGE$", "$WCMIXED$", "$WCMODS$", "$WCURL$", _
            "$WCNOW$", "$WCINSVN?Versioned:Not Versioned$", _
            "$WCNEEDSLOCK$", "$WCISLOCKED$", "$WCLOCKDATE$", "$WCLOCKOWNER$", "$WCLOCKCOMMENT$"}

        ' The "0" only survives if SvnGetlatestRev throws out of its own handlers.
        MyItems = New String() {"0", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}

        Try
            SvnGetlatestRev(MyItems)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        ' create version string for vb exe
        MyVersion = Split(Application.ProductVersion, ".")
        MyProductVersion = String.Format("{0}.{1}.{2}.{3}", MyVersion(0), MyVersion(1), MyVersion(2), MyItems(0))

        ' output revision data to form
        RichTextBox1.Text = ""

        ' The file ends with vbCrLf, so Split yields one trailing empty item, e.g. 14 lines give
        ' 15 items.
        For i As Integer = 0 To Math.Min(MyItems.Length, MyHeadings.Length) - 1
            RichTextBox1.Text = RichTextBox1.Text & MyHeadings(i) & ":" & vbTab & """" & MyItems(i) & """" & vbCrLf
        Next


    End Sub

    ''' <summary>
    ''' Returns <c>True</c> if launched in debug mode inside Visual Studio
    ''' </summary>
    Public Function InIde() As Boolean
        Return System.Diagnostics.Debugger.IsAttached
    End Function

    Private Sub SvnCreateTemplate(ByVal strTemplateFile As String)
        Dim wStrm As IO.StreamWriter
        Dim strRevTemplate As String = "$WCREV$" + vbCrLf + _
            "$WCDATE$" + vbCrLf + _
            "$WCNOW$" + vbCrLf + _
            "$WCRANGE$" + vbCrLf + _
            "$WCMIXED?Mixed update revision:Not mixed$" + vbCrLf + _
            "$WCMODS?Modified:Not modified$" + vbCrLf + _
            "$WCURL$" + vbCrLf + _
            "$WCNOW$" + vbCrLf + _
            "$WCINSVN?Versioned:Not Versioned$" + vbCrLf + _
            "$WCNEEDSLOCK?Lock Required:Lock not required$" + vbCrLf + _
            "$WCISLOCKED?Locked:Not Locked$" + vbCrLf + _
            "$WCLOCKDATE$" + vbCrLf + _
            "$WCLOCKOWNER$" + vbCrLf + _
            "$WCLOCKCOMMENT$" + vbCrLf

        Try
            wStrm = New IO.StreamWriter(strTemplateFile)
            wStrm.Write(strRevTemplate)
            wStrm.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' ByRef because the caller's array is replaced by the Split result, not filled in place.
    ''' </summary>
    Private Sub SvnGetlatestRev(ByRef aRevData() As String)
        ' place subwcrev.exe in the build folder ( $(ProjectDir) ) so that it will run as a pre-build command in VS2008
        ' Both files sit beside the exe; without a debugger nothing is generated and the
        ' svnrev.txt left by an earlier debug run is read.
        Dim strInput As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "svntemplate.txt")
        Dim strOutput As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "svnrev.txt")

        ' get svn revision
        ' run in "build" folder: subwcrev.exe "%build%\..\.." "%build%\svntemplate.txt" %build%\svnrev.txt
        If InIde() Then
            Dim dir As New DirectoryInfo(Application.ExecutablePath)
            ' The exe path itself is the start, so three Parent steps climb past bin\Debug to the
            ' project folder, e.g. C:\Proj\bin\Debug\pbRevision.exe gives C:\Proj. This is outside
            ' the Try, so a shallower path throws into the caller's Catch.
            Dim strWorkingDirectory As String = dir.Parent.Parent.Parent.FullName


            ' create template file
            SvnCreateTemplate(strInput)

            ' run external process
            Try
                ' execute SubWcRev
                Dim MyProcess As New Process
                Dim output As String
                With MyProcess.StartInfo
                    .UseShellExecute = True
                    .FileName = "subwcrev.exe"      ' assume it is in the system path environment variable - it is included with tortoisesvn
                    .Arguments = """" & strWorkingDirectory & """ """ & strInput & """ """ & strOutput & """"
                    ' This later assignment is the one in effect; it must be False for
                    ' RedirectStandardOutput to work.
                    .UseShellExecute = False
                    .RedirectStandardOutput = True
                End With

                If MyProcess.Start() Then
                    ' Read all output before WaitForExit so a full pipe buffer cannot block the
                    ' child while we wait on it.
                    output = MyProcess.StandardOutput.ReadToEnd
                    Console.WriteLine(output)
                    MyProcess.WaitForExit()
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                ' no new output: drop the older one so that it is not shown as current
                File.Delete(strOutput)
            End Try

        End If

        ' read in svnrev.txt and store in array
        Dim strRevData As String = ""
        Try
            Dim strFileReader As New System.IO.StreamReader(strOutput)
            strRevData = strFileReader.ReadToEnd()
            strFileReader.Close()
            aRevData = Split(strRevData, vbCrLf)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            If InIde() Then
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & _
                                     "This is probably because this project is not under subversion revision control yet or the output file was not created by ""subwcrev.exe""")
            Else
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & _
                                     "This is probably because the output file ""svnrev.txt"" has not been created yet - need run this using the Visual Studio IDE first to create the svnrev.txt file containing the SVN values!")

            End If
            ' Overwrites the revision slot, so the message also becomes the fourth version part.
            aRevData(0) = """svnrev.txt"" file not Found"

        End Try

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        MessageBox.Show("(C) 2008 Jane Doe, www.revision-tool.example")
    End Sub
End Class
