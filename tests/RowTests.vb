''' <summary>
''' Tests the row tools on a three-key ini, where row 0 is [Main] and rows 1 to 3 are A, B and C. A
''' left mouse-down on a row's button sets the one selected row, _SelRow; a right one adds the row
''' to the marked list, _SelCopyList. Insert, delete, copy and move act on these two states. Each
''' test then reads the table back as key=value strings, which shows that text typed into cells
''' before an action survives the rebuild.
''' </summary>
Public Class RowTests
    Private Const Ini As String = "[Main]" & vbLf & "A=1" & vbLf & "B=2" & vbLf & "C=3" & vbLf

    Private Function OpenRows(ParamArray schema() As String) As Form1
        Dim dir As String = Folder("r.ini", Ini)
        ' With no schema lines no .ire is written and the ini opens alone; otherwise the shared
        ' settings line comes first, then one line per key.
        If schema.Length > 0 Then File.WriteAllText(Path.Combine(dir, "r.ire"), Settings & vbLf & String.Join(vbLf, schema) & vbLf)
        Return Open(Path.Combine(dir, "r.ini"), "_inifileout", Path.Combine(dir, "out.ini"))
    End Function

    ''' <summary>Clicks a row's button: left selects it, right marks it.</summary>
    Private Sub RowClick(f As Form1, row As Integer, button As MouseButtons)
        Fire(CType(GetF(f, "_RowButtons"), Button())(row), "OnMouseDown", New MouseEventArgs(button, 1, 0, 0, 0))
    End Sub

    Private Function Rows(f As Form1) As String()
        ' Cells are joined with '=', so the header row, whose value cell is empty, reads
        ' '[Main]='.
        Return CType(GetF(f, "_ini"), String()()).Select(Function(r) String.Join("=", r)).ToArray()
    End Function

    <Fact, Trait("Job", "5")>
    Sub LeftClickSelectsOneRowAndRightClickMarksRows()
        Dim f As Form1 = OpenRows()
        Dim gb As Button() = GetF(f, "_RowButtons")
        RowClick(f, 1, MouseButtons.Left)
        RowClick(f, 2, MouseButtons.Left)
        ' The earlier selection, row 1, goes back to light gray while the new one turns blue.
        Assert.Equal({Color.LightGray, Color.Blue}, {gb(1).BackColor, gb(2).BackColor})
        Assert.Equal(2, GetF(f, "_SelRow"))
        RowClick(f, 2, MouseButtons.Right)
        RowClick(f, 3, MouseButtons.Right)
        ' A right click clears the single selection, leaving _SelRow at -1.
        Assert.Equal(-1, GetF(f, "_SelRow"))
        Assert.Equal({2, 3}, CType(GetF(f, "_SelCopyList"), List(Of Integer)))
        RowClick(f, 3, MouseButtons.Left)
        ' Left-clicking the marked row 3 takes it off the list, and it turns blue as the selected
        ' row.
        Assert.Equal({2}, CType(GetF(f, "_SelCopyList"), List(Of Integer)))
        Assert.Equal(Color.Blue, gb(3).BackColor)
    End Sub

    <Fact, Trait("Job", "5")>
    Sub InsertAddsAsManyLinesAsRowsUpToTheMarkedOne()
        ' A is shown as Alpha with its key locked; the value edited in the selected row is kept.
        Dim f As Form1 = OpenRows("A|A|LOCK|Alpha|EDIT|TEXT")
        Cell(f, 1, 1).Text = "11"
        RowClick(f, 1, MouseButtons.Left)
        RowClick(f, 3, MouseButtons.Right)
        Click(f, "Insert_Row")
        ' Selected row 1 and marked row 3 give 3 - 1 = 2 new lines below A; A is saved under its
        ' own key with the edited 11, not as Alpha.
        Assert.Equal({"[Main]=", "A=11", "{Inserted Line}={Inserted Line}", "{Inserted Line}={Inserted Line}", "B=2", "C=3"}, Rows(f))
        Assert.Equal(-1, GetF(f, "_SelRow"))
    End Sub

    <Fact, Trait("Job", "5")>
    Sub DeleteRemovesTheMarkedRows()
        Dim f As Form1 = OpenRows()
        Cell(f, 3, 1).Text = "30"
        RowClick(f, 1, MouseButtons.Right)
        RowClick(f, 2, MouseButtons.Right)
        Click(f, "Delete_Rows")
        ' Both marked rows go, and C keeps the 30 typed before the delete.
        Assert.Equal({"[Main]=", "C=30"}, Rows(f))
    End Sub

    <Fact, Trait("Job", "5")>
    Sub CopyPutsTheMarkedRowsAboveTheSelectedOne()
        ' The selected row B has its key locked; edited values are copied and kept all the same.
        Dim f As Form1 = OpenRows("B|B|LOCK|Bee|EDIT|TEXT")
        Cell(f, 1, 1).Text = "11"
        Cell(f, 2, 1).Text = "22"
        RowClick(f, 3, MouseButtons.Right)
        RowClick(f, 1, MouseButtons.Right)
        RowClick(f, 2, MouseButtons.Left)
        Click(f, "Copy_Rows")
        ' Marked rows are copied in row order, not click order: 3 was marked before 1, yet A comes
        ' before C. They go above the selected B, so the originals shift down to rows 3 to 5.
        Assert.Equal({"[Main]=", "A=11", "C=3", "A=11", "B=22", "C=3"}, Rows(f))
    End Sub

    <Fact, Trait("Job", "5")>
    Sub MoveSwapsTheSelectedRowWithItsNeighbourAndFollowsIt()
        ' An edit in a row that does not move is kept as well.
        Dim f As Form1 = OpenRows()
        Cell(f, 3, 1).Text = "30"
        RowClick(f, 1, MouseButtons.Left)
        Click(f, "Move_Row_Down")
        Assert.Equal({"[Main]=", "B=2", "A=1", "C=30"}, Rows(f))
        ' The selection follows A down to row 2.
        Assert.Equal(2, GetF(f, "_SelRow"))
        Click(f, "Move_Row_Down")
        Click(f, "Move_Row_Up")
        Cell(f, 3, 1).Text = "33"
        ' A was moved down to row 3 and back up to row 2; this move returns it to row 1, and C
        ' keeps the 33 typed in between.
        Click(f, "Move_Row_Up")
        Assert.Equal({"[Main]=", "A=1", "B=2", "C=33"}, Rows(f))
        ' Row 1 is blue because the selection followed A back to the top.
        Assert.Equal(Color.Blue, CType(GetF(f, "_RowButtons"), Button())(1).BackColor)
    End Sub

    <Fact, Trait("Job", "5")>
    Sub RefreshTakesTheEditsIntoTheTable()
        Dim f As Form1 = OpenRows()
        Cell(f, 2, 0).Text = "Bee"
        ' Refresh writes the renamed key into the table, and the rebuilt cell shows it again.
        Press(f, "_ButtRefr")
        Assert.Equal("Bee=2", Rows(f)(2))
        Assert.Equal("Bee", Cell(f, 2, 0).Text)
    End Sub
