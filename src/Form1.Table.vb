' Builds the whole editing grid on Panel1 from two parsed sources: _ini, whose rows hold a key in
' element 0 and a value in element 1, and _schema, whose row 0 holds page-wide settings (title,
' colours, logo, description) and whose later rows describe how matching keys are shown.
' Draw_Table first adds the title, description box and logo, then one selection button per ini
' row, then the column headers. It then walks every ini row, finds its schema line and creates a
' key cell plus a value control chosen by that line's type field. Every grid cell gets a Tag
' naming its column, row and schema line, and has shared event handlers attached. Progress is
' reported through Form2 while drawing, and at the end the key and section jump lists on Panel2
' are rebound to fresh data.
Imports System.IO
Imports System
Imports System.Reflection
Imports Microsoft.Win32.Registry
Imports Microsoft.Win32


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects _ini, _schema, cellsize, tableBase and selbuttonsize to be filled before it runs.
    ''' cellsize(1) sizes key cells and cellsize(2) sizes value cells. It only adds controls and
    ''' never clears Panel1, so any earlier grid has to be removed before calling it again.
    ''' </summary>
    Sub Draw_Table()

        'Build labels based on IRE schema
        Me.Cursor = Cursors.AppStarting


        Dim inidesc As RichTextBox

        Dim label2 As New Label
        ' The title starts 10 px right of the logo column and ends 10 px before the description
        ' box. With Panel1.Width 900 and cellsize(1).Width 150, x is 160 and the width is 900 -
        ' 235 - 160 = 505, so it ends at 665, while the description box starts at 675.
        label2.Location = New Point(cellsize(1).Width + 10, 5)
        label2.Size = New Size(Panel1.Width - 235 - (cellsize(1).Width + 10), 40)
        label2.Font = New Font(label2.Font, FontStyle.Bold)
        label2.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        ' With an IRE file loaded, the title comes from schema row 0 field 0. Otherwise it is just
        ' the ini file name, without its folder.
        If _irefile <> Nothing Then
            label2.Text = _schema(0)(0)
        Else
            label2.Text = IO.Path.GetFileName(_inifile)
        End If
        Panel1.Controls.Add(label2)

        inidesc = New RichTextBox
        ' The description box is 200 px wide and anchored 225 px from Panel1's right edge, which
        ' leaves a 25 px margin. Its text is schema row 0 field 31.
        inidesc.Location = New Point(Panel1.Width - 225, 5)
        inidesc.Size = New Size(200, 40)
        inidesc.ScrollBars = RichTextBoxScrollBars.None
        inidesc.Text = _schema(0)(31)
        inidesc.ReadOnly = True
        inidesc.Cursor = Cursors.Hand
        ' Clicking grows the box through the same expand handler used by DLIST and RTEXT cells,
        ' and losing focus shrinks it back.
        AddHandler inidesc.Click, AddressOf _MLIST_Expand_Textbox
        AddHandler inidesc.LostFocus, AddressOf _MLIST_Collapse_Textbox
        ' This box gets a fixed name, unlike key cells, which are named by their row number.
        inidesc.Name = "inidesc"
        Panel1.Controls.Add(inidesc)

        'logo
        Dim logo
        logo = New PictureBox
        logo.Location = New Point(5, 5)
        ' The logo fills the space above the header row. With tableBase.Y 120 and cell height 20,
        ' it is 90 px tall and ends at y 95, just above the headers at y 100.
        logo.Size = New Size(cellsize(1).Width, tableBase.Y - 10 - cellsize(1).Height)
        logo.BorderStyle = BorderStyle.None
        logo.BackgroundImageLayout = ImageLayout.Stretch
        ' An empty field 19 falls back to the built-in logo resource. Otherwise field 19 is read
        ' as an image file path, and Image.FromFile throws if that file cannot be loaded as an
        ' image.
        If _schema(0)(19) = Nothing Then

            logo.BackgroundImage = My.Resources.logo
        Else

            logo.BackgroundImage = Image.FromFile(_schema(0)(19))
        End If
        Panel1.Controls.Add(logo)


        'Generate Selection buttons for 1st column
        Form2.UpdateText.Text = "Drawing selection buttons..."
        'Set up Progress bar for loading
        Form2.ProgBar.Minimum = 0
        ' Maximum equals the last index that Value is given, so the bar reads full when the loop
        ' ends.
        Form2.ProgBar.Maximum = _ini.Length - 1
        Form2.Refresh()
        Dim i As Integer
        For i = 0 To _ini.Length - 1

            ' The buttons sit 20 px left of the grid and use the same row pitch as the cells
            ' (height + 1), so each one lines up with its row. With a cell height of 20, row 3 is
            ' at tableBase.Y + 63.
            x = tableBase.X - 20
            y = tableBase.Y + (i * (cellsize(1).Height + 1))
            ' ReDim Preserve grows the array by one each pass and keeps the earlier buttons.
            ' Afterwards it holds one button per ini row, indexed by row.
            ReDim Preserve _RowButtons(i)
            _RowButtons(i) = New Button
            _RowButtons(i).Size = selbuttonsize
            _RowButtons(i).Location = New Point(x, y)
            ' The Tag carries the row index as an Integer.
            _RowButtons(i).Tag = i
            _RowButtons(i).BackColor = _SelNone
            Panel1.Controls.Add(_RowButtons(i))
            AddHandler _RowButtons(i).MouseDown, AddressOf RowCopySelect
            Form2.ProgBar.Value = i
        Next


        'Generate header line
        Dim hdr As Integer

        ' There are two header cells. In one-line mode, the first one spans both column widths,
        ' and the loop exits at hdr = 1 before that second box is added to Panel1.
        For hdr = 0 To 1
            _Textbox = New TextBox

            If _cmd1LineMode = True Then
                x = tableBase.X + (hdr * (cellsize(1).Width + 1))
                ' The 0 * term is zero, so every header sits 20 px above the first row.
                y = tableBase.Y - 20 + (0 * (cellsize(1).Height + 1))
                Dim w = New Size(cellsize(1).Width + cellsize(2).Width, cellsize(1).Height)
                _Textbox.Size = w
                _Textbox.Text = _schema(0)(hdr + 1)
                If hdr = 1 Then Exit For

            Else
                x = tableBase.X + (hdr * (cellsize(1).Width + 1))
                ' Same placement as in one-line mode, but each header takes the width of its own
                ' column.
                y = tableBase.Y - 20 + (0 * (cellsize(1).Height + 1))
                _Textbox.Size = cellsize(hdr + 1)
                _Textbox.Text = _schema(0)(hdr + 1)
            End If

            _Textbox.Location = New Point(x, y)
            ' Header colours are looked up by name from schema row 0 fields 7 and 8.
            _Textbox.BackColor = Color.FromName(_schema(0)(7))
            _Textbox.ForeColor = Color.FromName(_schema(0)(8))
            _Textbox.Font = New Font(_Textbox.Font, FontStyle.Bold)
            _Textbox.ReadOnly = True

            Panel1.Controls.Add(_Textbox)

        Next


        'Main table with 1st and 2nd column controls
        Form2.UpdateText.Text = "Drawing table..." & "(" & _ini.Length - 1 & " rows)"
        'Set up Progress bar for loading
        Form2.ProgBar.Minimum = 0
        Form2.ProgBar.Maximum = _ini.Length - 1
        Form2.Refresh()
        Dim row As Integer
        ' Each ini row yields a key cell and, unless one-line mode is on, a value control chosen
        ' by the matched schema line.
        For row = 0 To _ini.Length - 1

            Dim col As Integer
            ' Column 0 draws the key cell and column 1 draws the value control. The pass with col
            ' = 2 matches neither branch and adds nothing, and in one-line mode the loop is left
            ' at col 1.
            For col = 0 To 2

                'find schema config for that line
                _SchemaLineMatch = _schema.Length - 1 '( this preset is to create the initial mapping array position for [*])                
                For count = 1 To _schema.Length - 1
                    If (Strings.Left(_ini(row)(0), 1) = "[" And _schema(count)(0) = ";") Or _ini(row)(0) = _schema(count)(0) Then
                        _SchemaLineMatch = count  'found matching line in schema 
                    End If
                Next

                If col = 0 Then 'Draw column 1 - grayed out unless EDIT in the schema.

                    x = tableBase.X + (col * (cellsize(1).Width + 1))
                    y = tableBase.Y + (row * (cellsize(1).Height + 1))
                    _Textbox = New TextBox


                    ' Keys that start with "[", ";" or "#", or are empty, get a light grey cell
                    ' spanning both column widths, covering the value column too. In one-line mode
                    ' every key cell spans both widths.
                    If Strings.Left(_ini(row)(col), 1) = "[" Or Strings.Left(_ini(row)(col), 1) = ";" Or Strings.Left(_ini(row)(col), 1) = "#" Or Strings.Left(_ini(row)(col), 1) = "" Then
                        Dim w = New Size(cellsize(1).Width + cellsize(2).Width, cellsize(1).Height)
                        _Textbox.Size = w
                        _Textbox.BackColor = Color.LightGray
                    Else
                        If _cmd1LineMode = True Then
                            Dim w = New Size(cellsize(1).Width + cellsize(2).Width, cellsize(1).Height)
                            _Textbox.Size = w
                        Else
                            _Textbox.Size = cellsize(1)
                        End If
                    End If
                    _Textbox.Location = New Point(x, y)

                    ' A non-empty field 3 on the matched schema line replaces the raw key as the
                    ' displayed text.
                    If _schema(_SchemaLineMatch)(3) <> "" Then
                        _Textbox.Text = _schema(_SchemaLineMatch)(3)
                    Else
                        _Textbox.Text = _ini(row)(col)
                    End If

                    ' Field 2 set to "EDIT" makes the key editable. Otherwise it is read-only,
                    ' shows the no-entry cursor and uses the read-only colours from schema row 0
                    ' fields 10 and 11.
                    If _schema(_SchemaLineMatch)(2) = "EDIT" Then
                        _Textbox.ReadOnly = False

                    Else
                        _Textbox.ReadOnly = True
                        _Textbox.Cursor = Cursors.No
                        _Textbox.BackColor = Color.FromName(_schema(0)(10))
                        _Textbox.ForeColor = Color.FromName(_schema(0)(11))
                    End If

                    ' Section rows override what was set above. They get the section colours from
                    ' row 0 fields 3 and 4, bold type, and their raw key text, even when field 3
                    ' gave a display text. When _SecEdit is True, ReadOnly stays as field 2 left
                    ' it.
                    If Strings.Left(_ini(row)(col), 1) = "[" Then
                        _Textbox.BackColor = Color.FromName(_schema(0)(3))
                        _Textbox.ForeColor = Color.FromName(_schema(0)(4))
                        _Textbox.Font = New Font(_Textbox.Font, FontStyle.Bold)
                        If _SecEdit = False Then _Textbox.ReadOnly = True
                        _Textbox.Text = _ini(row)(col)
                    End If

                    ' Comment rows get the comment colours from row 0 fields 14 and 15, italic
                    ' type, and their raw text. Because col is 0 here, the second test always
                    ' holds.
                    If Strings.Left(_ini(row)(col), 1) = ";" And col = 0 Then
                        _Textbox.BackColor = Color.FromName(_schema(0)(14))
                        _Textbox.ForeColor = Color.FromName(_schema(0)(15))
                        _Textbox.Font = New Font(_Textbox.Font, FontStyle.Italic)
                        _Textbox.Text = _ini(row)(col)
                    End If

                    _Textbox.Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch

                    _Textbox.Name = row

                    AddHandler _Textbox.MouseHover, AddressOf Mouse_hover
                    Panel1.Controls.Add(_Textbox)

                ElseIf col = 1 Then ' Draw column 2 (special case)

                    ' In one-line mode, leaving the column loop here means no value control is
                    ' drawn for any row.
                    If _cmd1LineMode = True Then Exit For

                    x = tableBase.X + (col * (cellsize(1).Width + 1))
                    y = tableBase.Y + (row * (cellsize(1).Height + 1))

                    '-------------TEXT----
                    If _schema(_SchemaLineMatch)(5) = "TEXT" Then
                        _Textbox = New TextBox
                        _Textbox.Size = cellsize(2)

                        _Textbox.Location = New Point(x, y)

                        ' Only the box created inside this length check is placed on Panel1.
                        If col < _ini(row).Length Then 'ini is short (missing results set if the case)
                            _Textbox = New TextBox

                            _Textbox.Size = cellsize(2)

                            _Textbox.Location = New Point(x, y)

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _Textbox.ReadOnly = False

                            Else
                                _Textbox.ReadOnly = True
                                _Textbox.Cursor = Cursors.No
                                _Textbox.BackColor = Color.FromName(_schema(0)(12))
                                _Textbox.ForeColor = Color.FromName(_schema(0)(13))
                            End If
                            If col = 2 Then
                                _Textbox.Text = _SchemaLineMatch
                            End If
                            ' The value cell shows the raw ini value.
                            _Textbox.Text = _ini(row)(col)
                            _Textbox.Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch

                            AddHandler _Textbox.MouseHover, AddressOf Mouse_hover
                            Panel1.Controls.Add(_Textbox)
                        End If

                        '------------NUM----


                    ElseIf _schema(_SchemaLineMatch)(5) = "NUM" Then
                        ' NUM boxes are kept in _NumBoxes at their row index. Rows are visited in
                        ' rising order, so ReDim Preserve only grows the array, and slots for rows
                        ' of other types stay Nothing.
                        ReDim Preserve _NumBoxes(row)
                        _NumBoxes(row) = New TextBox
                        _NumBoxes(row).Size = cellsize(2)

                        _NumBoxes(row).Location = New Point(x, y)

                        If col < _ini(row).Length Then 'ini is short (missing results set if the case)
                            _NumBoxes(row) = New TextBox

                            _NumBoxes(row).Size = cellsize(2)

                            _NumBoxes(row).Location = New Point(x, y)

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _NumBoxes(row).ReadOnly = False

                            Else
                                _NumBoxes(row).ReadOnly = True
                                _NumBoxes(row).Cursor = Cursors.No
                                _NumBoxes(row).BackColor = Color.FromName(_schema(0)(12))
                                _NumBoxes(row).ForeColor = Color.FromName(_schema(0)(13))
                            End If
                            If col = 2 Then
                                _NumBoxes(row).Text = _SchemaLineMatch
                            End If
                            _NumBoxes(row).Text = _ini(row)(col)
                            _NumBoxes(row).Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch

                            ' Field 7 set to "CHECK" adds NumTest on focus loss and on click.
                            ' Separately, every NUM box runs NumTest once, when it gets its window
                            ' handle.
                            If (_schema(_SchemaLineMatch)(7) = "CHECK") Then
                                AddHandler _NumBoxes(row).LostFocus, AddressOf NumTest 'numeric validation if required
                                AddHandler _NumBoxes(row).Click, AddressOf NumTest 'numeric validation if required
                            End If

                            AddHandler _NumBoxes(row).MouseHover, AddressOf Mouse_hover
                            AddHandler _NumBoxes(row).HandleCreated, AddressOf NumTest
                            Panel1.Controls.Add(_NumBoxes(row))
                        End If



                        '------------LIST----


                    ElseIf _schema(_SchemaLineMatch)(5) = "LIST" Then
                        ' LIST combos go into _ListCombos by row. Their entries come from field 8
                        ' split at "#", so "Low#Medium#High" gives three entries.
                        ReDim Preserve _ListCombos(row)
                        _ListCombos(row) = New ComboBox
                        _ListCombos(row).Size = cellsize(2)

                        _ListCombos(row).Location = New Point(x, y)
                        If col < _ini(row).Length Then 'ini is short (missing results set if the case)
                            _ListCombos(row).Items.AddRange(_schema(_SchemaLineMatch)(8).Split("#"))

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _ListCombos(row).Enabled = True
                            Else
                                _ListCombos(row).Enabled = False
                                _ListCombos(row).Cursor = Cursors.No
                                _ListCombos(row).BackColor = Color.FromName(_schema(0)(12))
                                _ListCombos(row).ForeColor = Color.FromName(_schema(0)(13))
                            End If

                            ' Field 7 set to "Y" sorts the entries alphabetically.
                            If _schema(_SchemaLineMatch)(7) = "Y" Then
                                _ListCombos(row).Sorted = True

                            Else
                                _ListCombos(row).Sorted = False
                            End If

                            ' Field 6 set to "2" gives a pick-only list with the entry equal to
                            ' the stored value selected. Any other value gives an editable box
                            ' where the stored value is inserted as text, and typing autocompletes
                            ' from the entries.
                            If _schema(_SchemaLineMatch)(6) = "2" Then 'Drop-down
                                _ListCombos(row).DropDownStyle = ComboBoxStyle.DropDownList
                                _ListCombos(row).SelectedItem = _ini(row)(col)
                            Else 'type and Drop-down
                                _ListCombos(row).DropDownStyle = ComboBoxStyle.DropDown
                                _ListCombos(row).SelectedText = _ini(row)(col)
                                _ListCombos(row).AutoCompleteMode = AutoCompleteMode.SuggestAppend
                                _ListCombos(row).AutoCompleteSource = AutoCompleteSource.ListItems
                            End If

                            AddHandler _ListCombos(row).MouseHover, AddressOf Mouse_hover
                            _ListCombos(row).Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            Panel1.Controls.Add(_ListCombos(row))
                        End If

                        '--------------BOOL------
                    ElseIf _schema(_SchemaLineMatch)(5) = "BOOL" Then
                        'Drop-down box
                        If _schema(_SchemaLineMatch)(6) = "DDOWN" Then
                            ' BOOL shown as a drop-down uses _ListCombos at the row index, like
                            ' LIST.
                            ReDim _ListCombos(row)
                            _ListCombos(row) = New ComboBox
                            _ListCombos(row).Size = cellsize(2)
                            _ListCombos(row).Location = New Point(x, y)

                            If col < _ini(row).Length Then 'ini is short (missing results set if the case)
                                ' Field 7 split at "#" needs at least three entries: two real
                                ' choices, then a fallback. With "true#false#unknown" and a stored
                                ' "yes", the box shows "unknown", then that third entry is removed
                                ' so only true and false remain. A stored "false" is simply
                                ' selected.
                                _ListCombos(row).Items.AddRange(_schema(_SchemaLineMatch)(7).Split("#"))
                                If Not (_ListCombos(row).Items.Contains(_ini(row)(col))) Then
                                    Try
                                        _ListCombos(row).Text = _ListCombos(row).Items(2)
                                    Catch
                                        MsgBox("The IRE associated with this ini has too few options for the boolean. Edit the line to ensure at least 3. Line: " & row)

                                    End Try

                                Else
                                    _ListCombos(row).SelectedItem = _ini(row)(col)
                                End If

                                Try
                                    ' Removing the fallback leaves only the first two entries to
                                    ' choose from. This index is also guarded, so a short list is
                                    ' reported again instead of stopping the build.
                                    _ListCombos(row).Items.RemoveAt(2)
                                Catch

                                    MsgBox("The IRE associated with this ini has too few options for the boolean. Edit the line to ensure at least 3. Line: " & row)

                                End Try

                                ' Read-only BOOL drop-downs are disabled rather than recoloured.
                                If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                    _ListCombos(row).Enabled = True
                                Else
                                    _ListCombos(row).Enabled = False
                                    _ListCombos(row).Cursor = Cursors.No
                                End If
                                ' The style is switched to pick-only after the value was chosen.
                                _ListCombos(row).DropDownStyle = ComboBoxStyle.DropDownList
                                AddHandler _ListCombos(row).MouseHover, AddressOf Mouse_hover
                                _ListCombos(row).Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                                Panel1.Controls.Add(_ListCombos(row))
                            End If

                            '--------CHECK----
                        Else
                            ' Any field 6 value other than "DDOWN" gives a checkbox whose caption
                            ' is the raw ini value.
                            _CheckBox = New CheckBox ' checkbox
                            _CheckBox.Size = cellsize(2)
                            _CheckBox.Location = New Point(x, y)
                            _CheckBox.Text = _ini(row)(col)
                            ' Field 7 split at "#" lists the checked value first and the unchecked
                            ' value second, and anything else shows as indeterminate. With "1#0",
                            ' "1" is checked, "0" is unchecked and "" is indeterminate. When the
                            ' value does not equal the first entry, check(1) is read, so field 7
                            ' needs both entries.
                            Dim check = _schema(_SchemaLineMatch)(7).Split("#")
                            If _CheckBox.Text = check(0) Then
                                _CheckBox.CheckState = CheckState.Checked
                            ElseIf _CheckBox.Text = check(1) Then
                                _CheckBox.CheckState = CheckState.Unchecked
                            Else
                                _CheckBox.CheckState = CheckState.Indeterminate
                            End If

                            _CheckBox.Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            Panel1.Controls.Add(_CheckBox)
                            AddHandler _CheckBox.MouseHover, AddressOf Mouse_hover
                            ' Checkbox_Click handles clicks on the box.
                            AddHandler _CheckBox.Click, AddressOf Checkbox_Click


                        End If

                        ' --------------FILE----------
                    ElseIf _schema(_SchemaLineMatch)(5) = "FILE" Then
                        ' FILE cells use Enabled, not ReadOnly, for the field 4 editability.
                        _Textbox = New TextBox
                        _Textbox.Size = cellsize(2)
                        _Textbox.Location = New Point(x, y)

                        If col < _ini(row).Length Then
                            _Textbox.Text = (_ini(row)(col))
                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _Textbox.Enabled = True
                            Else
                                _Textbox.Enabled = False
                            End If
                            ' Field 6 set to "DIAG" makes the text read-only, so a file is set by
                            ' double-click (File_Click) and cleared by right-click
                            ' (FileDiag_RClick), as the tooltip says.
                            If (_schema(_SchemaLineMatch)(6) = "DIAG") Then 'Diag type file selector with free text

                                _Textbox.ReadOnly = True
                                _Textbox.Cursor = Cursors.Hand
                                TTDynamic.SetToolTip(_Textbox, "Double Click to choose file. Right Click to clear file...")

                                ' Field 7 set to "PIC" wires the picture preview: PicSwap on click
                                ' and text change, PicSwapClear on focus loss. Otherwise FileSwap
                                ' runs on click and text change, whatever field 8 holds.
                                If (_schema(_SchemaLineMatch)(7) = "PIC") Then 'pic preview

                                    AddHandler _Textbox.TextChanged, AddressOf PicSwap
                                    AddHandler _Textbox.Click, AddressOf PicSwap
                                    AddHandler _Textbox.LostFocus, AddressOf PicSwapClear
                                    _Textbox.ForeColor = Color.LightGray
                                    _Textbox.TextAlign = HorizontalAlignment.Center
                                Else
                                    If (_schema(_SchemaLineMatch)(8) = "CHECK") Then 'file check
                                        AddHandler _Textbox.Click, AddressOf FileSwap
                                        AddHandler _Textbox.TextChanged, AddressOf FileSwap
                                        _Textbox.ForeColor = Color.LightGray
                                        _Textbox.TextAlign = HorizontalAlignment.Center
                                    Else
                                        _Textbox.ForeColor = Color.LightGray
                                        _Textbox.TextAlign = HorizontalAlignment.Center
                                        AddHandler _Textbox.Click, AddressOf FileSwap
                                        AddHandler _Textbox.TextChanged, AddressOf FileSwap
                                    End If
                                End If

                                AddHandler _Textbox.DoubleClick, AddressOf File_Click
                                AddHandler _Textbox.MouseDown, AddressOf FileDiag_RClick 'handles right-click event for diag boxes
                            Else
                                ' Without DIAG the path is free text. PIC again wires the preview
                                ' handlers. Otherwise FileSwap runs on click, and also on every
                                ' text change only when field 8 is "CHECK".
                                _Textbox.ReadOnly = False
                                If (_schema(_SchemaLineMatch)(7) = "PIC") Then 'pic preview
                                    AddHandler _Textbox.TextChanged, AddressOf PicSwap
                                    AddHandler _Textbox.Click, AddressOf PicSwap
                                    AddHandler _Textbox.LostFocus, AddressOf PicSwapClear
                                    TTDynamic.SetToolTip(_Textbox, "Enter free text. Click to see picture details...")
                                Else
                                    TTDynamic.SetToolTip(_Textbox, "Enter free text. Click to see file details...")
                                    If (_schema(_SchemaLineMatch)(8) = "CHECK") Then 'file check
                                        AddHandler _Textbox.Click, AddressOf FileSwap
                                        AddHandler _Textbox.TextChanged, AddressOf FileSwap
                                    Else
                                        AddHandler _Textbox.Click, AddressOf FileSwap
                                    End If
                                End If


                            End If


                            _Textbox.Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch

                            AddHandler _Textbox.MouseHover, AddressOf Mouse_hover
                            ' FileSwap runs once when the window handle is created, and PicSwap too
                            ' for a PIC cell. The TextChanged hooks were added after the ini text
                            ' was set, so loading the value alone does not raise them.
                            AddHandler _Textbox.HandleCreated, AddressOf FileSwap
                            If _schema(_SchemaLineMatch)(7) = "PIC" Then AddHandler _Textbox.HandleCreated, AddressOf PicSwap
                            Panel1.Controls.Add(_Textbox)
                        End If


                        ' --------------FOLDER----------
                    ElseIf _schema(_SchemaLineMatch)(5) = "FOLDER" Then
                        ' FOLDER cells mirror FILE cells but use folder handlers. An editable
                        ' folder cell is both enabled and writable.
                        _Textbox = New TextBox
                        _Textbox.Size = cellsize(2)
                        _Textbox.Location = New Point(x, y)

                        If col < _ini(row).Length Then
                            _Textbox.Text = (_ini(row)(col))

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _Textbox.Enabled = True
                                _Textbox.ReadOnly = False
                            Else
                                _Textbox.Enabled = False
                            End If

                            ' Field 6 set to "DIAG" wires FolderSwap on click, Folder_Click on
                            ' double-click and FileDiag_RClick for right-click. The tooltip text
                            ' is shared with file cells.
                            If (_schema(_SchemaLineMatch)(6) = "DIAG") Then

                                TTDynamic.SetToolTip(_Textbox, "Double Click to choose file. Right Click to clear file...")
                                _Textbox.ReadOnly = False 'ini tag vs. gui tag
                                _Textbox.Cursor = Cursors.Hand
                                _Textbox.ForeColor = Color.LightGray
                                _Textbox.TextAlign = HorizontalAlignment.Center
                                AddHandler _Textbox.MouseClick, AddressOf FolderSwap
                                AddHandler _Textbox.DoubleClick, AddressOf Folder_Click
                                AddHandler _Textbox.MouseDown, AddressOf FileDiag_RClick
                            Else
                                ' Free-text folders run FolderSwap on click and on focus loss.
                                _Textbox.ReadOnly = False
                                AddHandler _Textbox.MouseClick, AddressOf FolderSwap
                                AddHandler _Textbox.LostFocus, AddressOf FolderSwap
                            End If

                            _Textbox.Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            AddHandler _Textbox.MouseHover, AddressOf Mouse_hover
                            ' Folder_store runs when the cell is entered, and FolderSwap runs once
                            ' when the handle is created.
                            AddHandler _Textbox.Enter, AddressOf Folder_store
                            AddHandler _Textbox.HandleCreated, AddressOf FolderSwap
                            Panel1.Controls.Add(_Textbox)
                        End If

                        ' --------------SYSCOL----------
                    ElseIf _schema(_SchemaLineMatch)(5) = "SYSCOL" Then
                        ' SYSCOL combos go into _Combos by row. Their entries come from field 6
                        ' split at ";" rather than "#", so "Red;Green;Blue" gives three.
                        ReDim Preserve _Combos(row)
                        _Combos(row) = New ComboBox
                        _Combos(row).Size = cellsize(2)


                        _Combos(row).Location = New Point(x, y)
                        If col < _ini(row).Length Then
                            _Combos(row).Items.AddRange(_schema(_SchemaLineMatch)(6).Split(";"))

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _Combos(row).Enabled = True

                            Else
                                _Combos(row).Enabled = False
                                _Combos(row).Cursor = Cursors.No
                                _Combos(row).BackColor = Color.FromName(_schema(0)(12))
                                _Combos(row).ForeColor = Color.FromName(_schema(0)(13))
                            End If

                            ' Field 13 is reapplied as the text colour whether the cell is
                            ' editable or not. The list is always sorted and stays editable.
                            _Combos(row).ForeColor = Color.FromName(_schema(0)(13))
                            _Combos(row).Sorted = True
                            _Combos(row).DropDownStyle = ComboBoxStyle.DropDown

                            _Combos(row).Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            ' Color_Populate runs only after _Combos(row) exists and is tagged,
                            ' since it is handed just the row index and the stored value. The box
                            ' text is set after that call.
                            Color_Populate(row, _ini(row)(col))
                            _Combos(row).Text = _ini(row)(col)
                            AddHandler _Combos(row).MouseHover, AddressOf Mouse_hover
                            ' The handlers are attached after the text is set, so the initial
                            ' value does not reach Color_swatch. Color_store runs on entry and
                            ' Color_Change_Check on focus loss.
                            AddHandler _Combos(row).SelectedValueChanged, AddressOf Color_swatch
                            AddHandler _Combos(row).Enter, AddressOf Color_store
                            AddHandler _Combos(row).LostFocus, AddressOf Color_Change_Check

                            _Combos(row).AutoCompleteMode = AutoCompleteMode.SuggestAppend
                            _Combos(row).AutoCompleteSource = AutoCompleteSource.ListItems
                            Panel1.Controls.Add(_Combos(row))
                        End If



                        '---------- FreeColours------
                    ElseIf _schema(_SchemaLineMatch)(5) = "FREECOL" Then
                        ' FREECOL boxes go into _fc by row.
                        ReDim Preserve _fc(row)
                        _fc(row) = New TextBox
                        _fc(row).Size = cellsize(2)


                        _fc(row).Location = New Point(x, y)
                        If col < _ini(row).Length Then
                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _fc(row).Enabled = True
                            Else
                                _fc(row).Enabled = False
                            End If


                            _fc(row).Text = _ini(row)(col)
                            ' Field 6 is the colour type, field 7 the format and field 8 the mask.
                            Dim colType = _schema(_SchemaLineMatch)(6)
                            Dim format = _schema(_SchemaLineMatch)(7)
                            Dim mask = _schema(_SchemaLineMatch)(8)

                            ' _ini(row)(1) is the same value as the box text, since col is 1. An
                            ' empty value keeps the default background.
                            If _ini(row)(1) <> "" Then
                                _fc(row).BackColor = ConvertFreeColText(_fc(row).Text, colType, mask, format)
                            End If
                            ' The text colour is derived from whichever background is in place,
                            ' computed or default.
                            _fc(row).ForeColor = GetContrastColor(_fc(row).BackColor)
                            _fc(row).Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            ' Double-click runs FreeCol_Select and focus loss runs FreeCol_Change.
                            AddHandler _fc(row).DoubleClick, AddressOf FreeCol_Select
                            AddHandler _fc(row).LostFocus, AddressOf FreeCol_Change
                            AddHandler _fc(row).MouseHover, AddressOf Mouse_hover
                            _fc(row).Cursor = Cursors.Hand
                            _fc(row).TextAlign = HorizontalAlignment.Center
                            Panel1.Controls.Add(_fc(row))
                        End If

                        '--------------DATEP------
                    ElseIf _schema(_SchemaLineMatch)(5) = "DATEP" Then
                        ' The date picker's check state follows field 6 being "CHECK".
                        _DatePicker = New DateTimePicker
                        _DatePicker.Size = cellsize(2)
                        _DatePicker.location = New Point(x, y)

                        If col < _ini(row).Length Then 'ini is short (missing results set if the case)

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _DatePicker.Enabled = True

                            Else
                                _DatePicker.Enabled = False
                            End If
                            If _schema(_SchemaLineMatch)(6) = "CHECK" Then
                                _DatePicker.Checked = True
                            Else
                                _DatePicker.Checked = False
                            End If

                            ' Field 7 picks SHORT, LONG, TIME or CUSTOM. CUSTOM takes its pattern
                            ' from field 8, such as "yyyy-MM-dd". Any other value keeps the
                            ' picker's default format.
                            If _schema(_SchemaLineMatch)(7) = "SHORT" Then
                                _DatePicker.Format = DateTimePickerFormat.Short
                            ElseIf _schema(_SchemaLineMatch)(7) = "LONG" Then
                                _DatePicker.Format = DateTimePickerFormat.Long
                            ElseIf _schema(_SchemaLineMatch)(7) = "TIME" Then
                                _DatePicker.Format = DateTimePickerFormat.Time
                            ElseIf _schema(_SchemaLineMatch)(7) = "CUSTOM" Then
                                _DatePicker.Format = DateTimePickerFormat.Custom
                                _DatePicker.CustomFormat = _schema(_SchemaLineMatch)(8)
                            End If
                            ' The text is parsed in the format chosen above.
                            _DatePicker.Text = _ini(row)(col)


                            _DatePicker.Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            AddHandler _DatePicker.MouseHover, AddressOf Mouse_hover
                            Panel1.Controls.Add(_DatePicker)
                        End If

                        '--------------DLIST------
                    ElseIf (_schema(_SchemaLineMatch)(5) = "DLIST") Then

                        ' DLIST cells are multi-line text boxes kept in _etb by row, with a
                        ' vertical scrollbar and drop enabled.
                        If col < _ini(row).Length Then
                            ReDim Preserve _etb(row)
                            _etb(row) = New TextBox

                            _etb(row).Size = cellsize(2)
                            _etb(row).Location = New Point(x, y)
                            _etb(row).Multiline = True
                            _etb(row).ScrollBars = ScrollBars.Vertical
                            _etb(row).AllowDrop = True
                            _etb(row).AutoCompleteMode = AutoCompleteMode.SuggestAppend

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _etb(row).ReadOnly = False
                            Else
                                _etb(row).ReadOnly = True
                                _etb(row).Cursor = Cursors.No
                                _etb(row).BackColor = Color.FromName(_schema(0)(12))
                                _etb(row).ForeColor = Color.FromName(_schema(0)(13))
                            End If
                            If col = 2 Then
                                _etb(row).Text = _SchemaLineMatch
                            End If
                            _etb(row).Text = _ini(row)(col)
                            _etb(row).Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            ' They share the description box's expand and collapse handlers. Here
                            ' text changes also trigger expansion, so typing enlarges the box.
                            AddHandler _etb(row).Click, AddressOf _MLIST_Expand_Textbox
                            AddHandler _etb(row).TextChanged, AddressOf _MLIST_Expand_Textbox
                            AddHandler _etb(row).LostFocus, AddressOf _MLIST_Collapse_Textbox
                            AddHandler _etb(row).MouseHover, AddressOf Mouse_hover
                            Panel1.Controls.Add(_etb(row))
                        End If

                        '--------------RTEXT------
                    ElseIf (_schema(_SchemaLineMatch)(5) = "RTEXT") Then

                        If col < _ini(row).Length Then
                            ' RTEXT cells are the rich-text counterpart, kept in _rtb by row. They
                            ' add word-wise selection and dragging of text within the box.
                            ReDim Preserve _rtb(row)
                            _rtb(row) = New RichTextBox

                            _rtb(row).Size = cellsize(2)
                            _rtb(row).Location = New Point(x, y)
                            _rtb(row).Multiline = True
                            _rtb(row).ScrollBars = RichTextBoxScrollBars.Vertical
                            _rtb(row).AllowDrop = True
                            _rtb(row).AutoWordSelection = True
                            _rtb(row).EnableAutoDragDrop = True

                            If _schema(_SchemaLineMatch)(4) = "EDIT" Then
                                _rtb(row).ReadOnly = False
                            Else
                                _rtb(row).ReadOnly = True
                                _rtb(row).Cursor = Cursors.No
                                _rtb(row).BackColor = Color.FromName(_schema(0)(12))
                                _rtb(row).ForeColor = Color.FromName(_schema(0)(13))
                            End If
                            If col = 2 Then
                                _rtb(row).Text = _SchemaLineMatch
                            End If
                            _rtb(row).Text = _ini(row)(col)
                            _rtb(row).Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            AddHandler _rtb(row).Click, AddressOf _MLIST_Expand_Textbox
                            AddHandler _rtb(row).TextChanged, AddressOf _MLIST_Expand_Textbox
                            AddHandler _rtb(row).LostFocus, AddressOf _MLIST_Collapse_Textbox
                            AddHandler _rtb(row).MouseHover, AddressOf Mouse_hover
                            Panel1.Controls.Add(_rtb(row))
                        End If


                    Else '------------FREE----
                        ' Any type string not handled above, including an empty field 5, gets a
                        ' plain editable box with a BurlyWood background. Field 4 is ignored here.
                        If col < _ini(row).Length Then 'ini is short (missing results set if the case)
                            _Textbox = New TextBox
                            _Textbox.Size = cellsize(2)

                            _Textbox.Location = New Point(x, y)
                            _Textbox.Enabled = True
                            _Textbox.BackColor = Color.BurlyWood 'unknown this should be reported to the user
                            _Textbox.Text = _ini(row)(col)
                            _Textbox.Tag = "Cell," & col & "," & row & "," & _SchemaLineMatch
                            AddHandler _Textbox.MouseHover, AddressOf Mouse_hover
                            Panel1.Controls.Add(_Textbox)
                        End If
                    End If


                End If

            Next
            ' The bar advances once per ini row.
            Form2.ProgBar.Value = row
        Next

        'Build the key list for navigation
        Create_Key_List()
        ' Create_Key_List has just rebuilt _KeyList, which the binding below reads. The key search
        ' position starts again at 1.
        _LastFindKey = 1
        ' The handler is detached while the data source is replaced, because rebinding moves the
        ' selection and would otherwise call SecKeyJump during setup. Detaching before attaching
        ' also keeps exactly one subscription when the table is redrawn.
        RemoveHandler _CntKeyJump.SelectedIndexChanged, AddressOf SecKeyJump
        _CntKeyJump.Size = New Size(200, 20)
        ' The key jump list sits at y 315, just below the section jump list at y 290 on Panel2.
        _CntKeyJump.Location = New Point(5, 315)
        _CntKeyJump.Name = "_CntKeyJump"
        _CntKeyJump.DisplayMember = "Key"
        _CntKeyJump.ValueMember = "Value"
        ' The combo binds to a list copy of _KeyList. Each entry's Key is displayed and its Value
        ' is returned as the selected value.
        _CntKeyJump.DataSource = New BindingSource(_KeyList.ToList(), Nothing)
        _CntKeyJump.DropDownStyle = ComboBoxStyle.DropDown
        _CntKeyJump.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        _CntKeyJump.AutoCompleteSource = AutoCompleteSource.ListItems
        AddHandler _CntKeyJump.SelectedIndexChanged, AddressOf SecKeyJump
        Panel2.Controls.Add(_CntKeyJump)

        'build the sec list for navigation
        Create_Sec_List()
        ' The section list is rebound the same way, after Create_Sec_List refills _SecList, and
        ' its search position is reset to 1.
        _LastFindSecKey = 1
        _LastFindSecKey = 1
        ' As with the key list, SecSelJump is detached so binding does not fire it, then attached
        ' once.
        RemoveHandler _CntSecJump.SelectedIndexChanged, AddressOf SecSelJump
        _CntSecJump.Size = New Size(200, 20)
        _CntSecJump.Location = New Point(5, 290)
        _CntSecJump.Name = "_CntSecJump"
        _CntSecJump.DisplayMember = "Key"
        _CntSecJump.ValueMember = "Value"
        _CntSecJump.DataSource = New BindingSource(_SecList.ToList(), Nothing)
        _CntSecJump.DropDownStyle = ComboBoxStyle.DropDown
        _CntSecJump.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        _CntSecJump.AutoCompleteSource = AutoCompleteSource.ListItems
        AddHandler _CntSecJump.SelectedIndexChanged, AddressOf SecSelJump
        Panel2.Controls.Add(_CntSecJump)

        ' Restores the normal cursor now that every control is on the panels.
        Me.Cursor = Cursors.Arrow

    End Sub



End Class
