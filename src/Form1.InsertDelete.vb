Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub Insert_Row(sender As Object, e As System.EventArgs)
        Console.WriteLine(">>>Insert Row Subroutine started")
        Cursor = Cursors.AppStarting

        If _SelRow = -1 Then 'using -1 as an initialisation value (meaning null) as row 0 can have a valid value as it is the header description rather than the category section in column 0
            MsgBox("You have not selected a target row to insert a new line above. Left click the button on the left of the row to select (the row will then be marked with a blue box).")
            Cursor = Cursors.Arrow
            Exit Sub
        ElseIf _SelCopyList.Count = 0 Then
            MsgBox("You have not indicated how many rows you wish to insert via right-clicking a row button.")
            Cursor = Cursors.Arrow
            Exit Sub
        ElseIf _SelCopyList.Min < _SelRow Then
            MsgBox("The first 'Insert to' orange select is set above the first left-click (blue) select. Moving there. Please check.")
            _RowButtons(_SelCopyList.Min).Focus()
            Cursor = Cursors.Arrow
            Exit Sub
        End If


        Dim ix As Integer
        ix = 0

        Dim temp_ini_line As String
        ' Rows from _SelRow+1 through _SelCopyList.Min get blank lines. For example, blue row 5
        ' and lowest orange row 8 give 3 inserted lines, and old row 6 moves to row 9. If the
        ' lowest orange row equals _SelRow, nothing is inserted.
        Dim InsertCount As Integer = _SelCopyList.Min - _SelRow 'number of blank lines to insert
        ' Row count is _ini.Length + InsertCount. The second dimension holds column 0 (key,
        ' section or comment) and column 1 (value).
        Dim temp_ini(_ini.Length - 1 + InsertCount, 1) As String
        Dim Line As Control

        Dim CALdata As String()
        Dim ini_row As Integer
        Dim col As Integer

        Dim j As Integer

        Dim FirstScanIncrement As Integer
        FirstScanIncrement = _SelRow

        '------------------------------------ProgressBar set-up---------------------------------------------------------
        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length
        '------------------------------------ProgressBar set end-------------------------------------------------------

        'upon detection of a selected insert point, temp_ini results with blank lines, as this temp ini array (which is sized to have the blank lines added to it) is only read by the text boxes when populated.
        'thus what is needed is a scan of the text boxes to see which are after the selected insert point. Upon discovery of each of these, the tag is checked for the row. This will now be for example three rows higher
        'thus the result can be written to the corresponding higher row (3 after the insert point is this example) in the temp ini array.
        For Each Line In Panel1.Controls
            Console.WriteLine("=========================")
            Console.WriteLine("Text: " & Line.Text)
            Console.WriteLine("Tag: " & Line.Tag)
            Console.WriteLine("----------------------")

            If Line.Tag <> Nothing Then

                ' Cell tags read "Cell,col,row,schema line", where row is the _ini index the table
                ' was drawn from. Integer.Parse throws on a malformed field.
                CALdata = Split(Line.Tag, ",")
                If CALdata(0) = "Cell" Then

                    col = Integer.Parse(CALdata(1))
                    ini_row = Integer.Parse(CALdata(2))
                    Dim SchemaLine As Integer = Integer.Parse(CALdata(3))


                    If ini_row < FirstScanIncrement Then
                        If col = 0 Then
                            ' When the schema entry is marked LOCK and its column 3 is non-empty,
                            ' the key is taken from _ini and the box text is ignored.
                            If _schema(SchemaLine)(3) <> "" And _schema(SchemaLine)(2) = "LOCK" Then
                                temp_ini(ini_row, col) = _ini(ini_row)(col)
                            Else
                                temp_ini(ini_row, col) = Line.Text
                            End If
                            Console.WriteLine("Lower than Selected row. 1st Column. From ini or friendly name to row:" & ini_row)

                        Else
                            Console.WriteLine("Lower then Selected row. NOT 1st Column. From Control text to row:" & ini_row)
                            temp_ini(ini_row, col) = Line.Text
                        End If
                    ElseIf ini_row > FirstScanIncrement Then
                        If col = 0 Then
                            If _schema(SchemaLine)(3) <> "" And _schema(SchemaLine)(2) = "LOCK" Then
                                temp_ini(ini_row + InsertCount, col) = _ini(ini_row)(col)
                            Else
                                temp_ini(ini_row + InsertCount, col) = Line.Text
                            End If
                            Console.WriteLine("Higher then Selected row. 1st Column. From ini to Tag row +1:" & ini_row + 1)
                        Else
                            Console.WriteLine("Higher then Selected row. NOT 1st Column. From Control text to Tag row +1:" & ini_row + 1)
                            temp_ini(ini_row + InsertCount, col) = Line.Text
                        End If


                    Else 'IS the actual selected insert row
                        Console.WriteLine("IS Selected row. Insert original then add x number of blanks" & ini_row)
                        'here insert orig
                        ' As in the other rows, only a locked key is taken from _ini.
                        If col = 0 And _schema(SchemaLine)(3) <> "" And _schema(SchemaLine)(2) = "LOCK" Then
                            temp_ini(ini_row, col) = _ini(ini_row)(col)
                        Else
                            temp_ini(ini_row, col) = Line.Text
                        End If
                        'here add spaces for x number
                        For i As Integer = 1 To InsertCount
                            ' This runs once per cell of the selected row, so each inserted line
                            ' gets the placeholder in every column that row has.
                            temp_ini(ini_row + i, col) = "{Inserted Line}"
                        Next
                    End If

                End If

            End If
            ' ini_row here is the row of the last Cell control seen. It is at most _ini.Length -
            ' 1, so it stays within Maximum.
            _ProgBar.Value = ini_row         'ProgressBar Value update
        Next


        '------------------------------------ProgressBar Reset---------------------------------------------------------
        _ProgBar.Minimum = 0
        ' Length counts every element of the two-column array. For example, 10 rows x 2 = 20
        ' elements, so 20 / 2 - 1 = 9 is the last row index.
        _ProgBar.Maximum = (temp_ini.Length / 2 - 1)
        _ProgBar.Value = 0 'reset
        '------------------------------------ProgressBar Reset End-------------------------------------------------------

        'temporary read out of the temp_ini file 
        Console.WriteLine("=========================")
        Console.WriteLine("Going onto Transfer temp array to ini List...")

        ' This ReDim drops the old _ini, so it must stay after the control scan, which still reads
        ' locked keys from the old rows.
        ReDim _ini(temp_ini.Length / 2 - 1)
        temp_ini_line = ""

        For i As Integer = 0 To temp_ini.Length / 2 - 1
            For j = 0 To 1

                Console.WriteLine("tmep ini item: " & temp_ini(i, j))
                temp_ini_line = temp_ini_line & temp_ini(i, j)

                If j = 0 Then
                    Dim temp_ini_line_trim As String
                    temp_ini_line_trim = Trim(temp_ini(i, j))
                    Console.WriteLine(">>>>>>>>TRIM: " & temp_ini_line_trim)

                    ' A key that does not start with '[' or ';' gets '=' appended before its
                    ' value, so "Key" + "Val" becomes "Key=Val" and splits to {"Key","Val"}. An
                    ' empty or missing key also gets '=' here, because Trim turns Nothing into ""
                    ' and IndexOf then returns -1. Section and comment lines get no '=', so they
                    ' usually split to one element.
                    If temp_ini_line_trim.IndexOf("[") <> 0 And temp_ini_line_trim.IndexOf(";") <> 0 Then
                        temp_ini_line = temp_ini_line & "="
                    End If
                End If

                Console.WriteLine(">>>> Line " & i & ": " & temp_ini_line)
                ' This is assigned on both passes of j; the split made after column 1 is the one
                ' that stays. A value that itself contains '=' splits into more than two elements.
                _ini(i) = temp_ini_line.Split("=")
            Next

            Console.WriteLine(">>>> Line " & i & ": " & temp_ini_line)

            temp_ini_line = Nothing

            '------------------------------------ProgressBar Update---------------------------------------------------------
            _ProgBar.Value = i 'Updates progress. One line finished 
            '------------------------------------ProgressBar Update End-------------------------------------------------------

        Next

        'examine the ini array and replace any missing section/ini sepeators with a correct symbol
        For i = 0 To _ini.Length - 1
            ' These checks run in order on the same row. If a suffix makes element 0 start with
            ' ';' or '[', the later checks fire on that row as well.
            If _ini(i)(0) = "" Then
                _ini(i) = Split(_ini(i)(0) & _BlankIniLineHandler, "=")
            End If

            If Microsoft.VisualBasic.Left(_ini(i)(0), 1) = ";" Then
                _ini(i) = Split(_ini(i)(0) & _NoEqualsIniAdjunct, "=")
            End If

            If Microsoft.VisualBasic.Left(_ini(i)(0), 1) = "[" Then
                _ini(i) = Split(_ini(i)(0) & _SectionCol2, "=")
            End If
        Next

        Panel1.Controls.Clear()
        Draw_Table()

        Cursor = Cursors.Arrow

        ' This has to run before _SelCopyList.Clear, because Min on an empty list throws.
        _RowButtons(_SelCopyList.Min).Focus() 'focus on the first row below the last added blank row

        ' Setting -1 forces a fresh blue selection before the next insert. Row 0 is a valid row,
        ' so 0 cannot mean "none".
        _SelRow = -1 'reset from last time to bypass the above warning due to Lower than reference
        _SelCopyList.Clear()

        '------------------------------------ProgressBar reset---------------------------------------------------------
        _ProgBar.Value = 0 'reset progress.
        '------------------------------------ProgressBar reset end-------------------------------------------------------

    End Sub

    Public Sub Delete_Rows(sender As Object, e As System.EventArgs)
        Cursor = Cursors.AppStarting
        Console.WriteLine(">>>Delete Row Subroutine started")

        If _SelCopyList.Count = 0 Then
            MsgBox("You have not selected any rows to delete. Right click the buttons on the left of the rows you wish to delete (the rows will then be marked with an orange box).")
            Cursor = Cursors.Arrow
            Exit Sub
        End If


        Dim temp_ini_line As String
        ' One output row is kept for each listed row to be deleted. For example, 20 lines with 3
        ' marked rows give rows 0 to 16.
        Dim temp_ini(_ini.Length - _SelCopyList.Count - 1, 1) As String
        Dim Line As Control
        Dim count As Integer
        count = 0

        Dim CALdata As String()
        Dim ini_row As Integer
        Dim col As Integer

        Dim SkipLine As Integer


        Dim j As Integer
        Dim PreWrittenTag As Integer

        'defined as 0 so first write via Tag (row) can be done. Set to 1 once the row has been written to prevent double writes
        'Writing to 2 positions in the temp ini from the same line in the original 'ini' file leads to double blank lines squishing into the original.
        PreWrittenTag = 0

        '------------------------------------ProgressBar set-up---------------------------------------------------------
        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length - 1
        '------------------------------------ProgressBar set end-------------------------------------------------------

        'upon detection of a selected delete point, temp_ini results without the required (deleted lines). The read ini to array uses _ini.Length and puts all lines into an array '
        'By using the Tagged out row will give its actual ini array row number. This needs compensation for a Tag with a higher value than
        'a deleted line is encountered then this compensation needs to be -1. Should a second deleted line be encountered then another 1 is added.
        'thus the compensation needs to take this into account.
        For Each Line In Panel1.Controls

            Console.WriteLine("=========================")
            Console.WriteLine("Text: " & Line.Text)
            Console.WriteLine("Tag: " & Line.Tag)
            Console.WriteLine("----------------------")

            If Line.Tag <> Nothing Then

                CALdata = Split(Line.Tag, ",")



                If CALdata(0) = "Cell" Then

                    col = Integer.Parse(CALdata(1))
                    ini_row = Integer.Parse(CALdata(2))
                    Dim SchemaLine As Integer = Integer.Parse(CALdata(3))

                    ' Find returns 0 when nothing matches, which is also a valid row. That is why
                    ' the skip test below uses FindIndex and -1.
                    Dim found As Integer = _SelCopyList.Find(Function(row) row = ini_row) 'find the first element containing a match betwen ini_row and _SelCopyList item 
                    Console.WriteLine("find test:" & vbLf & "Tagrow=:" & ini_row)
                    Console.WriteLine("Index from find: " & _SelCopyList.FindIndex(Function(row) row = ini_row))


                    Console.WriteLine("Count: " & count)
                    Console.WriteLine("Tag previously written for this row: " & PreWrittenTag)

                    ' count is the next output row. Skipped rows never set PreWrittenTag, so count
                    ' does not advance for them, and every later row moves up by the number of
                    ' deleted rows above it.
                    If _SelCopyList.FindIndex(Function(row) row = ini_row) = -1 Then
                        If col = 0 Then
                            If _schema(SchemaLine)(3) <> "" And _schema(SchemaLine)(2) = "LOCK" Then
                                temp_ini(count, col) = _ini(ini_row)(col)
                            Else
                                temp_ini(count, col) = Line.Text
                            End If
                            Console.WriteLine("1st Column. Writing from ini or friendly name to row:" & ini_row & " > " & count)
                        Else
                            Console.WriteLine("NOT 1st Column. Writing from Control text to row:" & ini_row & " > " & count)
                            temp_ini(count, col) = Line.Text
                        End If
                        PreWrittenTag = 1

                    Else
                        Console.WriteLine("The control row matched one of the rows to be deleted - skipped...")
                        SkipLine = count
                    End If
                End If

            End If

            ' count advances once per written row, triggered by the cell that ends that row:
            ' column 0 in one-line mode, otherwise column 1. This relies on each row's cells
            ' appearing in Panel1.Controls in column order.
            If _cmd1LineMode = True Then
                If PreWrittenTag = 1 And col = 0 Then 'if code wrote something in line n and this line is on ini line n then increment the line n
                    ' col and ini_row still hold the last Cell's values when the current control
                    ' is not a Cell. PreWrittenTag is reset to 0 after the advance, so the same
                    ' row is not counted twice.
                    If Not (ini_row = 0 And Line.Tag = "") Then
                        count = count + 1
                        PreWrittenTag = 0
                    End If
                End If

            Else

                If PreWrittenTag = 1 And col = 1 AndAlso PreWrittenTag <> 0 Then 'if code wrote something in line n and this line is on ini line n then increment the line n
                    If Not (ini_row = 0 And Line.Tag = "") Then
                        count = count + 1
                        PreWrittenTag = 0
                    End If
                End If

            End If


            _ProgBar.Value = ini_row         'ProgressBar Value update
        Next

        '------------------------------------ProgressBar Reset---------------------------------------------------------
        _ProgBar.Minimum = 0
        _ProgBar.Maximum = (temp_ini.Length / 2 - 1)
        _ProgBar.Value = 0 'reset
        '------------------------------------ProgressBar Reset End-------------------------------------------------------

        'temporary read out of the temp_ini file 
        Console.WriteLine("=========================")
        Console.WriteLine("Going onto Transfer temp array to ini List...")

        ReDim _ini(temp_ini.Length / 2 - 1)
        temp_ini_line = ""

        For i As Integer = 0 To (temp_ini.Length / 2 - 1)
            For j = 0 To 1

                Console.WriteLine("tmep ini item: " & temp_ini(i, j))
                temp_ini_line = temp_ini_line & temp_ini(i, j)

                If j = 0 Then
                    Dim temp_ini_line_trim As String
                    temp_ini_line_trim = Trim(temp_ini(i, j))
                    Console.WriteLine(">>>>>>>>TRIM: " & temp_ini_line_trim)

                    If temp_ini_line_trim.IndexOf("[") <> 0 And temp_ini_line_trim.IndexOf(";") <> 0 Then
                        temp_ini_line = temp_ini_line & "="
                    End If
                End If

                Console.WriteLine(">>>> Line " & i & ": " & temp_ini_line)
                _ini(i) = temp_ini_line.Split("=")
            Next

            Console.WriteLine(">>>> Line " & i & ": " & temp_ini_line)
            temp_ini_line = Nothing

            '------------------------------------ProgressBar Update---------------------------------------------------------
            _ProgBar.Value = i 'Updates progress. One line finished 
            '------------------------------------ProgressBar Update End-------------------------------------------------------
        Next

        'examine the ini array and replace any missing section/ini sepeators with a correct symbol
        For i = 0 To _ini.Length - 1
            If _ini(i)(0) = "" Then
                _ini(i) = Split(_ini(i)(0) & _BlankIniLineHandler, "=")
            End If

            If Microsoft.VisualBasic.Left(_ini(i)(0), 1) = ";" Then
                _ini(i) = Split(_ini(i)(0) & _NoEqualsIniAdjunct, "=")
            End If

            If Microsoft.VisualBasic.Left(_ini(i)(0), 1) = "[" Then
                _ini(i) = Split(_ini(i)(0) & _SectionCol2, "=")
            End If
        Next

        Panel1.Controls.Clear()
        Draw_Table()

        ' This must run before _SelCopyList.Clear, because Max on an empty list throws.
        _RowButtons(Math.Min(_SelCopyList.Max, _RowButtons.Length - 1)).Focus() 'focus on the last line

        _SelRow = -1 'reset from last time to bypass the above warning due to Lower than reference
        _SelCopyList.Clear()
        Cursor = Cursors.Arrow

        '-------------------------------------ProgressBar Reset - end--------------------------
        _ProgBar.Value = 0
        '-------------------------------------ProgressBar Reset - end--------------------------

    End Sub


    ''' <param name="sender">A pre-defined name when wanting to call this sub </param>
    ''' <param name="e">Needs to be supplied for the subroutine button to function</param>
    Public Sub Get_ControlContents_Sub(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This reads the fixed cell at row 4, column 1. The result is left in Get_Ctrl_Ret.
        Get_ControlContents(4, 1)
    End Sub


    ''' <param name="Get_ControlContentsRow">Used as an index to  ini() and tagging the controls with unique identifiers</param>
    ''' <param name="Get_ControlContentsCol">As with row, but tags the col of the control </param>

    Public Sub Get_ControlContents(ByVal Get_ControlContentsRow As Integer, ByVal Get_ControlContentsCol As Integer)

        Console.WriteLine("> SUB: Get Control text. Recived Vars: " & Get_ControlContentsRow & "," & Get_ControlContentsCol)

        Dim CA As Control
        Dim CALdata As Object
        Dim col As Integer
        Dim row As Integer

        For Each CA In Panel1.Controls
            If CA.Tag <> Nothing Then

                CALdata = Split(CA.Tag, ",")
                If CALdata(0) = "Cell" Then
                    col = Integer.Parse(CALdata(1))
                    row = Integer.Parse(CALdata(2))

                    ' Every control is scanned, and the last match wins. If no cell matches,
                    ' Get_Ctrl_Ret keeps its previous value.
                    If col = Get_ControlContentsCol And row = Get_ControlContentsRow Then
                        Get_Ctrl_Ret = CA.Text
                    End If
                End If

            End If
        Next
    End Sub


End Class
