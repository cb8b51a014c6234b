Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores the height used while collapsed: 40 for the "inidesc" box, 20 for every other box.
    ''' </summary>
    Private Sub _MLIST_Collapse_Textbox(sender As Object, e As EventArgs)
        If sender.name = "inidesc" Then
            sender.height = 40
        Else
            sender.height = 20
        End If

        sender.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Grows the box to fit its wrapped text plus 10 pixels, capped at 200, and never shrinks it;
    ''' for example, a measured height of 57.3 becomes 67.
    ''' </summary>
    Private Sub _MLIST_Expand_Textbox(sender As Object, e As EventArgs)
        ' Set textbox to total height of contents, up to full size of page
        Dim Charcount, tmpHeight As Integer
        Dim tmpGraphics As Graphics

        tmpGraphics = sender.CreateGraphics()
        tmpHeight = 200

        ' Assigning the measured Single to an Integer rounds it, and the text is wrapped at the
        ' box's current width.
        Charcount = tmpGraphics.MeasureString(sender.Text, sender.Font, sender.Width).Height + 10
        tmpGraphics.Dispose()

        If Charcount > 200 Then
            Charcount = 200
        End If

        If Charcount > sender.Height Then
            sender.Height = Charcount
        End If

        sender.BackColor = Color.FromArgb(255, 221, 221, 221)
    End Sub

    Private Sub SecKeyJump(sender As Object, e As EventArgs)
        ' Marks and focuses the target, then returns the previously found button to the unselected
        ' colour.
        If _CntKeyJump.SelectedItem Is Nothing = False Then
            _RowButtons(CInt(_CntKeyJump.SelectedValue)).BackColor = Color.Green
            _RowButtons(CInt(_CntKeyJump.SelectedValue)).Focus()
            Panel1.ScrollControlIntoView(_RowButtons(CInt(_CntKeyJump.SelectedValue)))
            _RowButtons(_LastFindSecKey).BackColor = _SelNone
            _LastFindSecKey = CInt(_CntKeyJump.SelectedValue)
        End If
    End Sub

    Private Sub SecSelJump(sender As Object, e As EventArgs)
        ' Jump to the selected section anchor
        If _CntSecJump.SelectedItem Is Nothing = False Then
            Try
                _RowButtons(CInt(_CntSecJump.SelectedValue)).BackColor = Color.Green
            Catch ex As System.InvalidCastException ' if encounters other selectable text.
                Exit Sub
            End Try

            _RowButtons(CInt(_CntSecJump.SelectedValue)).Focus()
            Panel1.ScrollControlIntoView(_RowButtons(CInt(_CntSecJump.SelectedValue)))
            _RowButtons(_LastFindSecKey).BackColor = _SelNone
            _LastFindSecKey = CInt(_CntSecJump.SelectedValue)

        End If
    End Sub


    ' BELOW FUNCTIONS HANDLE EDITS TO BODY MINILIST TEXTBOXES
    ' -------------------------------------------------------


    Private Sub RowCopySelect(sender As Object, e As MouseEventArgs)
        ' Mouse event requires mouse event args handler. mouse button test possible.
        ' button[0] = left mouse: single set
        ' button[1] = right mouse: copy selection

        Dim tmpint As Integer
        ' The row button's Tag holds its row index, which is also its position in _RowButtons.
        tmpint = CInt(sender.tag)

        If e.Button = MouseButtons.Left Then
            ' Left mouse
            ' Change grey to green
            If sender.backcolor = _SelNone Then
                ' _SelRow is -1 when no row is green; clearing the old one keeps at most one green
                ' row.
                If _SelRow <> -1 Then
                    _RowButtons(_SelRow).backcolor = _SelNone
                End If

                _SelRow = tmpint
                sender.backcolor = _SelColor

                ' Change green to grey
            ElseIf sender.backcolor = _SelColor Then
                _SelRow = -1
                sender.backcolor = _SelNone
                ' Change purple to grey
            ElseIf sender.backcolor = _SelCopyColor Then
                If _SelRow <> -1 Then
                    _RowButtons(_SelRow).backcolor = _SelNone
                End If

                _SelRow = tmpint
                sender.backcolor = _SelColor
                _SelCopyList.Remove(tmpint)
            Else
                sender.backcolor = _SelNone
            End If

        ElseIf e.Button = MouseButtons.Right Then
            ' Right mouse
            ' Change grey to purple
            If sender.backcolor = _SelNone Then
                ' Rows are added only from grey or green, so a row appears in the copy list at
                ' most once and one Remove clears it.
                _SelCopyList.Add(tmpint)
                sender.backcolor = _SelCopyColor

                ' Change purple to grey
            ElseIf sender.backcolor = _SelCopyColor Then
                _SelCopyList.Remove(tmpint)
                sender.backcolor = _SelNone

            ElseIf sender.backcolor = _SelColor Then
                ' A green row turned purple stops being the single selection.
                _SelRow = -1
                _SelCopyList.Add(tmpint)
                sender.backcolor = _SelCopyColor

                ' in all other cases, refresh to grey
            Else
                sender.backcolor = _SelNone
            End If
        End If

        Console.WriteLine("New select row: " & CStr(_SelRow) & vbNewLine &
                          "Row Copy List:")
        Dim i As Integer

        For Each i In _SelCopyList
            Console.WriteLine(i)
        Next
    End Sub

    Private Sub NumTest(sender As Object, e As EventArgs)
        Console.WriteLine(">>Integer test start. Cell:" & sender.tag)
        Console.WriteLine("Recieved:" & sender.text)
        ' Split the tag to determine row, schema index, etc.
        Dim _Info() As String = Split(sender.Tag, ",")
        ' NaN until a number is parsed, so that zero is checked like any other value.
        Dim tmpnum As Double = Double.NaN

        ' If we a non-numeric character, highlight, error message and exit.
        If Not IsNumeric(sender.text) Then
            Console.WriteLine("Field is not numeric. Highlight, prompt and return")
            sender.BackColor = Color.Red
            sender.forecolor = Color.White
            picboxinfo.Text = "You enetered a non-nuemric value in highlighted field. Please revise"
            Exit Sub
        End If

        ' if index is a floting point (number 6 on schema) convert to number. else - integer
        If _schema(_Info(3))(6) = "FLOAT" Then
            Dim result As Double

            If Double.TryParse(sender.text, result) Then ' get the integer
                Console.WriteLine("INT selected in schema. Entry IS a floating point.")
                tmpnum = Convert.ToDouble(sender.text)
                Console.WriteLine("Converted to floating point:" & CStr(tmpnum))

            Else     ' error message on unsucessful parse
                Console.WriteLine("Field is not a double. Highlight, prompt and return")
                sender.BackColor = Color.Red
                sender.forecolor = Color.White
                picboxinfo.Text = "This field requires a valid deimal number (double). Field highlighted. Please revise"
                Exit Sub
            End If
        Else
            Dim result As Integer

            ' This rejects text that IsNumeric accepted, such as "2.5", or whole numbers outside
            ' the Int32 range, so a non-FLOAT field only takes whole numbers.
            If Integer.TryParse(sender.text, result) Then ' get the integer
                Console.WriteLine("INT selected in schema. Entry IS an integer.")
                tmpnum = Double.Parse(sender.text)
                Console.WriteLine("Converted to integer:" & CStr(tmpnum))

            Else     ' error message on unsucessful parse
                Console.WriteLine("Field is not a double. Highlight, prompt and return")
                ' highlight, error message, exit.
                sender.BackColor = Color.Red
                sender.forecolor = Color.White
                picboxinfo.Text = "You must enter a valid integer (whole number) in this filed. Field highlighted. Please revise"
                Exit Sub

            End If
        End If

        ' Only a value that was never parsed returns here, before the min and max checks.
        If Double.IsNaN(tmpnum) Then
            Console.WriteLine("Numeric not set. returning.")
            Exit Sub
        End If

        ' CHECK FOR OUT OF RANGE VALUES
        ' -------------------------------
        ' MIN Check ( _schema(_Info(3) = row index (above) )
        If _schema(_Info(3)).Length > 8 Then
            If tmpnum < Double.Parse(_schema(_Info(3))(8)) Then
                Console.WriteLine("Error: Passed value is lower than Minimum in schema.")
                ' highlight, error message, exit.
                sender.BackColor = Color.Red
                sender.forecolor = Color.White
                picboxinfo.Text = "You entered a value which is lower than minimum specified in the .ire file (min=" & _
                    _schema(_Info(3))(8) & ") Field highlighted. Please revise"
                Exit Sub
            Else
                Console.WriteLine("Minimum specified. Enetered value over minimum.")
            End If
        Else
            Console.WriteLine("No minimum specified.")
        End If

        ' MAX Check ( _schema(_Info(3) = row index (above) )
        If _schema(_Info(3)).Length > 9 Then
            If tmpnum > Double.Parse(_schema(_Info(3))(9)) Then
                Console.WriteLine("Error: Passed value is higher than the maximum in schema.")
                ' highlight, error message, exit.
                sender.BackColor = Color.Red
                sender.forecolor = Color.White
                picboxinfo.Text = "You entered a value which is higher than the maximum specified in the .ire file (max=" & _
                    _schema(_Info(3))(9) & ") Field highlighted. Please revise"
                Exit Sub
            Else
                Console.WriteLine("Maximum specified. Enetered value below maximum.")
            End If
        Else
            Console.WriteLine("No maximum specified.")
        End If

        ' no warnings. return highlihts to default
        Console.WriteLine("No errors!")

        ' Only rows marked "EDIT" in schema field 4 get their colours returned to the default.
        If _schema(_Info(3))(4) = "EDIT" Then
            sender.BackColor = Color.Empty
            sender.forecolor = Color.Empty
        Else
            _Textbox.ReadOnly = True
            _Textbox.Cursor = Cursors.No
            _Textbox.BackColor = Color.FromName(_schema(0)(12))
            _Textbox.ForeColor = Color.FromName(_schema(0)(13))
        End If


        ' close enough - make sure that bottom messagebox is reset.
        picboxinfo.Text = ""
    End Sub

    Private Sub Color_Test(sender As Object, e As EventArgs)
        ' I/P: tag = row, colum, schema index, warning (use split to retrieve)
        Dim _Info() As String = Split(sender.Tag, ",")
        MsgBox("Row Clicked and Value:" & _Info(2))
        MsgBox("Row Clicked and Value:" & _Info(2) & (_Combos(CInt(_Info(2))).Tag))

    End Sub

    Private Sub Save_As(sender As Object, e As EventArgs)
        Dim _SaveDialogue As New SaveFileDialog()

        _SaveDialogue.Title = "Save As..."
        _SaveDialogue.Filter = "Ini Files (*.ini)|*.ini|Cfg Files (*.cfg)|*.cfg|Text Files (*.txt)|*.txt|All files (*.*)|*.*"
        _SaveDialogue.FilterIndex = 1
        ' The dialog opens in the folder of the current output file.
        _SaveDialogue.InitialDirectory = System.IO.Path.GetDirectoryName(_inifileout)
        ' With no overwrite prompt, picking an existing file replaces it without asking.
        _SaveDialogue.OverwritePrompt = False

        If _SaveDialogue.ShowDialog() = DialogResult.OK Then
            ' The new path is stored before saving, so this save and every later save go to the
            ' chosen file.
            _inifileout = _SaveDialogue.FileName
            Save_Ini(Nothing, EventArgs.Empty)
        End If

    End Sub

End Class
