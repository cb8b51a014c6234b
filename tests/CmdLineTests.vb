Public Class CmdLineTests
    Private Const Ini As String = "[Main]" & vbLf & "Name=Alice" & vbLf & "[Paths]" & vbLf & "Home=/tmp" & vbLf & "Log=/tmp/x.log" & vbLf

    <Fact>
    Sub SectionSwitchMarksThatSectionsRow()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdSecJump", "Paths")
        Assert.Equal(2, CType(GetF(f, "_CntSecJump"), ComboBox).SelectedValue)
        Assert.Equal(Color.Green, CType(GetF(f, "_gb"), Button())(2).BackColor)
    End Sub

    <Fact>
    Sub SectionOnlyLoadsJustThatSection()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdSecJump", "Paths", "_cmdSecOnly", True)
        Dim rows As String()() = GetF(f, "_ini")
        Assert.Equal({"[Paths]", "Home", "Log"}, rows.Select(Function(r) r(0)))
    End Sub

    <Fact>
    Sub WriteSwitchSavesWithoutAskingThenCloses()
        Dim dir As String = Folder("a.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"), "_cmdCPWB", True, "_inifileout", Path.Combine(dir, "out.ini"))
        Cell(f, 1, 1).Text = "Bob"
        Press(f, "_ButtSave")
        Assert.Contains("Name=Bob", File.ReadAllLines(Path.Combine(dir, "out.ini")))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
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
