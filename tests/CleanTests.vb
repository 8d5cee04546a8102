''' <summary>
''' Tests a console program, loaded by the assembly name RemovePeggerHelp, by pointing it at a fresh
''' help folder through a registry value and then checking the resulting arcview.cnt and what it
''' printed. Run makes that folder under a shared temp root, optionally writes the file, stores the
''' folder as HelpPath, redirects the console and invokes the entry point. The shared constructor
''' sets the Mono registry location first, so registry writes under Mono land inside the temp root.
''' </summary>
Public Class CleanTests
    Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
    End Sub

    ' Points HelpPath at a new folder, with an arcview.cnt holding contents unless Nothing, and runs the program.
    Private Shared Function Run(contents As String, ByRef file As String) As String
        ' Each call gets its own random folder, so tests never read each other's files.
        Dim help = Path.Combine(Root, Path.GetRandomFileName())
        Directory.CreateDirectory(help)
        file = Path.Combine(help, "arcview.cnt")
        If contents IsNot Nothing Then System.IO.File.WriteAllText(file, contents)
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ESRI\ArcView GIS Version 3.0\CurrentVersion")
            key.SetValue("HelpPath", help)
        End Using
        Dim out As New StringWriter()
        Console.SetOut(out)
        ' Runs the entry point in this process, so its console output goes into out.
        Reflection.Assembly.Load("RemovePeggerHelp").EntryPoint.Invoke(Nothing, Nothing)
        Return out.ToString()
    End Function

    <Fact>
    Sub DropsPeggerLinesInAnyCase()
        Dim file = ""
        ' Mixes LF and CRLF breaks and puts Pegger, PEGGER and pegger at different places in a
        ' line; the expected result joins the kept lines with CRLF, including a trailing one.
        Dim said = Run("Keep 1" & vbLf & "2 Pegger=a" & vbCrLf & "Keep 2" & vbCrLf & "x PEGGER" & vbLf & "2 thepeggertool" & vbLf & "Keep 3", file)
        Assert.Equal("Keep 1" & vbCrLf & "Keep 2" & vbCrLf & "Keep 3" & vbCrLf, System.IO.File.ReadAllText(file))
        Assert.Contains("File successfully written", said)
    End Sub

    <Fact>
    Sub LeavesFileWithoutPeggerAsItWas()
        Dim file = ""
        Dim said = Run("Keep 1" & vbLf & "Peg 2", file)
        ' Peg is only a partial match, and the unchanged LF break with no trailing newline shows
        ' that the file was not rewritten.
        Assert.Equal("Keep 1" & vbLf & "Peg 2", System.IO.File.ReadAllText(file))
        Assert.Contains("File OK", said)
        ' Opens unshared only once the program has let go of the file.
        System.IO.File.Open(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Sub SaysWhenHelpFileIsMissing()
        Dim file = ""
        Dim said = Run(Nothing, file)
        Assert.Contains("arcview.cnt not found", said)
        ' A missing file must stay missing rather than be created empty.
        Assert.False(System.IO.File.Exists(file))
    End Sub
End Class