End Class

Public Class NavigateTests
    Private Const Ini As String = "; top" & vbLf & "[Main]" & vbLf & "Name=Alice" & vbLf & "[Paths]" & vbLf & "Home=/tmp" & vbLf

    <Fact, Trait("Job", "4")>
    Sub ListsHoldTheSectionsAndTheKeysAndJumpToThem()
        Dim dir As String = Folder("n.ini", Ini)
        Dim f As Form1 = Open(Path.Combine(dir, "n.ini"))
        ' Each entry pairs a name with its table row in brackets; '; top' takes row 0 and appears
        ' in neither list.
        Assert.Equal({"[Main] (1)", "[Paths] (3)"}, CType(GetF(f, "_SecList"), Dictionary(Of String, Integer)).Keys)
        Assert.Equal({"[Main] (1)", "    Name (2)", "[Paths] (3)", "    Home (4)"}, CType(GetF(f, "_KeyList"), Dictionary(Of String, Integer)).Keys)
        Dim gb As Button() = GetF(f, "_RowButtons")
        ' Index 3 is '    Home (4)', so row 4's button turns green; in the section list, index 1
        ' leads to row 3 the same way.
        CType(GetF(f, "_CntKeyJump"), ComboBox).SelectedIndex = 3
        Assert.Equal(Color.Green, gb(4).BackColor)
        CType(GetF(f, "_CntSecJump"), ComboBox).SelectedIndex = 1
        Assert.Equal(Color.Green, gb(3).BackColor)
    End Sub
End Class
