''' <summary>
''' Covers opening an ini with and without a .ire schema of the same base name, then saving it. With
''' no schema, the saved file repeats every original line, comments and blank lines included, and
''' only the edited value changes. With a schema, the first .ire line fills the header panel. Each
''' later line sets a key's shown name, lock, help text and type.
''' </summary>
Public Class StartTests
    Private Const Ini As String = "; sample" & vbLf & "[Main]" & vbLf & "Name=Alice" & vbLf & "Port=8080" & vbLf & vbLf & "[Paths]" & vbLf & "Home=/tmp" & vbLf

    <Fact, Trait("Job", "1")>
    Sub OpensWithoutSchemaAndSavesAnEditToANewFile()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_inifileout", Path.Combine(dir, "out.ini"))
        ' Row 2 is Name, since the comment takes row 0 and [Main] row 1.
        Cell(f, 2, 1).Text = "Bob"
        Click(f, "Save_Ini")
        Assert.Equal({"; sample", "[Main]", "Name=Bob", "Port=8080", "", "[Paths]", "Home=/tmp"},
                     File.ReadAllLines(Path.Combine(dir, "out.ini")))
        ' -d: the file that was opened stays as it was.
        Assert.Equal(Ini, File.ReadAllText(Path.Combine(dir, "a.ini")))
    End Sub

    <Fact, Trait("Job", "2")>
    Sub OpensWithTheSchemaBesideTheIni()
        ' The second .ire line reads: key, help text, LOCK, shown name, EDIT, type; the first is
        ' the settings line whose leading field is the panel title.
        Dim dir As String = Folder("a.ini", Ini, "a.ire",
            "Demo|Setting|Value|Navy|White|||Gray|White||LightGray|Black|LightGray|Black|Honeydew|DarkGreen" & New String("|"c, 16) & "About" & vbLf &
            "Name|The user name|LOCK|User name|EDIT|TEXT" & vbLf)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"))
        Dim panel As Panel = GetF(f, "Panel1")
        Assert.Contains(panel.Controls.Cast(Of Control), Function(c) c.Text = "Demo")
        Dim key As TextBox = Cell(f, 2, 0)
        Assert.Equal("User name", key.Text)
        Assert.True(key.ReadOnly)
        ' Port has no schema line, so its key cell stays editable.
        Assert.False(CType(Cell(f, 3, 0), TextBox).ReadOnly)
        Fire(key, "OnMouseHover")
        ' Hovering the key cell puts the key's help text into the help box.
        Assert.Equal("The user name", CType(GetF(f, "helptext"), RichTextBox).Text)
        ' A locked key shown under another name is saved under its own.
        SetF(f, "_inifileout", Path.Combine(dir, "out.ini"))
        Click(f, "Save_Ini")
        Assert.Contains("Name=Alice", File.ReadAllLines(Path.Combine(dir, "out.ini")))
    End Sub
End Class

Public Class NotepadTests
    <Fact, Trait("Job", "15")>
    Sub NotepadButtonOpensTheSavedIni()
        Dim dir As String = Folder("a.ini", "[Main]" & vbLf & "Name=Alice" & vbLf)
        ' A notepad.exe of the test's own on PATH copies the file it is handed to "seen".
        Dim seen As String = Path.Combine(dir, "seen")
        ' The script is marked executable and put first on PATH, so the form's call to notepad.exe
        ' finds it before any other.
        File.WriteAllText(Path.Combine(dir, "notepad.exe"), "#!/bin/sh" & vbLf & "cp ""$1"" " & seen & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "notepad.exe")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_inifileout", Path.Combine(dir, "out.ini"))
        Click(f, "Save_Ini")
        Press(f, "_ButtNoteP")
        ' The process runs without being awaited, so the test polls up to 100 times at 100 ms,
        ' about ten seconds, for the copy.
        For i As Integer = 1 To 100
            If File.Exists(seen) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("[Main]" & vbLf & "Name=Alice" & vbLf, File.ReadAllText(seen))
    End Sub
End Class
