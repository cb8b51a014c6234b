Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim _Textbox As TextBox
    Dim _Label As Label

    Dim _Colour As Color

    Dim _DatePicker As DateTimePicker

    Dim _Combos() As ComboBox

    '--- Settings

    '--- Ini Data
    '--- Schema

    '--- Progress Bar



    '---------------------------------------------------------------------------------------------------------------------------------------------------
    '--- Rows Copy
    '---------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub Copy_Rows(sender As System.Object, e As System.EventArgs)
        ' Rebuilds _ini with the copied rows inserted directly above the target row. Rows before
        ' the target keep their index, the copies take target to target+n-1, and the target and
        ' every later row shift down by n. Example: 10 lines, target 4, copies {7,2}: the copies
        ' land at 4 and 5, old row 4 moves to 6, old row 9 moves to 11.
        Me.Cursor = Cursors.AppStarting
        Console.WriteLine(">>>Copy Rows Subroutine started")

        '--- Check that target row and copy row(s) have been chosen.
        If _SelRow = -1 Then
            MsgBox("You have not selected a target row to copy to. Left click the button on the left of the row (the row will then be marked with a blue box).")
            ' Every early exit restores the cursor set above.
            Me.Cursor = Cursors.Arrow
            Exit Sub
        End If

        If _SelCopyList.Count = 0 Then
            MsgBox("You have not selected any rows to copy. Right click the buttons on the left of the rows you wish to be copied (the rows will then be marked with an orange box).")
            Me.Cursor = Cursors.Arrow
            Exit Sub
        End If

        '--- Declare temp ini list
        Dim Temp_Array(_ini.Length + _SelCopyList.Count - 1, 1) As String

        '--- Declare controls
        Dim ctrl As Control
        Dim cpy As Integer
        Dim s As Integer = _SelRow
        Dim row As Integer


        '--- Logging
        Console.WriteLine("++++++++++++++++")
        Console.WriteLine("Select copy rows:")
        For Each C As Integer In _SelCopyList
            Console.WriteLine(C)
        Next
        Console.WriteLine("TO ROW:" & _SelRow)
        Console.WriteLine("++++++++++++++++")

        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length - 1

        '---- Call over Panel1
        For Each ctrl In Panel1.Controls

            '--- Get data from tag columns in the form. This contains data for every form line's position in the array/path to load that to
            If ctrl.Tag <> Nothing Then

                '--- Collect tag data and split.
                Dim TagDetails As String() = Split(ctrl.Tag, ",")

                ' Tags have the form "Cell,column,row,schema index". Other tagged controls are
                ' skipped.
                If TagDetails(0) = "Cell" Then
                    Console.WriteLine("")
                    Console.WriteLine("=========================")
                    Console.WriteLine("Text: " & ctrl.Text)
                    Console.WriteLine("Tag: " & ctrl.Tag)
                    Console.WriteLine("Type: " & ctrl.GetType.ToString)
                    Console.WriteLine("----------------------")
                    '--- Column
                    Dim col As Integer = Integer.Parse(TagDetails(1))
                    '--- Row.
                    row = Integer.Parse(TagDetails(2))
                    '--- Settings Number (index for _schema)
                    Dim SchemaLine As Integer = Integer.Parse(TagDetails(3))

                    '--- Is the row before target row? If so write to that row first before target line.
                    If row < s Then
                        ' When the schema row is LOCK and field 3 is not empty, column 0 shows a
                        ' substitute name, so the key comes from _ini and not from the control
                        ' text.
                        If col = 0 Then
                            '--- Are we handling a LOCKED item in column 1?
                            If Not _schema(SchemaLine)(3) = "" And _schema(SchemaLine)(2) = "LOCK" Then
                                '--- Write from ini file
                                Temp_Array(row, col) = _ini(row)(col)
                            Else
                                '--- Write from control to temp ini
                                Temp_Array(row, col) = ctrl.Text
                            End If
                        Else
                            '--- Not 1st column, write from control to temp ini
                            Temp_Array(row, col) = ctrl.Text
                        End If

                        '--- Is the row after target row? If so, write to the next row(s) to the target row-
                    ElseIf row > s Then
                        If col = 0 Then
                            '--- Are we handling a LOCKED item in column 1?
                            If Not _schema(SchemaLine)(3) = "" And _schema(SchemaLine)(2) = "LOCK" Then
                                ' Shift down by the number of copies to leave room for them above
                                ' the target.
                                Temp_Array(row + _SelCopyList.Count, col) = _ini(row)(col)
                            Else
                                Temp_Array(row + _SelCopyList.Count, col) = ctrl.Text
                            End If
                        Else
                            '--- Write to the next row(s) to the target.
                            Temp_Array(row + _SelCopyList.Count, col) = ctrl.Text
                        End If
                    Else
                        '--- BOOM!!! We've selected to write the FROM rows to the TO row.
                        '--- Quick Loop to write info from control to copy lines
                        Console.WriteLine(">> Selected Row in Tag")
                        ' After this loop cpy still holds the last list entry, and the target-row
                        ' writes below depend on that.
                        For Each cpy In _SelCopyList
                            Console.WriteLine("Processing copy line: " & cpy)
                            If col = 0 And Not _schema(SchemaLine)(3) = "" And _schema(SchemaLine)(2) = "LOCK" Then
                                Console.WriteLine("Selected line has Friendly AND LOCK enabled on col 1...")
                                Console.WriteLine("Writing from ini at row" & cpy & "to" & s)
                                ' IndexOf returns the first match, so each copy gets its own slot
                                ' only while _SelCopyList has no repeated rows.
                                Temp_Array(row + _SelCopyList.IndexOf(cpy), col) = _ini(cpy)(col)
                            Else
                                Console.WriteLine("Selected Row DOES NOT have Friendly AND LOCK enabled on col1...")
                                Console.WriteLine("Writing from Control text to" & s)
                                ' The copied value is the on-screen text, which
                                ' Get_ControlContents leaves in Get_Ctrl_Ret.
                                Call Get_ControlContents(cpy, col)
                                Temp_Array(row + _SelCopyList.IndexOf(cpy), col) = Get_Ctrl_Ret
                            End If
                            ' Section headers get a random " (n)" suffix, with n in [1, 10001), so
                            ' the copy does not repeat the section name exactly. CStr of the
                            ' Single can include decimals.
                            If col = 0 And Strings.Left(_ini(cpy)(col), 1) = "[" Then
                                Temp_Array(row + _SelCopyList.IndexOf(cpy), col) = _ini(cpy)(col) & " (" & CStr(Rnd() * 10000 + 1) & ")"
                            End If
                        Next

                        '--- Handle the Selected Row we want to be written to. As in the other rows, only a
                        ' locked key is taken from _ini.
                        If col = 0 And Not _schema(SchemaLine)(3) = "" And _schema(SchemaLine)(2) = "LOCK" Then
                            ' IndexOf of the last entry plus 1 equals the copy count, so the
                            ' target row lands straight after the copies.
                            Temp_Array(row + _SelCopyList.IndexOf(cpy) + 1, col) = _ini(row)(col)
                        Else
                            Temp_Array(row + _SelCopyList.IndexOf(cpy) + 1, col) = ctrl.Text
                        End If
                        If Strings.Left(ctrl.Text, 1) = "[" Then
                            Temp_Array(row + _SelCopyList.IndexOf(cpy) + 1, col) = ctrl.Text & " (" & CStr(Rnd() * 10000 + 1) & ")"
                        End If

                    End If
                End If
            End If
            ' Controls without a Cell tag leave row unchanged, so the bar just repeats the last
            ' value.
            _ProgBar.Value = row
        Next

        _ProgBar.Minimum = 0
        ' Length of a 2-D array counts every cell, so halving it gives the row count. Example: 12
        ' rows by 2 columns is 24, giving Maximum 11. The division yields a Double, which is
        ' converted implicitly.
        _ProgBar.Maximum = Temp_Array.Length / 2 - 1
        _ProgBar.Value = 0

        Console.WriteLine("=========================")
        Console.WriteLine("Going onto Transfer temp array to ini List...")

        '--- Transfer Temp_array to _ini
        ReDim _ini(Temp_Array.Length / 2 - 1)
        Dim count As Integer
        Dim joincount As Integer
        Dim Temp_String As String
        Dim ColVal As String
        Temp_String = ""

        ' Each row is rebuilt as "key=value" and then split on "=". Sections and comments get no
        ' "=" and stay a single element. A value that itself contains "=" splits into more than
        ' two parts. Unfilled cells are Nothing and join as empty text.
        For count = 0 To Temp_Array.Length / 2 - 1

            For joincount = 0 To 1
                Console.WriteLine("tmep ini item: " & Temp_Array(count, joincount))

                '--- Add an equal to the end of the first column.
                Temp_String = Temp_String & Temp_Array(count, joincount)
                If joincount = 0 Then
                    ' Trim of an empty cell gives "", where IndexOf returns -1, so a blank key
                    ' still gets "=".
                    ColVal = Trim(Temp_Array(count, joincount))
                    Console.WriteLine(">>>>>>>>TRIM: " & ColVal)
                    If (Not ColVal.IndexOf("[") = 0) And (Not ColVal.IndexOf(";") = 0) Then
                        Temp_String = Temp_String & "="
                    End If
                End If
                Console.WriteLine(">>>> Line " & count & ": " & Temp_String)
                ' This is assigned on both passes, and the second, complete line is the one kept.
                _ini(count) = Temp_String.Split("=")
            Next
            Console.WriteLine(">>>> Line " & count & ": " & Temp_String)

            '--- Handle the line.
            Temp_String = Nothing
            _ProgBar.Value = count
        Next

        ' Pads single-element rows with the filler settings so that every row gets a second
        ' element. The checks run in order on the updated row, so a filler starting with ";" or
        ' "[" would also trigger the later branches.
        For count = 0 To _ini.Length - 1
            If _ini(count)(0) = "" Then
                _ini(count) = Split(_ini(count)(0) & _BlankIniLineHandler, "=")
            End If
            If Strings.Left(_ini(count)(0), 1) = ";" Then
                _ini(count) = Split(_ini(count)(0) & _NoEqualsIniAdjunct, "=")
            End If
            If Strings.Left(_ini(count)(0), 1) = "[" Then
                _ini(count) = Split(_ini(count)(0) & _SectionCol2, "=")
            End If
        Next

        '--- Clear the table.
        Panel1.Controls.Clear()

        '--- Draw the table.
        Call Draw_Table()

        ' Row numbers change once copies are inserted, so the old selections are cleared.
        _SelRow = -1
        _SelCopyList.Clear()

        Me.Cursor = Cursors.Arrow
        _ProgBar.Value = 0

    End Sub

    '---------------------------------------------------------------------------------------------------------------------------------------------------
    '--- Refresh
    '---------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub Refresh_Table(sender As System.Object, e As System.EventArgs)
        ' This does the same read-back as Copy_Rows but inserts no rows. It commits control text
        ' to _ini and redraws the grid.
        Me.Cursor = Cursors.AppStarting
        Console.WriteLine(">>>Refresh Table Subroutine started")

        '--- Declare temp ini list
        Dim Temp_Array(_ini.Length - 1, 1) As String

        '--- Declare controls
        Dim ctrl As Control
        Dim row As Integer

        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length - 1
        _ProgBar.Value = 0

        '---- Call over Panel1
        For Each ctrl In Panel1.Controls

            Console.WriteLine("=========================")
            Console.WriteLine("Text: " & ctrl.Text)
            Console.WriteLine("Tag: " & ctrl.Tag)
            Console.WriteLine("----------------------")

            '--- Get data from tag columns in the form. This contains data for every form line's position in the array/path to load that to
            If ctrl.Tag <> Nothing Then

                '--- Collect tag data and split.
                Dim TagDetails As String() = Split(ctrl.Tag, ",")

                If TagDetails(0) = "Cell" Then

                    '--- Column
                    Dim col As Integer = Integer.Parse(TagDetails(1))
                    '--- Row.
                    row = Integer.Parse(TagDetails(2))
                    Dim SchemaLine As Integer = Integer.Parse(TagDetails(3))

                    '--- Is this the first Column? It might have a friendly name.
                    If col = 0 Then
                        '--- Is this column 1 of an INISUBBED type? It should be a friendly name!!!
                        If Not _schema(SchemaLine)(3) = "" And _schema(SchemaLine)(2) = "LOCK" Then
                            '--- Write from ini file so that this name doesn't get transferred to the ini...
                            Temp_Array(row, col) = _ini(row)(col)
                        Else
                            '--- Write from control to temp ini
                            Temp_Array(row, col) = ctrl.Text
                        End If
                        Console.WriteLine("1st Column. From ini or friendly name to row:" & row)
                    Else
                        '--- Not 1st column, write from control to temp ini
                        Console.WriteLine("NOT 1st Column. From Control text to row:" & row)
                        Temp_Array(row, col) = ctrl.Text

                    End If
                End If
            End If
            _ProgBar.Value = row
        Next

        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length
        _ProgBar.Value = 0

        Console.WriteLine("=========================")
        Console.WriteLine("Going onto Transfer temp array to ini List...")

        '--- Transfer Temp_array to _ini
        ReDim _ini(Temp_Array.Length / 2 - 1)
        Dim count As Integer
        Dim joincount As Integer
        Dim Temp_String As String
        Dim COlVal As String
        Temp_String = ""

        For count = 0 To Temp_Array.Length / 2 - 1

            For joincount = 0 To 1
                Console.WriteLine("tmep ini item: " & Temp_Array(count, joincount))

                '--- Add an equal to the end of the first column.
                Temp_String = Temp_String & Temp_Array(count, joincount)
                If joincount = 0 Then
                    COlVal = Trim(Temp_Array(count, joincount))
                    Console.WriteLine(">>>>>>>>TRIM: " & COlVal)
                    If (Not COlVal.IndexOf("[") = 0) And (Not COlVal.IndexOf(";") = 0) Then
                        Temp_String = Temp_String & "="
                    End If
                End If
                Console.WriteLine(">>>> Line " & count & ": " & Temp_String)
                _ini(count) = Temp_String.Split("=")
            Next
            Console.WriteLine(">>>> Line " & count & ": " & Temp_String)

            '--- Handle the line.
            Temp_String = Nothing
            _ProgBar.Value = count
        Next

        For count = 0 To _ini.Length - 1
            If _ini(count)(0) = "" Then
                _ini(count) = Split(_ini(count)(0) & _BlankIniLineHandler, "=")
            End If
            If Strings.Left(_ini(count)(0), 1) = ";" Then
                _ini(count) = Split(_ini(count)(0) & _NoEqualsIniAdjunct, "=")
            End If
            If Strings.Left(_ini(count)(0), 1) = "[" Then
                _ini(count) = Split(_ini(count)(0) & _SectionCol2, "=")
            End If
        Next

        '--- Clear the table.
        Panel1.Controls.Clear()

        '--- Draw the table.
        Call Draw_Table()

        _SelRow = -1
        _SelCopyList.Clear()

        Me.Cursor = Cursors.Arrow
        _ProgBar.Value = 0

    End Sub

    '--- Check a change of folder in the text box
    Private Sub Folder_Change_Check(sender As System.Object, e As System.EventArgs)
        ' An empty or nonexistent path reverts to the value saved by Folder_store.
        If My.Computer.FileSystem.DirectoryExists(sender.text) Then
        Else
            sender.Text = _FolderStore
            sender.Refresh()
        End If
    End Sub

    Private Sub Folder_store(sender As System.Object, e As System.EventArgs)
        _FolderStore = sender.text
    End Sub

    Private Sub Color_store(sender As System.Object, e As System.EventArgs)
        _ColorStore = sender.text
    End Sub
    '--- When you change colour, change the swatch
    Private Sub Color_swatch(sender As System.Object, e As System.EventArgs)
        Dim Tags As String() = Split(CStr(sender.Tag), ",")
        ' _Combos is indexed by the row number in the third field of the tag.
        _Combos(Tags(2)).BackColor = Color.FromName(sender.text)
        _Combos(Tags(2)).Text = sender.text

        ' Dark colours get white text so the name stays readable on the swatch.
        If Not _DarkColorsList.Contains(sender.text) Then
            _Combos(Tags(2)).ForeColor = Color.Black
        Else
            _Combos(Tags(2)).ForeColor = Color.White
        End If
        _Combos(Tags(2)).Refresh()
    End Sub

    Private Sub Color_Populate(ind As Integer, col As String)
        Dim Tags As String() = Split(CStr(_Combos(ind).Tag), ",")
        Console.WriteLine("Colour Populate: Recieved: " & ind & ", " & col)

        For Each tagPart As String In Tags
            Console.WriteLine("Tag:" & tagPart)
        Next

        Dim Count As Integer
        For Count = 0 To _Combos(Tags(2)).Items.Count - 1

            If col = _Combos(ind).Items(Count) Then
                Console.WriteLine("Match found! Setting....")
                _Combos(ind).BackColor = Color.FromName(col)
                If Not _DarkColorsList.Contains(col) Then
                    _Combos(Tags(2)).ForeColor = Color.Black
                Else
                    _Combos(Tags(2)).ForeColor = Color.White
                End If
                Exit Sub

            End If
        Next

        ' A For loop that runs to completion leaves Count one past its upper bound, so this
        ' condition means no item matched. An empty list also lands here, with Count 0.
        If Count = _Combos(Tags(2)).Items.Count Then
            _Combos(ind).BackColor = Color.FromName("White")
        End If
        If _Combos(Tags(2)).SelectedItem <> Nothing Then
            _Combos(ind).BackColor = Color.FromName("White")
        End If

        Console.WriteLine("SUB Complete" & vbLf)
    End Sub

    '--- Check a change in colour from the dropdown
    Private Sub Color_Change_Check(sender As System.Object, e As System.EventArgs)
        Dim Tags As String() = Split(CStr(sender.Tag), ",")
        Dim Count As Integer
        For Count = 0 To _Combos(Tags(2)).Items.Count - 1

            If _Combos(Tags(2)).Text = sender.Items(Count) Then
                Exit For
            End If

        Next
        ' Count reaching Items.Count means the typed name matched no dropdown entry, so the last
        ' stored colour is put back.
        If Count = _Combos(Tags(2)).Items.Count Then
            sender.SelectedItem = _ColorStore
            sender.Text = _ColorStore
        End If
        If _Combos(Tags(2)).SelectedItem <> Nothing Then
            _Combos(Tags(2)).BackColor = Color.FromName(_Combos(Tags(2)).SelectedItem)
        End If
        _Combos(Tags(2)).Refresh()
    End Sub


    '--- Click a button
    Private Sub Button_Click(sender As System.Object, e As System.EventArgs)

        Me.Text = "You clicked " & sender.Text

    End Sub

    '--- Click a checkbox
    Private Sub Checkbox_Click(sender As System.Object, e As System.EventArgs)
        '--- Get Column Data from Tag
        Dim TagDetails As String() = Split(sender.Tag, ",")

        '--- Get list of checkbox values from schema
        Dim SchemaLine As Integer = TagDetails(3)
        ' Schema field 7 holds "#"-separated labels. Entry 0 is written when checked and entry 1
        ' when unchecked, so it needs at least two entries.
        Dim cmbList As List(Of String) = New List(Of String)(_schema(SchemaLine)(7).Split("#")) 'Get the string from the schema line for the combo data, split into a list

        Console.WriteLine("")
        Console.WriteLine("Recieving value:" & sender.Text)
        Console.WriteLine("List item:" & cmbList(sender.checkstate))
        Console.WriteLine("Check: " & sender.checkstate)
        If sender.checkstate = CheckState.Unchecked Then
            sender.checkstate = CheckState.Unchecked
            sender.Text = cmbList(1)
        Else
            ' Any state other than unchecked, including indeterminate, is forced to checked.
            sender.checkstate = CheckState.Checked
            sender.Text = cmbList(0)
        End If
    End Sub

    Private Sub Text_Click(sender As System.Object, e As System.EventArgs)
        Me.Text = "Textbox tag name: " & sender.tag
        Dim t As TextBox = sender
    End Sub
    Private Sub Mouse_hover(sender As System.Object, e As System.EventArgs)
        Dim TagDetails As String() = sender.tag.Split(",")
        ' The fourth tag field selects the schema row, and field 1 of that row is its help text.
        helptext.Text = _schema(TagDetails(3))(1)
    End Sub

    Private Sub FileDiag_RClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        ' A right click clears the path.
        If e.Button = MouseButtons.Right Then
            sender.text = Nothing
        End If
    End Sub


End Class
