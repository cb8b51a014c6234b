''' <summary>
''' Checks how Form1 behaves under its command-line switches. Each test writes its files into a
''' fresh temporary folder with Folder. Open then sets the private switch fields that command-line
''' parsing would set and shows the form, whose load reads the file. Assertions read private fields
''' and table cells by reflection, and edits go through cells and button handlers as a user's would.
''' </summary>
Public Class CmdLineTests
    Private Const Ini As String = "[Main]" & vbLf & "Name=Alice" & vbLf & "[Paths]" & vbLf & "Home=/tmp" & vbLf & "Log=/tmp/x.log" & vbLf

    <Fact, Trait("Job", "9")>
    Sub SectionSwitchMarksThatSectionsRow()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdSecJump", "Paths")
        ' Ini has five lines, [Main], Name, [Paths], Home and Log, so row 2 is [Paths]; the jump
        ' selects that row and colours its row button green.
        Assert.Equal(2, CType(GetF(f, "_CntSecJump"), ComboBox).SelectedValue)
        Assert.Equal(Color.Green, CType(GetF(f, "_RowButtons"), Button())(2).BackColor)
    End Sub

    <Fact, Trait("Job", "9")>
    Sub SectionOnlyLoadsJustThatSection()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdSecJump", "Paths", "_cmdSecOnly", True)
        Dim rows As String()() = GetF(f, "_ini")
        ' With the only-section flag set, rows before [Paths] are dropped, and the first cell of
        ' each remaining row is its section header or key.
        Assert.Equal({"[Paths]", "Home", "Log"}, rows.Select(Function(r) r(0)))
    End Sub

    <Fact, Trait("Job", "11")>
    Sub WriteSwitchSavesWithoutAskingThenCloses()
        Dim dir As String = Folder("a.ini", Ini, "a.ire", Settings & vbLf & "Home|Home|LOCK||EDIT|DLIST|;" & vbLf)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdCPWB", True, "_inifileout", Path.Combine(dir, "out.ini"))
        Cell(f, 1, 1).Text = "Bob"
        ' Row 3 is Home; emptying its value must still write the key, as "Home=".
        Cell(f, 3, 1).Text = ""
        Press(f, "_ButtSave")
        Assert.Equal({"[Main]", "Name=Bob", "[Paths]", "Home=", "Log=/tmp/x.log"}, File.ReadAllLines(Path.Combine(dir, "out.ini")))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact, Trait("Job", "11")>
    Sub WriteSwitchQuitsWithoutAsking()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdCPWB", True)
        Fire(CType(GetF(f, "Panel2"), Panel).Controls.Cast(Of Control).First(Function(c) c.Text = "Exit"), "OnClick")
        Assert.True(f.IsDisposed)
    End Sub

    <Fact, Trait("Job", "8")>
    Sub BackupSwitchCopiesTheIniIntoBackupini()
        Dim dir As String = Folder("a.ini", Ini)
        Directory.CreateDirectory(Path.Combine(dir, "backupini"))
        Open(Path.Combine(dir, "a.ini"), "_cmdbackup", True)
        Dim copy As String = Directory.GetFiles(Path.Combine(dir, "backupini")).Single()
        Assert.Matches("a\(\d\d-\d\d-\d{4}_\d\d-\d\d-\d\d\)\.ini$", copy)
        Assert.Equal(Ini, File.ReadAllText(copy))
        ' -b last, with no value, backs up too: the program is started with that command line.
        File.Delete(copy)
        Dim app As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """ """ & Path.Combine(dir, "a.ini") & """ -b") With
            {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' Polls every 100 ms for up to 300 tries, about 30 seconds, and ends early once the app
        ' exits or a backup file appears.
        For i As Integer = 1 To 300
            If app.HasExited OrElse Directory.GetFiles(Path.Combine(dir, "backupini")).Length > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' A form left open would keep the process running after the test.
        If Not app.HasExited Then app.Kill()
        Assert.Single(Directory.GetFiles(Path.Combine(dir, "backupini")))
    End Sub

    <Fact, Trait("Job", "10")>
    Sub OneColumnModeDrawsAndSavesOneColumn()
        Dim dir As String = Folder("list.txt", "apple" & vbLf & "pear" & vbLf & "plum" & vbLf)
        Dim f As Form1 = Open(Path.Combine(dir, "list.txt"), "_cmd1LineMode", True, "_inifileout", Path.Combine(dir, "out.txt"))
        ' One-column mode builds no value cells; row 1 is pear, the line replaced below.
        Assert.Null(Cell(f, 1, 1))
        Assert.Equal(590, Cell(f, 1, 0).Width)
        Cell(f, 1, 0).Text = "peach"
        Click(f, "Save_Ini")
        Assert.Equal({"apple", "peach", "plum"}, File.ReadAllLines(Path.Combine(dir, "out.txt")))
    End Sub
End Class
