' Loads an INI file into a jagged array of key/value rows, reads an optional .ire schema whose
' "|"-separated lines describe each key, and builds the editing window: a scrolling table panel
' plus a right-hand column of help, picture, progress and command buttons. Form1_Load parses the
' command line, then Open_Ini loads in a fixed order: file paths, INI rows, schema, per-type value
' adjustments, controls, the table, and an optional section jump. The INI rows (_ini) and schema
' rows (_schema) are public state shared with the rest of the form. Form2 acts as a progress
' window during loading and is closed once the table is drawn.
Imports System.IO
Imports System.Drawing.Printing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Top-left point of the table inside Panel1, set to (25, 75) in Open_Ini.
    ''' </summary>
    Private tableBase As Point
    Const SQSIZE As Integer = 2
    Private _inifile As String
    Private _irefile As String
    Private _inifileout As String
    Private _cmdSecJump As String
    Private _cmdbackup As Boolean
    Private _cmd1LineMode As Boolean
    Private _cmdhelp As Boolean
    Private _cmdSecOnly As Boolean
    Private _cmdCPWB As Boolean
    Private _SecEdit As Boolean
    Private _irtfile As String
    Private _irsfile As String

    Private _ListCombos() As ComboBox ' LIST and BOOL drop-downs
    Private _NumBoxes() As TextBox ' NUM boxes
    Private _fc() As TextBox ' FREECOL boxes
    Private _fccol() As Color
    Private _fcDiag As ColorDialog
    Public _RowButtons() As Button ' row select buttons
    Public _etb() As TextBox ' DLIST boxes
    Public _rtb() As RichTextBox ' RICHTEXT
    Private _CheckBox As CheckBox ' BOOL check box

    Private x As Integer
    Private y As Integer
    Private TTDynamic As ToolTip
    Dim _ButtInsRow As Button
    Dim _ButtDel As Button
    Dim _ButtCopy As Button
    Dim _ButtRUp As Button
    Dim _ButtRDown As Button
    Dim _ButtSave As Button
    Dim _ButtSaveAs As Button
    Dim _ButtRefr As Button
    Dim _ButtNoteP As Button
    Dim helptext As RichTextBox
    Dim picbox As PictureBox
    Dim picboxinfo As RichTextBox
    Dim groupboxdecor As GroupBox
    Dim count As Integer
    Dim _SchemaLineMatch As Integer

    Dim Panel1 As Panel
    Dim Panel2 As Panel

    Dim _BlankIniLineHandler As String
    Dim _NoEqualsIniAdjunct As String
    Dim _SectionCol2 As String

    ''' <summary>
    ''' Declared without a type, so these hold Object; Open_Ini stores the settings row text and the
    ''' fallback row text in them.
    ''' </summary>
    Private _SchemaDefaultSetup
    Private _SchemaDefault
    Private _ColorStore As String
    Private _FolderStore As String

    ''' <summary>
    ''' Raw lines of the .ini file as read by Ini_to_Vars, one entry per line, blanks and comments
    ''' included.
    ''' </summary>
    Public IniLines() As String 'Whole .ini file in memory
    ''' <summary>
    ''' One row per loaded INI line, split on "=": element 0 is the key, section header or whole
    ''' line, and element 1 is the value. Rows are padded so element 1 always exists, and a value
    ''' containing "=" spills into further elements.
    ''' </summary>
    Public _ini()() As String 'Whole .ini in memory
    Public _iniwidth As Integer 'no. cols in _ini .ini file in memory
    Public _FinalIniLength As Integer

    ''' <summary>
    ''' Raw .ire lines kept from load; Ire_DLIST_update searches them to find which file line a
    ''' schema row came from.
    ''' </summary>
    Public Lines() As String 'whole .ire file in memory
    ''' <summary>
    ''' Schema rows split on "|", each with at least six fields, and the fallback row is always
    ''' last.
    ''' </summary>
    Public _schema()() As String
    Public _irs As List(Of KeyValuePair(Of String, String))
    Public irtFilename As String
    Public _irtVars As Dictionary(Of String, String)
    Public _secSchema As String


    Public _ButtMakeIRE As Button

    Public cellsize() As Size
    Public buttsize() As Size
    Private smallbutt As Size
    Public selbuttonsize As Size
    Public _DefFont As Font

    Public Get_Ctrl_Ret As String 'for the getcontrol function


    Public _CntSecJump As ComboBox
    Public _CntKeyJump As ComboBox
    Public _LastFindSecKey As Integer
    Public _LastFindKey As Integer
    ''' <summary>
    ''' Maps display text such as "[Main] (12)" to its _ini row index; the row number in the text
    ''' keeps repeated section names distinct as dictionary keys.
    ''' </summary>
    Public _SecList As Dictionary(Of String, Integer)
    Public _KeyList As Dictionary(Of String, Integer)


    Public _ProgBar As ProgressBar

    Dim _DarkColors As String
    Dim _DarkColsArray() As String
    Dim _DarkColorsList As List(Of String)

    ''' <summary>
    ''' Index of the selected table row; -1, set in Open_Ini, means none.
    ''' </summary>
    Dim _SelRow As Integer
    Dim _SelCopyColor As Color
    Dim _SelColor As Color
    Dim _SelNone As Color
    Dim _SelCopyList As List(Of Integer)

    Dim _updatetext As Label

    Dim _LastFolder As String

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only when called from Dispose rather than a finalizer, and
            ' the base form is disposed even if that throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Form2 is shown first because Ini_to_Vars and Ire_to_Vars write their status text and
        ' progress into it.
        Form2.Show()
        ParseCmdParams()
        ' With -h the usage text is shown and End stops the process before any file is read.
        If _cmdhelp Then
            MsgBox("IniRedit.exe [FILE.ini] [switches]" & vbLf &
                   "FILE.ini or -f FILE: the ini file to open" & vbLf &
                   "-d FILE: save to this file instead" & vbLf &
                   "-i FILE: the schema (.ire) to use" & vbLf &
                   "-s SECTION: start at this section" & vbLf &
                   "-so: with -s, load only that section" & vbLf &
                   "-b yes/no: back the ini up into backupini before editing" & vbLf &
                   "-l: one-column mode for lists" & vbLf &
                   "-w: Save writes the file and closes IniRedit" & vbLf &
                   "-h: this help", MsgBoxStyle.OkOnly, "IniRedit")
            End
        End If
        Open_Ini()
        Form2.Close()
    End Sub

    ''' <summary>
    ''' Everything the start does once the command line is read: loads the ini and its schema (or the
    ''' default schema), builds the panels and buttons, and draws the table.
    ''' </summary>
    Private Sub Open_Ini()
        Default_file_locations()
        ' With -l the single-column check is skipped.
        If Not _cmd1LineMode Then CheckForSingleColumn()
        ' INI rows are read before the schema, and Ini_Adjusts below needs both.
        Ini_to_Vars()
        ' Settings row: title, header texts, section, header, locked key, locked value and comment
        ' colours, no logo path (19), no description (31).
        _SchemaDefaultSetup = "IniRedit|Key|Value|SteelBlue|White|||LightSteelBlue|Black||LightGray|Black|LightGray|Black|Honeydew|DarkGreen||||" & New String("|"c, 12)
        ' Fallback row for keys that no schema line names; it must be set before Ire_to_Vars,
        ' which appends it as the last schema row.
        _SchemaDefault = "[*]|No schema line names this key.|EDIT||EDIT|TEXT||||"
        ' In VB a Nothing string compares equal to "", so an empty path also takes the default
        ' schema, which has two rows: settings, then fallback.
        If _irefile <> Nothing Then
            Ire_to_Vars()
        Else
            _schema = {_SchemaDefaultSetup.Split("|"c), _SchemaDefault.Split("|"c)}
        End If
        ' DLIST and RTEXT values are converted to multi-line form here, before any control shows
        ' them.
        Ini_Adjusts()

        Me.Icon = My.Resources.Pencilx64
        ' Panel1 scrolls and holds the table cells; Panel2 is the fixed right-hand column.
        Panel1 = New Panel With {.Location = New Point(5, 5), .Size = New Size(650, 565), .AutoScroll = True}
        Panel2 = New Panel With {.Location = New Point(660, 5), .Size = New Size(210, 565)}
        Me.Controls.AddRange({Panel1, Panel2})
        helptext = New RichTextBox With {.Location = New Point(5, 170), .Size = New Size(200, 115), .ReadOnly = True}
        picbox = New PictureBox With {.Location = New Point(5, 345), .Size = New Size(200, 100), .BackgroundImageLayout = ImageLayout.Zoom}
        picboxinfo = New RichTextBox With {.Location = New Point(5, 450), .Size = New Size(200, 85), .ReadOnly = True}
        _ProgBar = New ProgressBar With {.Location = New Point(5, 540), .Size = New Size(200, 15)}
        Panel2.Controls.AddRange({helptext, picbox, picboxinfo, _ProgBar})
        TTDynamic = New ToolTip
        _CntSecJump = New ComboBox
        _CntKeyJump = New ComboBox
        _SecList = New Dictionary(Of String, Integer)
        _KeyList = New Dictionary(Of String, Integer)
        _SelCopyList = New List(Of Integer)
        _irtVars = New Dictionary(Of String, String)
        _DarkColors = "Black;Blue;Brown;DarkBlue;DarkGreen;DarkMagenta;DarkOliveGreen;DarkRed;DarkSlateBlue;DarkSlateGray;DarkViolet;DimGray;Firebrick;Green;Indigo;Maroon;MediumBlue;MidnightBlue;Navy;Purple;SaddleBrown;Teal"
        _DarkColsArray = _DarkColors.Split(";"c)
        _DarkColorsList = New List(Of String)(_DarkColsArray)
        ' ReDim to 2 gives indices 0 to 2; only 1 and 2 are filled, so index 0 stays an empty
        ' size.
        ReDim cellsize(2)
        cellsize(1) = New Size(200, 20)
        cellsize(2) = New Size(390, 20)
        selbuttonsize = New Size(15, 20)
        tableBase = New Point(25, 75)
        _SelRow = -1
        _SelNone = Color.LightGray
        _SelColor = Color.Blue
        _SelCopyColor = Color.Orange
        _BlankIniLineHandler = "="
        _NoEqualsIniAdjunct = "="
        _SectionCol2 = "="

        ' Buttons sit in two columns at x 5 and 105, each row 27 pixels below the one before.
        _ButtInsRow = Add_Button("Insert Rows", Nothing, 5, 5, AddressOf Insert_Row)
        _ButtDel = Add_Button("Delete Rows", Nothing, 105, 5, AddressOf Delete_Rows)
        _ButtCopy = Add_Button("Copy Rows", Nothing, 5, 32, AddressOf Copy_Rows)
        _ButtRefr = Add_Button("Refresh", My.Resources.refresh, 105, 32, AddressOf Refresh_Table)
        _ButtRUp = Add_Button("Row Up", My.Resources.row_up, 5, 59, AddressOf Move_Row_Up)
        _ButtRDown = Add_Button("Row Down", My.Resources.row_down, 105, 59, AddressOf Move_Row_Down)
        ' The If operator needs a typed operand and a bare AddressOf has none, so one branch is
        ' wrapped in New EventHandler; with -w, Save runs Save_Ini_CPWB.
        _ButtSave = Add_Button("Save", Nothing, 5, 86, If(_cmdCPWB, New EventHandler(AddressOf Save_Ini_CPWB), AddressOf Save_Ini))
        _ButtSaveAs = Add_Button("Save As", Nothing, 105, 86, AddressOf Save_As)
        _ButtMakeIRE = Add_Button("Make IRE", Nothing, 5, 113, AddressOf Make_IRE)
        ' Opens the output path, not the input path; the added quotes keep a path with spaces as
        ' one argument.
        _ButtNoteP = Add_Button("Notepad", My.Resources.Notepad, 105, 113, Sub() Process.Start("notepad.exe", """" & _inifileout & """"))
        Add_Button("Exit", My.Resources._exit, 5, 140, AddressOf Exit_App)

        Draw_Table()
        If _cmdSecJump <> "" Then
            ' Picked as from the list, so SecSelJump marks and focuses the section's row.
            _CntSecJump.SelectedIndex = -1
            ' FindString matches by prefix, so "[Main] (" finds the first "[Main] (n)" item; with
            ' no match it returns -1 and nothing is selected. Resetting to -1 first makes the
            ' assignment a real change even when that item was already selected.
            _CntSecJump.SelectedIndex = _CntSecJump.FindString("[" & _cmdSecJump & "] (")
        End If
    End Sub

    ''' <summary>
    ''' Makes a 95 by 25 button on Panel2 at the given point, image before text, and wires the
    ''' handler to Click; the button is returned so callers can keep it.
    ''' </summary>
    Private Function Add_Button(text As String, img As Image, x As Integer, y As Integer, handler As EventHandler) As Button
        Dim butt As New Button With {.Text = text, .Image = img, .Location = New Point(x, y), .Size = New Size(95, 25),
                                     .TextImageRelation = TextImageRelation.ImageBeforeText}
        AddHandler butt.Click, handler
        Panel2.Controls.Add(butt)
        Return butt
    End Function

    ''' <summary>
    ''' Fills _ini from _inifile with every line, or, with -so, only the header and body of the
    ''' section named by -s.
    ''' </summary>
    Public Sub Ini_to_Vars()
        Dim QuestionRow As Boolean = False

        IniLines = File.ReadAllLines(_inifile)

        Form2.UpdateText.Text = "Loading file into memory..."
        Form2.ProgBar.Minimum = 0
        Form2.ProgBar.Maximum = IniLines.Length - 1
        Form2.Refresh()

        For i As Integer = 0 To IniLines.Length - 1
            ' Section-only mode makes row 0 the header with an empty value, and the following rows
            ' are the lines after it up to, but not including, the next line starting with "[".
            ' Example: lines "[A]", "x=1", "[B]" with -s A give {"[A]",""} and {"x","1"}. If no
            ' line equals the header, _ini is left unfilled.
            If _cmdSecOnly = True Then 'Part of specific section load function
                If IniLines(i) = "[" & _cmdSecJump & "]" Then
                    ReDim Preserve _ini(0) 'INIT ROW 0
                    _ini(0) = IniLines(i).Split(New [Char]() {"="c})
                    ReDim Preserve _ini(0)(1)
                    _ini(0)(1) = ""
                    For j As Integer = 1 To (IniLines.Length - 1) - i
                        If Strings.Left(IniLines(i + j), 1) = "[" Then 'Detects next section
                            Exit Sub
                        Else
                            ReDim Preserve _ini(j)
                            _ini(j) = IniLines(i + j).Split(New [Char]() {"="c})
                            ' A line with no "=", such as a blank line or a comment, splits to one
                            ' element and is padded with an empty value.
                            If _ini(j).Length = 1 Then
                                ReDim Preserve _ini(j)(1)
                                _ini(j)(1) = ""
                            End If

                        End If
                    Next j
                End If
            Else 'NON SPECIFIC SECTION LOAD FUNCTION

                ' ReDim Preserve grows the array by one row per line, starting from Nothing on the
                ' first pass.
                ReDim Preserve _ini(i)
                _ini(i) = IniLines(i).Split(New [Char]() {"="c})

                If _ini(i).Length = 1 Then
                    ReDim Preserve _ini(i)(1)
                    _ini(i)(1) = ""
                End If

            End If 'OF SECTION ONLY CHECK
            Form2.ProgBar.Value = i

        Next

        FileClose()
    End Sub
    ''' <summary>
    ''' Builds _schema from the .ire file, keeping the remaining lines in file order and putting the
    ''' fallback _SchemaDefault row in the slot left open at the end.
    ''' </summary>
    Public Sub Ire_to_Vars()

        Lines = File.ReadAllLines(_irefile)

        Form2.UpdateText.Text = "Loading IRE file into memory..."

        Form2.ProgBar.Minimum = 0
        Form2.ProgBar.Maximum = Lines.Length - 1
        Form2.Refresh()

        ReDim _schema(0)
        Dim scont As Integer = 0

        For i As Integer = 0 To Lines.Length - 1
            If Strings.Left(Lines(i), 1) <> ";" And Strings.Left(Lines(i), 1) <> "#" And Strings.Left(Lines(i), 1) <> "" And Strings.Left(Lines(i), 1) <> "[" Then
                _schema(scont) = Lines(i).Split(New [Char]() {"|"c})

                ' Fewer than five fields stops the program; the reported line number counts from
                ' 0.
                If _schema(scont).Length < 5 Then
                    MsgBox("Error in your IRE file. Number of element properties is less than 5. Error on line: " & i & vbLf & "Line reads: " & vbLf & Lines(i) & vbLf & "Please ammend file then restart. Quitting.")
                    End
                End If
                ' A line of exactly five gets an empty type (field 5), drawn as an unknown type.
                If _schema(scont).Length = 5 Then ReDim Preserve _schema(scont)(5)
                scont = scont + 1
                ' The array is kept one longer than the rows stored, so the open slot is ready for
                ' the next line or the fallback. Example: three accepted lines give rows 0 to 2
                ' from the file and row 3 as the fallback.
                ReDim Preserve _schema(scont)
            End If
            Form2.ProgBar.Value = i
        Next
        _schema(scont) = _SchemaDefault.Split("|"c)
    End Sub

    ''' <summary>
    ''' This re-reads the .ire file from disk and rewrites the line that schema row schline was read
    ''' from; comment, section and blank lines make the two numbers differ. The stored line loses
    ''' its last character, the delimiter, and gets delim appended. When field 6 is empty and the
    ''' line is not the 8-field form that ends in the "|" delimiter, delim is appended to it whole.
    ''' </summary>
    Private Sub Ire_DLIST_update(ByVal schline As Integer, ByVal delim As String)
        ' Lines and _schema are not updated here, so a second call rebuilds from the same
        ' load-time text and replaces the earlier suffix. Example: "Col|h|EDIT||EDIT|DLIST|;" with
        ' delim ":" becomes "Col|h|EDIT||EDIT|DLIST|:".
        Dim fileline As Integer = Array.IndexOf(Lines, String.Join("|", _schema(schline)))
        Dim dval As String = Lines(fileline)
        If _schema(schline)(6) <> "" Or _schema(schline).Length = 8 Then
            dval = dval.Remove(dval.Length - 1, 1)
        End If
        dval = dval & delim
        Dim tmpline() As String
        ' The index found in the in-memory copy is applied to the current disk file, so this
        ' relies on the file's lines not having moved since load.
        tmpline = File.ReadAllLines(_irefile)
        tmpline(fileline) = dval
        File.WriteAllLines(_irefile, tmpline)
    End Sub


    ''' <summary>
    ''' For each row after row 0, finds the schema line whose field 0 equals the key. The scan does
    ''' not stop early, so a later schema line with the same name wins, and no match leaves the
    ''' fallback index; such rows keep their value unchanged.
    ''' </summary>
    Private Sub Ini_Adjusts()
        Dim adjunct As String = "$"
        For i As Integer = 1 To _ini.Length - 1
            _SchemaLineMatch = _schema.Length - 1
            For m As Integer = 0 To _schema.Length - 1
                If _ini(i)(0) = _schema(m)(0) Then
                    _SchemaLineMatch = m
                End If
            Next
            If _SchemaLineMatch <> _schema.Length - 1 Then
                If _schema(_SchemaLineMatch)(5) = "DLIST" Then 'ELEMENT SPECIFIC ADJUST
                    Dim tmpst As String
                    ' An empty field 6 is read as "|" too, as the "||" that ends an 8-field line is.
                    If _schema(_SchemaLineMatch).Length = 8 Or _schema(_SchemaLineMatch)(6) = "" Then
                        adjunct = "|"
                    Else
                        adjunct = _schema(_SchemaLineMatch)(6)
                    End If
                    ' Example with "|": "a|b|c" becomes "|a" & vbNewLine & "b" & vbNewLine & "c",
                    ' with the delimiter put in front of the whole value.
                    tmpst = _ini(i)(1).Replace(adjunct, vbNewLine)
                    _ini(i)(1) = adjunct & tmpst
                ElseIf _schema(_SchemaLineMatch)(5) = "RTEXT" Then 'ELEMENT SPECIFIC ADJUST
                    ' Field 6 is the RTEXT delimiter, and each occurrence becomes a line feed; for
                    ' example "one~two" with "~" becomes two lines. The Catch covers a schema line
                    ' too short to have field 6, and String.Replace's error on an empty delimiter.
                    Try
                        adjunct = _schema(_SchemaLineMatch)(6)
                        Dim tmpst As String = _ini(i)(1).Replace(adjunct, vbLf)
                        _ini(i)(1) = tmpst
                    Catch
                        MsgBox("There's a problem with the IRE file concerning any RTEXT fields. Possibly delimiter absent. Continuing to app, but there may be problems. Check IRE line: " & i)
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds _SecList from _ini, listing each row whose key starts with "[" as "key (row)".
    ''' </summary>
    Private Sub Create_Sec_List()
        _LastFindSecKey = 1
        _SecList.Clear()
        Form2.UpdateText.Text = "Creating Section List..."
        Form2.ProgBar.Minimum = 0
        Form2.ProgBar.Maximum = _ini.Length - 1
        Form2.Refresh()
        For i As Integer = 0 To _ini.Length - 1
            If Strings.Left(_ini(i)(0), 1) = "[" Then
                ' A row index appears only once, so the suffix makes every key unique and Add
                ' cannot meet a duplicate; Open_Ini's section jump searches for this format.
                _SecList.Add(_ini(i)(0) & " (" & i & ")", i)
            End If
            Form2.ProgBar.Value = i
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds _KeyList from the table cells on Panel1 rather than from _ini, so it reflects the
    ''' controls as drawn.
    ''' </summary>
    Private Sub Create_Key_List()
        _LastFindKey = 1
        _KeyList.Clear()
        Dim rowindex As Integer = 0
        Dim m
        Dim limit
        Form2.UpdateText.Text = "Creating Key List...(" & _ini.Length - 1 & " rows)"
        Form2.ProgBar.Minimum = 0
        Form2.ProgBar.Maximum = _ini.Length - 1
        Form2.Refresh()
        ' Cells are tagged "Cell,column,row,schema line". Only column 0 cells (limit 0) that are not
        ' comments are listed.
        For Each ctrl As Object In Panel1.Controls
            ' ctrl, m and limit are untyped, so Tag, Text and the comparisons are resolved late,
            ' at run time.
            m = Split(ctrl.Tag, ",")
            If m(0) = "Cell" And ctrl.text <> "" Then
                limit = Integer.Parse(m(1))
                rowindex = Integer.Parse(m(2))
                If limit = 0 And Strings.Left(ctrl.text, 1) <> ";" And limit = 0 And Strings.Left(ctrl.text, 1) <> "#" Then
                    If limit = 0 And Strings.Left(ctrl.text, 1) <> "[" Then
                        Console.WriteLine("row,text: " & rowindex & " , " & ctrl.text)
                        Try
                            ' Keys get four leading spaces, which sets them apart from section
                            ' headers, added without indentation below.
                            _KeyList.Add("    " & ctrl.Text & " (" & rowindex & ")", rowindex)
                        Catch ex As ArgumentException
                            MsgBox("Dupe Keys in keylist")
                        End Try
                    ElseIf limit = 0 And Strings.Left(ctrl.text, 1) = "[" Then
                        Try
                            _KeyList.Add("" & ctrl.text & " (" & rowindex & ")", rowindex)
                        Catch ex As ArgumentException
                            MsgBox("Dupe Secions in keylist")
                        End Try
                    End If
                End If
            End If
            ' The bar shows the row of the most recent cell read; controls without a Cell tag
            ' leave it at the previous value.
            Form2.ProgBar.Value = rowindex
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Form1
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(917, 576)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub


End Class
