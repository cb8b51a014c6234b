''' <summary>
''' Checks how the type in field 5 of a key's schema line turns the value cell into its own control,
''' and how that control checks, converts and saves its value. Each test writes an ini and a .ire
''' beside it and opens the form with saves going to out.ini. It then drives cells by setting text
''' or firing focus and click events. Results are read from the control, the info box or the saved
''' lines. Fields after the type adjust each control.
''' </summary>
Public Class TypesTests
    ''' <summary>Opens the ini lines with a schema of the given lines beside them; saves go to out.ini.</summary>
    Private Function OpenTyped(ini As String, ParamArray schema() As String) As Form1
        ' The shared settings line comes first, so key lines start on the second .ire line.
        Dim dir As String = Folder("t.ini", ini, "t.ire", Settings & vbLf & String.Join(vbLf, schema) & vbLf)
        Return Open(Path.Combine(dir, "t.ini"), "_inifileout", Path.Combine(dir, "out.ini"))
    End Function

    Private Function Saved(f As Form1) As String()
        Click(f, "Save_Ini")
        ' The save click must run first, so that the file named by _inifileout holds the current
        ' values.
        Return File.ReadAllLines(CStr(GetF(f, "_inifileout")))
    End Function

    Private Function Info(f As Form1) As String
        Return CType(GetF(f, "picboxinfo"), RichTextBox).Text
    End Function

    <Fact, Trait("Job", "3")>
    Sub NumChecksWholeNumbersDecimalsMinAndMax()
        Dim f As Form1 = OpenTyped("[N]" & vbLf & "Port=80" & vbLf & "Ratio=0.5" & vbLf,
                                   "Port|Port|LOCK||EDIT|NUM||CHECK|1|100", "Ratio|Ratio|LOCK||EDIT|NUM|FLOAT|CHECK|0.1|1")
        Dim port As TextBox = Cell(f, 1, 1), ratio As TextBox = Cell(f, 2, 1)
        Assert.NotEqual(Color.Red, port.BackColor)
        Assert.NotEqual(Color.Red, ratio.BackColor)
        ' Port's rule is a whole number from 1 to 100: abc is no number, 2.5 and 0.5 are not
        ' whole, and 101 is over the maximum.
        For Each bad As String In {"abc", "2.5", "0.5", "101"}
            port.Text = bad
            Fire(port, "OnLostFocus")
            Assert.Equal(Color.Red, port.BackColor)
        Next
        ' Only the last failure's message remains, so after 101 the info box speaks of the
        ' maximum.
        Assert.StartsWith("You entered a value which is higher than the maximum", Info(f))
        port.Text = "100"
        ' 100 is exactly the maximum; after a click the cell is not red and the info box is empty.
        Fire(port, "OnClick")
        Assert.NotEqual(Color.Red, port.BackColor)
        Assert.Equal("", Info(f))
        ' FLOAT lets decimals through, so 0.05 fails only against the minimum of 0.1.
        ratio.Text = "0.05"
        Fire(ratio, "OnLostFocus")
        Assert.StartsWith("You entered a value which is lower than minimum", Info(f))
        ' Zero is held to the minimum like any other number.
        port.Text = "0"
        Fire(port, "OnLostFocus")
        Assert.Equal(Color.Red, port.BackColor)
    End Sub

    <Fact, Trait("Job", "3")>
    Sub ListOffersTheChoicesOfField8()
        Dim f As Form1 = OpenTyped("[L]" & vbLf & "Mode=fast" & vbLf & "Mode2=odd" & vbLf,
                                   "Mode|Mode|LOCK||EDIT|LIST|2|Y|slow#fast#off", "Mode2|Mode|LOCK||EDIT|LIST|1|N|slow#fast")
        Dim pick As ComboBox = Cell(f, 1, 1), typed As ComboBox = Cell(f, 2, 1)
        ' The choices come from field 8, split on '#', and are listed sorted.
        Assert.Equal({"fast", "off", "slow"}, pick.Items.Cast(Of String))
        Assert.Equal("fast", pick.SelectedItem)
        ' Mode2 has N in field 7; its box accepts typed text, so 'odd', which is not one of its
        ' choices, is still shown.
        Assert.Equal(ComboBoxStyle.DropDown, typed.DropDownStyle)
        Assert.Equal("odd", typed.Text)
    End Sub

    <Fact, Trait("Job", "3")>
    Sub BoolDropDownFallsBackToItsThirdOption()
        Dim f As Form1 = OpenTyped("[B]" & vbLf & "On=yes" & vbLf & "Off=false" & vbLf,
                                   "On|On|LOCK||EDIT|BOOL|DDOWN|true#false#unset", "Off|Off|LOCK||EDIT|BOOL|DDOWN|true#false#unset")
        Dim odd As ComboBox = Cell(f, 1, 1), known As ComboBox = Cell(f, 2, 1)
        ' 'yes' matches neither of the first two options, so the third, 'unset', shows as text
        ' while only the first two are offered.
        Assert.Equal("unset", odd.Text)
        Assert.Equal({"true", "false"}, odd.Items.Cast(Of String))
        Assert.Equal("false", known.SelectedItem)
    End Sub

    <Fact, Trait("Job", "3")>
    Sub BoolCheckBoxHasThreeStatesAndAClickWritesTheValue()
        Dim f As Form1 = OpenTyped("[B]" & vbLf & "A=on" & vbLf & "B=off" & vbLf & "C=maybe" & vbLf,
                                   "A|A|LOCK||EDIT|BOOL|BOX|on#off", "B|B|LOCK||EDIT|BOOL|BOX|on#off", "C|C|LOCK||EDIT|BOOL|BOX|on#off")
        ' The first option checks the box, the second unchecks it, and any other value, here
        ' maybe, leaves it indeterminate.
        Assert.Equal({CheckState.Checked, CheckState.Unchecked, CheckState.Indeterminate},
                     {1, 2, 3}.Select(Function(r) CType(Cell(f, r, 1), CheckBox).CheckState).ToArray())
        Fire(Cell(f, 1, 1), "OnClick")
        Fire(Cell(f, 3, 1), "OnClick")
        ' A click turns A from checked to unchecked and C from indeterminate to checked; each
        ' writes the matching option, so A saves off and C on.
        Assert.Equal({"[B]", "A=off", "B=off", "C=on"}, Saved(f))
    End Sub

    <Fact, Trait("Job", "3")>
    Sub FileCheckMarksAMissingFileAndPictureCheckANonImage()
        Dim dir As String = Folder("there.txt", "x")
        Dim f As Form1 = OpenTyped("[F]" & vbLf & "Doc=" & Path.Combine(dir, "there.txt") & vbLf & "Pic=" & Path.Combine(dir, "there.txt") & vbLf,
                                   "Doc|Doc|LOCK||EDIT|FILE|FREE||CHECK", "Pic|Pic|LOCK||EDIT|FILE|FREE|PIC")
        Dim doc As TextBox = Cell(f, 1, 1)
        ' Doc's file exists, so its cell is white; Pic's PIC field marks the same text file red
        ' because it is no image.
        Assert.Equal(Color.White, doc.BackColor)
        Assert.Equal(Color.Red, CType(Cell(f, 2, 1), TextBox).BackColor)
        ' A missing file and a folder path ending in '/' both count as no file; the check runs on
        ' each text change, without a focus event.
        For Each typed As String In {Path.Combine(dir, "gone.txt"), dir & "/"}
            doc.Text = typed
            Assert.Equal(Color.Red, doc.BackColor)
            Assert.Equal("File does not exist!!", Info(f))
        Next
        doc.Text = Path.Combine(dir, "there.txt")
        Assert.StartsWith("Filename: there.txt", Info(f))
    End Sub

    <Fact, Trait("Job", "3")>
    Sub FolderShowsItsDetailsOrThatItIsMissing()
        Dim dir As String = Folder("one.txt", "x")
        Dim f As Form1 = OpenTyped("[F]" & vbLf & "Dir=" & dir & vbLf, "Dir|Dir|LOCK||EDIT|FOLDER|FREE")
        ' An existing folder is described on three lines: its path, then counts of the files and
        ' folders in it.
        Assert.Equal("Folder: " & dir & vbCrLf & "Files: 1" & vbCrLf & "Folders: 0", Info(f))
        Cell(f, 1, 1).Text = Path.Combine(dir, "gone")
        Fire(Cell(f, 1, 1), "OnLostFocus")
        Assert.Equal("Folder does not exist!!", Info(f))
    End Sub

    <Fact, Trait("Job", "3")>
    Sub SysColShowsPicksRestoresAndSavesTheColourName()
        Dim f As Form1 = OpenTyped("[Look]" & vbLf & "Back=Navy" & vbLf, "Back|Colour|LOCK||EDIT|SYSCOL|Red;Navy;Yellow")
        Dim box As ComboBox = Cell(f, 1, 1)
        ' The cell takes the named colour as its background: white text on Navy, black text on
        ' Yellow.
        Assert.Equal(Color.Navy, box.BackColor)
        Assert.Equal(Color.White, box.ForeColor)
        box.SelectedItem = "Yellow"
        Assert.Equal(Color.Yellow, box.BackColor)
        Assert.Equal(Color.Black, box.ForeColor)
        ' Entering records Yellow; leaving with Mauve, which is not among the names in field 6,
        ' puts Yellow back.
        Fire(box, "OnEnter")
        box.Text = "Mauve"
        Fire(box, "OnLostFocus")
        Assert.Equal("Yellow", box.Text)
        Assert.Equal(Color.Yellow, box.BackColor)
        Assert.Contains("Back=Yellow", Saved(f))
    End Sub

    <Fact, Trait("Job", "3")>
    Sub FreeColTurnsHexAndDecimalTextIntoColourAndBack()
        ' Field 7 picks HEX or DEC, and field 8 is a pattern of {R}, {G} and {B}; Bgr reads 8000FF
        ' blue first, as blue 128, green 0 and red 255, the same pink as #FF0080.
        Dim f As Form1 = OpenTyped("[C]" & vbLf & "Hex=#FF0080" & vbLf & "Dec=255,0,128" & vbLf & "Bgr=8000FF" & vbLf,
                                   "Hex|Hex|LOCK||EDIT|FREECOL|RGB|HEX|#{R}{G}{B}", "Dec|Dec|LOCK||EDIT|FREECOL|RGB|DEC|{R},{G},{B}",
                                   "Bgr|Bgr|LOCK||EDIT|FREECOL|RGB|HEX|{B}{G}{R}")
        Dim pink As Color = Color.FromArgb(255, 0, 128)
        For r As Integer = 1 To 3
            Assert.Equal(pink.ToArgb(), Cell(f, r, 1).BackColor.ToArgb())
        Next
        ' On the pink background the text is white.
        Assert.Equal(Color.White, Cell(f, 1, 1).ForeColor)
        Dim dec As TextBox = Cell(f, 2, 1)
        ' Leaving the cell writes its colour back through the pattern, so 16, 32, 48 become
        ' '16,32,48'.
        dec.BackColor = Color.FromArgb(16, 32, 48)
        Fire(dec, "OnLostFocus")
        Assert.Equal("16,32,48", dec.Text)
        Fire(Cell(f, 3, 1), "OnLostFocus")
        ' The unchanged colour is written back in the same blue-first form.
        Assert.Equal("8000FF", Cell(f, 3, 1).Text)
    End Sub

    <Fact, Trait("Job", "3")>
    Sub DatePickerTakesTheCustomPattern()
        ' CUSTOM makes field 8 the date format for both reading the value and saving it.
        Dim f As Form1 = OpenTyped("[D]" & vbLf & "When=2024-01-31" & vbLf, "When|When|LOCK||EDIT|DATEP|CHECK|CUSTOM|yyyy-MM-dd")
        Assert.Equal(New Date(2024, 1, 31), CType(Cell(f, 1, 1), DateTimePicker).Value.Date)
        Assert.Contains("When=2024-01-31", Saved(f))
    End Sub

    <Fact, Trait("Job", "3"), Trait("Job", "6")>
    Sub DelimitedListAndRichTextSplitOnLoadAndJoinOnSave()
        Dim ire As String() = {"; lists", "Fruit|Fruit|LOCK||EDIT|DLIST|,", "Notes|Notes|LOCK||EDIT|RTEXT|~", "Veg|Veg|LOCK||EDIT|DLIST|", "Herb|Herb|LOCK||EDIT|DLIST|,"}
        Dim f As Form1 = OpenTyped("[D]" & vbLf & "Fruit=apple,pear" & vbLf & "Notes=one~two" & vbLf & "Veg=kale|leek" & vbLf & "Herb=mint" & vbLf, ire)
        Assert.Equal({",apple", "pear"}, CType(Cell(f, 1, 1), TextBox).Lines)
        Assert.Equal({"one", "two"}, CType(Cell(f, 2, 1), RichTextBox).Lines)
        ' An empty delimiter field reads as "|".
        Assert.Equal({"|kale", "leek"}, CType(Cell(f, 3, 1), TextBox).Lines)
        ' A line added in the box is joined back with the list's delimiter, giving
        ' apple,pear,plum.
        Cell(f, 1, 1).Text &= vbCrLf & "plum"
        ' An emptied list saves as Herb= with nothing after it.
        Cell(f, 4, 1).Text = ""
        Assert.Equal({"[D]", "Fruit=apple,pear,plum", "Notes=one~two", "Veg=kale|leek", "Herb="}, Saved(f))
        ' Each delimiter goes back to its own line of the .ire, past the comment; an emptied list has none.
        ire(3) &= "|"
        ' Skip(1) passes the settings line, so the '; lists' comment lines up with ire(0).
        Assert.Equal(ire, File.ReadAllLines(CStr(GetF(f, "_irefile"))).Skip(1))
    End Sub

    <Fact, Trait("Job", "3")>
    Sub UnknownTypeGetsAPlainBurlyWoodBox()
        Dim f As Form1 = OpenTyped("[U]" & vbLf & "X=1" & vbLf & "Y=2" & vbLf, "X|X|LOCK||EDIT|WHATEVER", "Y|Y|LOCK||EDIT")
        ' WHATEVER is no known type, so the cell falls back to a plain box.
        Assert.Equal(Color.BurlyWood, Cell(f, 1, 1).BackColor)
        ' So is a line that has no type field.
        Assert.Equal(Color.BurlyWood, Cell(f, 2, 1).BackColor)
    End Sub
End Class
