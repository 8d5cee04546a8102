''' <summary>
''' Deletes every line containing "pegger", in any letter case, from the ArcView 3.0 help contents
''' file. Main reads the help folder from the HelpPath registry value, builds the filtered text in
''' memory, and overwrites the file only if at least one line was removed.
''' </summary>
Module Clean

    Sub Main()
        Dim helpPath As String, REG_PATH As String, objRegKey As Microsoft.Win32.RegistryKey
        Dim helpfile As String
        Const HELP_KEY As String = "HelpPath"
        Dim newContents As String, infile As System.IO.StreamReader, changed As Boolean = False
        Dim outfile As System.IO.StreamWriter

        REG_PATH = "SOFTWARE\\ESRI\\ArcView GIS Version 3.0\\CurrentVersion"

        objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(REG_PATH, False)
        If Not objRegKey Is Nothing Then
            Console.WriteLine("ArcView 3.x registry key found...")
            ' A missing value yields the default 0, stored as the text "0". If the key itself is
            ' absent, helpPath stays Nothing and the path becomes "\arcview.cnt".
            helpPath = objRegKey.GetValue(HELP_KEY, 0)
            objRegKey.Close()
        End If
        Console.WriteLine("ArcView help directory found at: " & helpPath & "...")

        helpfile = helpPath & "\arcview.cnt"
        If System.IO.File.Exists(helpfile) Then
            infile = System.IO.File.OpenText(helpfile)
            While infile.Peek <> -1
                Dim line As String
                line = infile.ReadLine
                ' InStr returns 0 when the text is absent, and text comparison makes "Pegger"
                ' match too.
                If InStr(line, "pegger", CompareMethod.Text) = 0 Then
                    newContents = newContents & line & vbCrLf
                Else : changed = True
                End If
            End While
            ' Close the reader on both paths; it still holds the file that may be recreated next.
            infile.Close()

            If changed Then
                ' CreateText overwrites the original with the kept lines, each ending in CRLF.
                outfile = System.IO.File.CreateText(helpfile)
                outfile.Write(newContents)
                outfile.Flush()
                outfile.Close()
                Console.WriteLine("File successfully written")
            Else : Console.WriteLine("Reference to Pegger not found. File OK")
            End If
        Else : Console.WriteLine(helpfile & " not found")
        End If
    End Sub

End Module
