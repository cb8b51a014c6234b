Public Class TypesTests
    Private Const Settings As String = "Types|Key|Value|Navy|White|||Gray|White||LightGray|Black|LightGray|Black|Honeydew|DarkGreen||||||||||||||||About"

    ''' <summary>Opens key=value lines with a schema of the given lines beside them.</summary>
    Private Function OpenTyped(ini As String, ParamArray schema() As String) As Form1
        Dim dir As String = Folder("t.ini", ini, "t.ire", Settings & vbLf & String.Join(vbLf, schema) & vbLf)
        Return Open(Path.Combine(dir, "t.ini"), "_inifileout", Path.Combine(dir, "out.ini"))
    End Function

    Private Function Saved(f As Form1) As String()
        Click(f, "Save_Ini")
        Return File.ReadAllLines(CStr(GetF(f, "_inifileout")))
    End Function

    <Fact>
    Sub SysColShowsPicksRestoresAndSavesTheColourName()
        Dim f As Form1 = OpenTyped("[Look]" & vbLf & "Back=Navy" & vbLf, "Back|Colour|LOCK||EDIT|SYSCOL|Red;Navy;Yellow")
        Dim box As ComboBox = Cell(f, 1, 1)
        Assert.Equal(Color.Navy, box.BackColor)
        Assert.Equal(Color.White, box.ForeColor)
        box.SelectedItem = "Yellow"
        Assert.Equal(Color.Yellow, box.BackColor)
        Assert.Equal(Color.Black, box.ForeColor)
        Fire(box, "OnEnter")
        box.Text = "Mauve"
        Fire(box, "OnLostFocus")
        Assert.Equal("Yellow", box.Text)
        Assert.Equal(Color.Yellow, box.BackColor)
        Assert.Contains("Back=Yellow", Saved(f))
    End Sub
End Class
