Public Class CmdLineTests
    Private Const Ini As String = "[Main]" & vbLf & "Name=Alice" & vbLf & "[Paths]" & vbLf & "Home=/tmp" & vbLf & "Log=/tmp/x.log" & vbLf

    <Fact, Trait("Job", "9")>
    Sub SectionSwitchMarksThatSectionsRow()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdSecJump", "Paths")
        Assert.Equal(2, CType(GetF(f, "_CntSecJump"), ComboBox).SelectedValue)
        Assert.Equal(Color.Green, CType(GetF(f, "_gb"), Button())(2).BackColor)
    End Sub

    <Fact, Trait("Job", "9")>
    Sub SectionOnlyLoadsJustThatSection()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdSecJump", "Paths", "_cmdSecOnly", True)
        Dim rows As String()() = GetF(f, "_ini")
        Assert.Equal({"[Paths]", "Home", "Log"}, rows.Select(Function(r) r(0)))
    End Sub

    <Fact, Trait("Job", "11")>
    Sub WriteSwitchSavesWithoutAskingThenCloses()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdCPWB", True, "_inifileout", Path.Combine(dir, "out.ini"))
        Cell(f, 1, 1).Text = "Bob"
        Press(f, "_ButtSave")
        Assert.Contains("Name=Bob", File.ReadAllLines(Path.Combine(dir, "out.ini")))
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
    End Sub

    <Fact, Trait("Job", "10")>
    Sub OneColumnModeDrawsAndSavesOneColumn()
        Dim dir As String = Folder("list.txt", "apple" & vbLf & "pear" & vbLf & "plum" & vbLf)
        Dim f As Form1 = Open(Path.Combine(dir, "list.txt"), "_cmd1LineMode", True, "_inifileout", Path.Combine(dir, "out.txt"))
        Assert.Null(Cell(f, 1, 1))
        Assert.Equal(590, Cell(f, 1, 0).Width)
        Cell(f, 1, 0).Text = "peach"
        Click(f, "Save_Ini")
        Assert.Equal({"apple", "peach", "plum"}, File.ReadAllLines(Path.Combine(dir, "out.txt")))
    End Sub
End Class
