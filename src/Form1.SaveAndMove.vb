Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Partial Public Class Form1
    Inherits Form

    'Get the data coming in in form load.
    Dim _TextBoxColour As TextBox
    Dim _Transparent As Color

    'Panel

    'Inifile obj - array defined with dimensions all filled by lines in ini object as we don't know
    'no of rows to start with.

    'Schema for each column in ini.
    '0 - value pos no,1 - colour, 2 - lock 3 - hashstr(has to start and end with #) 
    ' NOTES:
    '4 - value array (for now we check if array, include a hashtag at end of allowed
    'values to differentiate from free field.
    '5 - other flags (e.g. DLIST, RTEXT).
    '6 - reverse substitute to hash str (as passed to caller program call). this is
    'for feature where the extra $ prefix and postfix is obsoleted as per ver 3.0.0.1 changelog.
    'PROGBAR DEFINITION

#Region "Inifile Save ==============================================================================="
    'LINUX FORMAT ISSUE!!!!!!!
    'Files in linux format - when read and then written, appear to bring the lines together. Why?
    'This is because file line delimiter is different between windows and linux.
    'When reading file on windows, it reads all the lines as a stream and then condenses \r\n to
    'a \r\n delimiter. Linux uses just \n and only displays a new line when it sees it.
    'There doesn't appear to be a neat solution to setting the line delimiter. Closest solution
    'documented is : make the app check for line mode and then add line delimiters that
    'match the file saved using 2 bytes for win and 1 byte for linux.
    'http://stackoverflow.com/questions/223574/newline-character-for-textreader-readline

    Private Sub Save_Ini(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The overwrite prompt is shown only when the output file already exists; a new file is
        ' written without asking.
        If My.Computer.FileSystem.FileExists(_inifileout) Then
            'Check if file already exists.
            Console.WriteLine("Prompt 'Are you sure?'...")
            ' Answering No leaves the file untouched and resets the cursor before leaving, since
            ' nothing below runs.
            If MsgBox("Are you sure you want to overwrite this file? " + vbNewLine + vbNewLine + _inifileout, MsgBoxStyle.YesNo, title:="IniRedit") = MsgBoxResult.No Then
                Console.WriteLine("User chose no. Exit save sub.")
                'If user selects no, exit this sub.
                Me.Cursor = Cursors.Arrow
                Exit Sub
            Else
                Console.WriteLine("User chose to overwrite file.")
            End If
        End If

        Me.Cursor = Cursors.AppStarting
        Console.WriteLine(">>>Save to ini Subroutine started")

        'Redefine tmp array.
        Dim Lines_tmp(_ini.Length - 1, 1) As String
        Dim _tmp As String
        Dim c As Control
        Dim i1, l _
            As Integer
        Dim sw As StreamWriter
        Dim cntr As Integer = 1

        'ADDED - read the data in the current table into the ini object (so that ini object is 'up to date').
        'ADDED - read the data in the current table into the temporary ini object (so that ini object is 'up to date').

        'DEFINE PROGBAR MIN, MAX AND STEP
        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length

        _ProgBar.Value = 0

        ' Lines_tmp(row, col) is rebuilt from the on-screen controls, with col 0 for the key and
        ' col 1 for the value. A row that no tagged control fills stays Nothing and is written as
        ' an empty string.
        For Each c In Panel1.Controls

            Console.WriteLine("=========================")
            Console.WriteLine("Text: " & c.Text)
            Console.WriteLine("Tag: " & c.Tag)
            Console.WriteLine("----------------------")

            Dim t
            Dim i

            ' Controls without a Tag are skipped.
            If c.Tag <> Nothing Then
                Dim cellarray() As String = Split(c.Tag, ",")

                ' Only tags of the form "Cell,t,i,s" are used: t is the column (0 key, 1 value), i
                ' the _ini row and s the _schema index. Val turns a non-numeric part into 0
                ' instead of failing.
                If cellarray(0) = "Cell" Then
                    t = Val(cellarray(1))
                    i = Val(cellarray(2))
                    Dim s = Val(cellarray(3))
                    'Some reminders about arrays here.
                    'For _ini array, first layer of array is the row, second is the column.
                    If t = 0 Then
                        'And for Lines_tmp array, this fist layer is the row, second is the column.
                        If _schema(s)(3) <> "" And _
                            _schema(s)(2) = "LOCK" Then

                            ' A key is kept from _ini only when the schema has a hash string and
                            ' is marked LOCK. Any edit typed into that text box is ignored.
                            Lines_tmp(i, t) = _ini(i)(t)
                        Else
                            Lines_tmp(i, t) = c.Text
                        End If

                    Else
                        'If DLIST, check if changed, then update ini and dlist then put this column (left)
                        ' key into Lines_tmp.
                        If _schema(s)(5) = "DLIST" Then
                            Dim TmpStr As String
                            ' For DLIST the first character of the text is the list separator. For
                            ' example, ",a" + CRLF + "b" gives the separator "," and the stored
                            ' value "a,b". An emptied box saves an empty value and leaves the
                            ' .ire as it is.
                            TmpStr = Strings.Left(c.Text, 1)

                            Dim tmp_valx As String
                            tmp_valx = Mid(c.Text, 2)
                            Lines_tmp(i, t) = tmp_valx.Replace(vbCr, "").Replace(vbLf, TmpStr)
                            If TmpStr <> "" Then Ire_DLIST_update(s, TmpStr)
                        ElseIf _schema(s)(5) = "RTEXT" Then
                            Dim TmpStr, ElementsX, c2 As String
                            ' For RTEXT the separator comes from schema column 6 instead of the
                            ' text. For example, with "|", the lines "a" and "b" are stored as
                            ' "a|b".
                            TmpStr = _schema(s)(6)
                            c2 = c.Text
                            Lines_tmp(i, t) = c2.Replace(vbCr, "").Replace(vbLf, TmpStr)
                        Else
                            Lines_tmp(i, t) = c.Text
                        End If

                    End If
                End If

            End If
            ' The row index is used as progress. Maximum is _ini.Length here, so any row index
            ' stays in range.
            _ProgBar.Value = i

        Next

        'NOW CONSTRUCT THE LINES

        sw = New StreamWriter(_inifileout)

        ' By this point the StreamWriter has already created or truncated the output file, so its
        ' previous content is gone.
        Console.WriteLine("Starting file write...")

        'FILE EXISTENCE CHECK HERE!
        Console.WriteLine("Check specified output file exists...")
        If Not File.Exists(_inifileout) Then
            Console.WriteLine("File does not exist. Creating with placeholder. Goes onto write file...")
            Dim oFile As System.IO.FileStream
            oFile = System.IO.File.Create(_inifileout)
            'Write some text to file. So that the next "IF" readds content into the Ini obj.
            Dim byteDT As Byte() = New UTF8Encoding(True).GetBytes("IniRedit - Placeholder text in lieu of operation.")
            oFile.Write(byteDT, 0, byteDT.Length)
            oFile.Close()

        End If
        Console.WriteLine("Constructing Lines:.")


        _ProgBar.Minimum = 0
        ' Maximum is lowered to the last row index so the loop below ends exactly at Maximum.
        _ProgBar.Maximum = _ini.Length - 1
        _ProgBar.Value = 0

        ' Lines are written in _ini row order, one per row, so row moves take effect here.
        For i1 = 0 To _ini.Length - 1

            _tmp = ""
            For l = 0 To 1

                'Apply line mode check here.
                If l = 1 Then
                    'Each row can be either [Section], ;comment, #comment, "Param=" text
                    'or just a ValueOnly row.
                    'First check if line starts with firt char to detrmine if not param,
                    'then , add "=" here.
                    'Continue the line by adding the value if not ValueOnly
                    'ans1
                    If Not (Strings.Left(_ini(i1)(l - 1), 1) = "[" Or _
                        Strings.Left(_ini(i1)(l - 1), 1) = ";" Or _
                        Strings.Left(_ini(i1)(l - 1), 1) = "#" Or _
                        Strings.Left(_ini(i1)(l - 1), 1) = "") And Not _cmd1LineMode Then
                        ' Whether "=" is added depends on the key held in _ini, not the edited key
                        ' in Lines_tmp. Keys starting with "[", ";" or "#", empty keys, and 1-line
                        ' mode get no "=". For example, "Port" with "80" gives "Port=80", while
                        ' "[Main]" is written as "[Main]" followed by its value cell.
                        _tmp = _tmp & "="
                    End If

                End If

                _tmp = _tmp & Lines_tmp(i1, l)

            Next
            Console.WriteLine("Line " & i1 & ":" & _tmp)
            ' WriteLine ends every line with Environment.NewLine (CRLF on Windows), whatever the
            ' original file used.
            sw.WriteLine(_tmp)
            _ProgBar.Value = i1

        Next

        ' Close flushes the buffered text; lines not yet flushed would be lost without it.
        sw.Close()
        Console.WriteLine("=========================")
        Me.Cursor = Cursors.Arrow

        _ProgBar.Value = 0
    End Sub

    ''' <summary>
    ''' Same build and write as Save_Ini, but with no overwrite prompt, and the form closes once the
    ''' file is written.
    ''' </summary>
    Private Sub Save_Ini_CPWB(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Cursor = Cursors.AppStarting
        Console.WriteLine(">>>Save to ini Subroutine started")

        'Redefine tmp array.
        Dim Lines_tmp(_ini.Length - 1, 1) As String
        Dim _tmp As String
        Dim c As Control
        Dim i1, l _
            As Integer
        Dim sw As StreamWriter
        Dim cntr As Integer = 1

        'ADDED - read the data in the current table into the ini object (so that ini object is 'up to date').
        'ADDED - read the data in the current table into the temporary ini object (so that ini object is 'up to date').

        'DEFINE PROGBAR MIN, MAX AND STEP
        _ProgBar.Minimum = 0
        ' The first pass uses the row index as progress, so Maximum is the row count.
        _ProgBar.Maximum = _ini.Length

        _ProgBar.Value = 0

        For Each c In Panel1.Controls

            Console.WriteLine("=========================")
            Console.WriteLine("Text: " & c.Text)
            Console.WriteLine("Tag: " & c.Tag)
            Console.WriteLine("----------------------")

            Dim t
            Dim i

            If c.Tag <> Nothing Then
                Dim cellarray() As String = Split(c.Tag, ",")

                If cellarray(0) = "Cell" Then
                    t = Val(cellarray(1))
                    i = Val(cellarray(2))
                    Dim s = Val(cellarray(3))
                    'Some reminders about arrays here.
                    'For _ini array, first layer of array is the row, second is the column.
                    If t = 0 Then
                        'And for Lines_tmp array, this fist layer is the row, second is the column.
                        If _schema(s)(3) <> "" And _
                            _schema(s)(2) = "LOCK" Then

                            Lines_tmp(i, t) = _ini(i)(t)
                        Else
                            Lines_tmp(i, t) = c.Text
                        End If

                    Else
                        'If DLIST, check if changed, then update ini and dlist then put this column (left)
                        ' key into Lines_tmp.
                        If _schema(s)(5) = "DLIST" Then
                            Dim TmpStr As String
                            TmpStr = Strings.Left(c.Text, 1)

                            Dim tmp_valx As String
                            tmp_valx = Mid(c.Text, 2)
                            Lines_tmp(i, t) = tmp_valx.Replace(vbCr, "").Replace(vbLf, TmpStr)
                            If TmpStr <> "" Then Ire_DLIST_update(s, TmpStr)
                        ElseIf _schema(s)(5) = "RTEXT" Then
                            Dim TmpStr, ElementsX, c2 As String
                            TmpStr = _schema(s)(6)
                            c2 = c.Text
                            Lines_tmp(i, t) = c2.Replace(vbCr, "").Replace(vbLf, TmpStr)
                        Else
                            Lines_tmp(i, t) = c.Text
                        End If

                    End If

                End If

            End If
            _ProgBar.Value = i
        Next

        'NOW CONSTRUCT THE LINES

        sw = New StreamWriter(_inifileout)

        Console.WriteLine("Starting file write...")

        'FILE EXISTENCE CHECK HERE!
        Console.WriteLine("Check specified output file exists...")
        ' The StreamWriter opened above has already created or truncated the output file at this
        ' point.
        If Not File.Exists(_inifileout) Then
            Console.WriteLine("File does not exist. Creating with placeholder. Goes onto write file...")
            Dim oFile As System.IO.FileStream
            oFile = System.IO.File.Create(_inifileout)
            'Write some text to file. So that the next "IF" readds content into the Ini obj.
            Dim byteDT As Byte() = New UTF8Encoding(True).GetBytes("IniRedit - Placeholder text in lieu of operation.")
            oFile.Write(byteDT, 0, byteDT.Length)
            oFile.Close()

        End If
        Console.WriteLine("Constructing Lines:.")


        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length - 1
        _ProgBar.Value = 0

        ' Rows are written in _ini order; a row that no control filled is written from empty
        ' strings.
        For i1 = 0 To _ini.Length - 1

            _tmp = ""
            For l = 0 To 1

                'Apply line mode check here.
                If l = 1 Then
                    'Each row can be either [Section], ;comment, #comment, "Param=" text
                    'or just a ValueOnly row.
                    'First check if line starts with firt char to detrmine if not param,
                    'then , add "=" here.
                    'Continue the line by adding the value if not ValueOnly
                    'ans1
                    If Not (Strings.Left(_ini(i1)(l - 1), 1) = "[" Or _
                        Strings.Left(_ini(i1)(l - 1), 1) = ";" Or _
                        Strings.Left(_ini(i1)(l - 1), 1) = "#" Or _
                        Strings.Left(_ini(i1)(l - 1), 1) = "") And Not _cmd1LineMode Then
                        ' The "=" rule follows the _ini key and _cmd1LineMode, exactly as in
                        ' Save_Ini.
                        _tmp = _tmp & "="
                    End If

                End If

                _tmp = _tmp & Lines_tmp(i1, l)

            Next
            Console.WriteLine("Line " & i1 & ":" & _tmp)
            sw.WriteLine(_tmp)
            _ProgBar.Value = i1

        Next

        sw.Close()
        Console.WriteLine("=========================")
        Me.Cursor = Cursors.Arrow

        _ProgBar.Value = 0
        ' Closing the form is the last step, so it happens only after the file is closed.
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Swaps the selected row with the row below it in _ini, redraws the table and keeps the moved
    ''' row selected. _SelRow must be between 0 and _ini.Length - 2.
    ''' </summary>
    Public Sub Move_Row_Down(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tagloc As String
        Dim c As Control
        'Vars in tag (tag format is "Cell, t , i , s".
        Dim cellvals() As String
        Dim tval, ival, sval As Integer
        'NEW VARs
        Dim StoreKey() As String
        Dim StoreVal() As String

        Console.WriteLine(">>>SUB Move row up:")
        Me.Cursor = Cursors.AppStarting

        'Check if no target row selected (_SelRow = -1 in this case.
        If _SelRow = -1 Then
            MsgBox("You have not selected a target row to move. Left click the button on the left of the row to select (the row will then be marked with a blue box).")
            Me.Cursor = Cursors.Arrow
            Exit Sub

        End If
        'Check if selected row is last row.
        'Show msgbox warning.
        If _SelRow = _ini.Length - 1 Then
            ' The last row has no row below it to swap with.
            MsgBox("You have selected the bottommost row. You cannot move this downwards...")
            Me.Cursor = Cursors.Arrow
            Exit Sub
        End If

        Dim Lines_tmp(_ini.Length - 1, 1) As String
        ' This copy of _SelRow is used throughout, because _SelRow itself is only updated after
        ' the redraw.
        Dim SelRowVal As Integer = _SelRow

        'Initialise as 3 elements, need only 2 elements but to continue by same looping logic, set 3.
        ReDim StoreKey(2)
        ' Slot 1 holds the neighbouring row and slot 2 the selected row; slot 0 is not used.
        ReDim StoreVal(2)

        Console.WriteLine("Rel Vars: SelRow:{0}", _SelRow)

        'Loop to grab val for current one, and one above it.
        'TAREGET VAL IN CELL 
        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length


        'UPD to only update index for affected.
        For Each c In Panel1.Controls
            If c.Tag <> Nothing Then
                Console.WriteLine("Tag Found: {0}", c.Tag)
                ' The Like test is only a prefilter. For example, with SelRowVal 4 the patterns
                ' are "Cell,*,5,*" and "Cell,*,4,*", and the exact row is confirmed from ival
                ' below. Integer.Parse throws on a non-numeric tag part here, unlike Val in the
                ' save subs.
                tagloc = c.Tag
                'For line above, first char is 0, for current, check for line + 1 since
                'tag value is row number + 2.
                If tagloc Like "Cell,*," & SelRowVal + 1 & ",*" Or _
                    tagloc Like "Cell,*," & SelRowVal & ",*" Then

                    'Col and value check here!
                    'Get the t, i and s values in the tag.
                    cellvals = Split(c.Tag, ",")
                    'tval will hold the Col no.
                    'ival will hold the actual row no.
                    tval = Integer.Parse(cellvals(1))
                    ival = Integer.Parse(cellvals(2))
                    'Note that sval will hold the full schema array index.
                    'Rem - in code below for second ifs,
                    'Note that _ini key will have same value as d in _schema, therefore apply these
                    'obviously dissimilat indexes for the eventual validation check.
                    sval = Integer.Parse(cellvals(3))


                    'Do we have a match?
                    'Row+1 - save value here to temporary row + 1 array at top.
                    If ival = SelRowVal + 1 Then

                        'Check first if H chosen in the control - i.e. set the hash check for selected col 1.
                        '=======================================================
                        'If the control is Col1 then check for hedit stuff 
                        'and then also update the same control in the grid
                        'because control no longer monitors this change.
                        'ans1
                        If tval = 0 Then
                            'Val is target row above current target row.
                            If _schema(sval)(3) <> "" And _
                                _schema(sval)(2) = "LOCK" Then
                                'Get previously stored value as control retains old val.

                                StoreKey(1) = _ini(ival)(tval)
                            Else
                                'Update LT array (with temp val).
                                'This is just for ref and ini object content update.
                                'Also, update the control in the table with this value.
                                StoreKey(1) = c.Text
                                Lines_tmp(ival, tval) = c.Text
                            End If
                            ' A locked key is read from _ini rather than the text box, but it is
                            ' still swapped, so it moves together with its row.
                            Console.WriteLine("Saving key for Col1 at line above selected. This row:" & SelRowVal - 1)
                        Else
                            'Store Val 1
                            Console.WriteLine("Saving value for Col2 at line above selected. This row:" & SelRowVal - 1)
                            ' The value is stored exactly as displayed, without the DLIST or RTEXT
                            ' joining that saving applies.
                            StoreVal(1) = c.Text
                        End If


                        'Row 0 - Save val in temp array for 2nd row..
                    ElseIf ival = SelRowVal Then

                        'Check first if H chosen in the control - i.e. set the hash check for selected col 1.
                        '=======================================================
                        'If the control is Col1 then check for hedit stuff 
                        'and then also update the same control in the grid
                        'because control no longer monitors this change.
                        'ans1
                        If tval = 0 Then
                            'Val is target row.
                            If _schema(sval)(3) <> "" And _
                                _schema(sval)(2) = "LOCK" Then
                                'Get previously stored value as control retains old val.

                                StoreKey(2) = _ini(ival)(tval)
                            Else
                                'Update LT array (with temp val).
                                'This is just for ref and ini object content update.
                                'Also, update the control in the table with this value.
                                StoreKey(2) = c.Text
                                Lines_tmp(ival, tval) = c.Text
                            End If

                            Console.WriteLine("Saving key/values for Col1 at line selected. This row:" & SelRowVal)
                        Else
                            'Store Val 2
                            Console.WriteLine("Saving key/values for Col2 at line aselected. This row:" & SelRowVal)
                            'Also, uppdate the value on the control in the table. (remember value always on textbox else combobox of same name 
                            'is in the table).
                            StoreVal(2) = c.Text
                        End If
                    End If
                ElseIf tagloc Like "Cell,*" Then
                    ' Every other row keeps its on-screen text too, as Insert_Row does, because
                    ' the table is redrawn from _ini.
                    cellvals = Split(c.Tag, ",")
                    tval = Integer.Parse(cellvals(1))
                    sval = Integer.Parse(cellvals(3))
                    If Not (tval = 0 And _schema(sval)(3) <> "" And _schema(sval)(2) = "LOCK") Then
                        _ini(Integer.Parse(cellvals(2)))(tval) = c.Text
                    End If
                End If
            End If
        Next


        'If no tag or other lines, update the temporary store array
        'and the display table.
        '================================================================================================
        _ini(SelRowVal + 1)(0) = StoreKey(2)
        ' The swap itself. For example, with SelRowVal 2, row 3 gets row 2's key and value and row
        ' 2 gets row 3's.
        _ini(SelRowVal + 1)(1) = StoreVal(2)

        'ans2=====================================
        _ini(SelRowVal)(0) = StoreKey(1)
        ' Any slot that no tagged control filled is still Nothing and overwrites the matching _ini
        ' cell with Nothing.
        _ini(SelRowVal)(1) = StoreVal(1)


        'FINALLY, remove elements for fresh draw.
        'Also re draw the table with updated values, but also
        'need to forcecibly update the local ini and schema object.
        Panel1.Controls.Clear()

        'Next set the global schema local dict to the passed inifile.
        'Then redraw the ini file as a table from the _ini array.
        Draw_Table()

        ' Every row's on-screen text, locked keys aside, was copied into _ini before the controls
        ' were cleared.
        Me.Cursor = Cursors.Arrow

        'Select the newly lowered row.
        _RowButtons(SelRowVal + 1).BackColor = _SelColor
        ' After Draw_Table this indexes the moved row at its new position; _SelRow then follows it
        ' so a repeated click keeps moving the same row.
        _RowButtons(SelRowVal + 1).Focus()

        'Update selcted row but one.
        _SelRow = SelRowVal + 1

        'Clear the list for copying.
        _SelCopyList.Clear()

        _ProgBar.Value = 0
    End Sub


    ''' <summary>
    ''' Mirror of Move_Row_Down: swaps the selected row with the row above it. _SelRow must be
    ''' between 1 and _ini.Length - 1.
    ''' </summary>
    Public Sub Move_Row_Up(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tagloc As String
        Dim c As Control
        'Vars in tag (tag format is "Cell, t , i , s".
        Dim cellvals() As String
        Dim tval, ival, sval As Integer

        'NEW VARs
        Dim StoreKey() As String
        Dim StoreVal() As String

        Console.WriteLine(">>>SUB Move row up:")
        Me.Cursor = Cursors.AppStarting

        'Check if no target row selected (_SelRow = -1 in this case.
        If _SelRow = -1 Then
            MsgBox("You have not selected a target row to move. Left click the button on the left of the row to select (the row will then be marked with a blue box).")
            Me.Cursor = Cursors.Arrow
            Exit Sub

        End If
        'Check if selected row is first row.
        'Show msgbox warning.
        If _SelRow = 0 Then
            ' Row 0 has no row above it to swap with.
            MsgBox("You have selected the uppermost row. You cannot move this upwards...")
            Me.Cursor = Cursors.Arrow
            Exit Sub
        End If

        Dim Lines_tmp(_ini.Length - 1, 1) As String
        Dim SelRowVal As Integer = _SelRow

        'Initialise as 3 elements, need only 2 elements but to continue by same looping logic, set 3.
        ReDim StoreKey(2)
        ReDim StoreVal(2)

        Console.WriteLine("Rel Vars: SelRow:{0}", _SelRow)

        'Loop to grab val for current one, and one above it.
        'TAREGET VAL IN CELL 
        _ProgBar.Minimum = 0
        _ProgBar.Maximum = _ini.Length


        'UPD to only update index for affected.
        For Each c In Panel1.Controls
            If c.Tag <> Nothing Then
                Console.WriteLine("Tag Found: {0}", c.Tag)
                ' Prefilter only. With SelRowVal 4 the patterns are "Cell,*,3,*" and "Cell,*,4,*",
                ' and ival confirms the exact row.
                tagloc = c.Tag
                'For line above, first char is 0, for current, check for line-1 since
                'tag value is row number + 2.
                If tagloc Like "Cell,*," & SelRowVal - 1 & ",*" Or _
                    tagloc Like "Cell,*," & SelRowVal & ",*" Then

                    'Col and value check here!
                    'Get the t, i and s values in the tag.
                    cellvals = Split(c.Tag, ",")
                    'tval will hold the Col no.
                    'ival will hold the actual row no.
                    tval = Integer.Parse(cellvals(1))
                    ival = Integer.Parse(cellvals(2))
                    'Note that sval will hold the full schema array index.
                    'Rem - in code below for second ifs,
                    'Note that _ini key will have same value as d in _schema, therefore apply these
                    'obviously dissimilat indexes for the eventual validation check.
                    sval = Integer.Parse(cellvals(3))


                    'Do we have a match?
                    'Row-1 - save value here to temporary row -1 array at top.
                    If ival = SelRowVal - 1 Then

                        'Check first if H chosen in the control - i.e. set the hash check for selected col 1.
                        '=======================================================
                        'If the control is Col1 then check for hedit stuff 
                        'and then also update the same control in the grid
                        'because control no longer monitors this change.
                        'ans1
                        If tval = 0 Then
                            'Val is target row above current target row.
                            If _schema(sval)(3) <> "" And _
                                _schema(sval)(2) = "LOCK" Then
                                'Get previously stored value as control retains old val.

                                StoreKey(1) = _ini(ival)(tval)
                            Else
                                'Update LT array (with temp val).
                                'This is just for ref and ini object content update.
                                'Also, update the control in the table with this value.
                                StoreKey(1) = c.Text
                                Lines_tmp(ival, tval) = c.Text
                            End If
                            ' As in Move_Row_Down, a locked key comes from _ini and still travels
                            ' with its row.
                            Console.WriteLine("Saving key for Col1 at line above selected. This row:" & SelRowVal - 1)
                        Else
                            'Store Val 1
                            Console.WriteLine("Saving value for Col2 at line above selected. This row:" & SelRowVal - 1)
                            ' The value is taken as displayed, with no list or multi-line joining.
                            StoreVal(1) = c.Text
                        End If


                        'Row 0 - Save val in temp array for 2nd row..
                    ElseIf ival = SelRowVal Then

                        'Check first if H chosen in the control - i.e. set the hash check for selected col 1.
                        '=======================================================
                        'If the control is Col1 then check for hedit stuff 
                        'and then also update the same control in the grid
                        'because control no longer monitors this change.
                        'ans1
                        If tval = 0 Then
                            'Val is target row.
                            If _schema(sval)(3) <> "" And _
                                _schema(sval)(2) = "LOCK" Then
                                'Get previously stored value as control retains old val.

                                StoreKey(2) = _ini(ival)(tval)
                            Else
                                'Update LT array (with temp val).
                                'This is just for ref and ini object content update.
                                'Also, update the control in the table with this value.
                                StoreKey(2) = c.Text
                                Lines_tmp(ival, tval) = c.Text
                            End If

                            Console.WriteLine("Saving key/values for Col1 at line selected. This row:" & SelRowVal)
                        Else
                            'Store Val 2
                            Console.WriteLine("Saving key/values for Col2 at line aselected. This row:" & SelRowVal)
                            'Also, uppdate the value on the control in the table. (remember value always on textbox else combobox of same name 
                            'is in the table).
                            StoreVal(2) = c.Text
                        End If
                    End If
                ElseIf tagloc Like "Cell,*" Then
                    ' Every other row keeps its on-screen text too, as Insert_Row does, because
                    ' the table is redrawn from _ini.
                    cellvals = Split(c.Tag, ",")
                    tval = Integer.Parse(cellvals(1))
                    sval = Integer.Parse(cellvals(3))
                    If Not (tval = 0 And _schema(sval)(3) <> "" And _schema(sval)(2) = "LOCK") Then
                        _ini(Integer.Parse(cellvals(2)))(tval) = c.Text
                    End If
                End If
            End If
        Next


        'If no tag or other lines, update the temporary store array
        'and the display table.
        '================================================================================================

        _ini(SelRowVal - 1)(0) = StoreKey(2)
        ' For example, with SelRowVal 5, row 4 receives row 5's key and value. Empty slots write
        ' Nothing.
        _ini(SelRowVal - 1)(1) = StoreVal(2)

        'ans2=====================================
        _ini(SelRowVal)(0) = StoreKey(1)
        ' Row 5 then receives the pair that was in row 4.
        _ini(SelRowVal)(1) = StoreVal(1)


        'FINALLY, remove elements for fresh draw.
        'Also re draw the table with updated values, but also
        'need to forcecibly update the local ini and schema object.
        Panel1.Controls.Clear()

        'Next set the global schema local dict to the passed inifile.
        'Then redraw the ini file as a table from the _ini array.
        Draw_Table()

        Me.Cursor = Cursors.Arrow

        'Select the newly raised row.
        _RowButtons(SelRowVal - 1).BackColor = _SelColor
        ' The selection marker and _SelRow follow the row to its new, lower index.
        _RowButtons(SelRowVal - 1).Focus()
        'Update selcted row but one.
        _SelRow = SelRowVal - 1

        'Clear the list for copying.
        _SelCopyList.Clear()

        _ProgBar.Value = 0
    End Sub

End Class
