' Reads the program's start-up input and builds an IRE schema file for the loaded ini.
' ParseCmdParams takes the ini path from the command line or a file dialog and sets the mode
' flags. Default_file_locations works from that _inifile: it fills in the default ire and output
' paths and can make a timestamped backup. Building an IRE takes three clicks on one button.
' Make_IRE loads a template .irt into _irtVars and gives each ini key a section-choice schema row,
' Make_IRS rebuilds _ini from those choices and loads the template's .ire schema, and MakeFinalIRE
' writes one pipe-joined line per section. Each step swaps the button's Click handlers to the next
' one, with Refresh_Table attached ahead of the later steps.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "Set Global Variables"

    Private txtSearch As TextBox

    Private _FilterArRef As ComboBox()

    Private _status As Label

    Private HiColor As Color

    Private _SingleColTextBox As TextBox()

#End Region
    Public Sub ParseCmdParams()
        ' An array to hold all the command parameters
        Dim CmdParams As String() = Environment.GetCommandLineArgs()
        Dim CmdValue As String = String.Empty
        Dim CmdFullArg As String = String.Empty
#Region "if a file is dragged onto the icon and IniRedit.exe is set as the default open program, IniRedit will be called with the file name as a param. IniRedit can also be used with switches."
        'the first CmdParams element is IniRedit.exe and any actual params/switches are the 2nd+ elements.
        If CmdParams.Length = 1 Then
            ' With no arguments the user must pick an ini file, and cancelling ends the whole
            ' process through End.
            Dim op As OpenFileDialog = New OpenFileDialog()
            op.Title = "Load ini file..."
            op.Filter = "Ini Files (*.ini)|*.ini|" & _
                            "Cfg Files (*.cfg)|*.cfg|" & _
                            "Text Files (*.txt)|*.txt|" & _
                            "All files (*.*)|*.*"
            op.FilterIndex = 1
            If op.ShowDialog() = DialogResult.OK Then
                _inifile = op.FileName
            Else
                MsgBox("No file selected. Closing IniRedit.")
                End
            End If
        End If
        'if first element (i.e. the 2nd since the 1st is it is the app location) is a file, then assume it is the ini file
        If CmdParams.Length > 1 AndAlso IO.File.Exists(CmdParams(1)) Then
            ' A bare existing file path in the first argument becomes the ini. A later -f switch
            ' still overrides it, because switches are read afterwards.
            _inifile = CmdParams(1)
        End If
#End Region
#Region "Now process the command switches"
        Dim i As Integer
        ' Values that follow switches are visited too, but they are passed over because only
        ' arguments starting with "-" are handled.
        For i = 1 To CmdParams.Length - 1
            If Strings.Left(CmdParams(i), 1) = "-" Then
                ' These four switches need a following value. The checks below end the program if
                ' the value is missing or is another switch, so the CmdParams(i + 1) reads below
                ' never run off the end.
                If CmdParams(i) = "-f" Or CmdParams(i) = "-d" Or _
                    CmdParams(i) = "-i" Or CmdParams(i) = "-s" Then
                    If i = CmdParams.Length - 1 Then
                        MsgBox("Switch expecting ensuing value is at end of parameters: " & _
                               CmdParams(i) & vbLf & "Quitting Application.")
                        End
                    ElseIf Strings.Left(CmdParams(i + 1), 1) = "-" Then
                        MsgBox("Switch expecting ensuing value actually followed by " & _
                               "another switch:" & vbLf & _
                               "[" & CmdParams(i) & "]" & _
                               " followed by " & _
                               "[" & CmdParams(i + 1) & "]" & _
                               vbLf & "Quitting Application.")
                        End
                    End If
                End If
                If CmdParams(i) = "-f" Then 'the ini file to load
                    If File_exists(CmdParams(i + 1)) Then
                        _inifile = CmdParams(i + 1)
                    Else
                        MsgBox("The ini file passed via the -f switch does not " & _
                               "exist:" & vbLf & CmdParams(i + 1))
                        End
                    End If
                ElseIf CmdParams(i) = "-d" Then ' the ini save as file location
                    ' Dir_exists tests the folder part of the path, so for -d a not-yet-existing
                    ' file name is accepted as long as its folder exists.
                    If Dir_exists(CmdParams(i + 1)) Then
                        _inifileout = CmdParams(i + 1)
                    Else
                        MsgBox("The ini ""save as"" file passed via the -d " & _
                               "switch does not exist:" & vbLf & CmdParams(i + 1))
                        End
                    End If
                ElseIf CmdParams(i) = "-i" Then ' the ini redit ire file
                    If File_exists(CmdParams(i + 1)) Then
                        _irefile = CmdParams(i + 1)
                    Else
                        MsgBox("The ire file passed via the -i switch does not " & _
                               "exist:" & vbLf & CmdParams(i + 1) & vbLf & _
                               "Starting without one...")
                    End If
                ElseIf CmdParams(i) = "-s" Then 'jump to the following Section of the ini
                    ' This searches whichever _inifile is set when -s is reached, so the ini must
                    ' already come from the first argument or an earlier -f.
                    If Sec_exists(_inifile, "[" & CmdParams(i + 1) & "]") Then
                        _cmdSecJump = CmdParams(i + 1)
                    Else
                        MsgBox("The Section name to jump to does not exist in " & _
                               "the ini file:" & vbLf & CmdParams(i + 1) & vbLf & _
                               "Starting without one...")
                    End If
                ElseIf CmdParams(i) = "-b" Then
                    ' Only the exact value "no" turns backups off; any other value, or none when -b
                    ' is last, turns them on.
                    If i < CmdParams.Length - 1 AndAlso CmdParams(i + 1) = "no" Then
                        _cmdbackup = False
                    Else
                        _cmdbackup = True
                    End If
                ElseIf CmdParams(i) = "-l" Then
                    _cmd1LineMode = True
                ElseIf CmdParams(i) = "-h" Then
                    _cmdhelp = True
                ElseIf CmdParams(i) = "-w" Then
                    _cmdCPWB = True
                ElseIf CmdParams(i) = "-so" Then
                    ' -so depends on an earlier -s in the argument list, because _cmdSecJump is
                    ' only filled when that switch has already been processed.
                    If _cmdSecJump = "" Then
                        MsgBox("You have specified the ""Load Section Only"" " & _
                               "via the -so switch, but specified no Section " & _
                               "to load via the -s Section Name parameter. Quitting...")
                        End
                    End If
                    _cmdSecOnly = True
                End If
            End If
        Next
#End Region
    End Sub
    Public Sub Default_file_locations()
        Dim inifilename As String = IO.Path.GetFileNameWithoutExtension(_inifile)
        Dim inifilepath As String = IO.Path.GetDirectoryName(_inifile)
        ' If no -i file was given, a .ire file with the ini's base name in the ini's folder is
        ' picked up automatically.
        If _irefile = Nothing AndAlso File_exists(inifilepath & "\" & inifilename & ".ire") Then
            _irefile = inifilepath & "\" & inifilename & ".ire"
        End If
        If _inifileout = Nothing Then
            ' Without -d, saving writes back over the source ini.
            _inifileout = _inifile
        End If
        If _cmdbackup = True Then
            ' Dir_exists drops the trailing part of the path, so passing "...\backupini\" tests
            ' the backupini folder itself.
            If Not Dir_exists(inifilepath & "\backupini\") Then
                My.Computer.FileSystem.CreateDirectory(inifilepath & "\backupini")
                MsgBox("folder created")
            End If
            ' The backup is named like name(dd-MM-yyyy_HH-mm-ss).ini, so each run within a
            ' different second gets its own copy.
            Dim savestr As String = inifilepath & "\backupini\" & _
                                    inifilename & "(" & _
                                    DateTime.Now.ToString("dd-MM-yyyy_HH-mm-ss") & _
                                    ").ini"
            My.Computer.FileSystem.CopyFile(_inifile, savestr)
        End If
    End Sub
    Private Function File_exists(ByVal [file] As String) As Boolean
        If My.Computer.FileSystem.FileExists([file]) Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Only the directory part of fullpath is checked, via Path.GetDirectoryName, not whether
    ''' fullpath itself exists.
    ''' </summary>
    Private Function Dir_exists(ByVal [fullpath] As String) As Boolean
        Dim folder As String = IO.Path.GetDirectoryName(fullpath)
        If My.Computer.FileSystem.DirectoryExists(folder) Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' This is a plain substring search over the whole file text, so "[name]" matches anywhere in
    ''' the file, including inside comments or values.
    ''' </summary>
    Private Function Sec_exists(ByVal [file] As String, ByVal section As String) As Boolean
        Dim textstring As String = System.IO.File.ReadAllText([file])
        If Not textstring.Contains(section) = True Then
            Return False
        End If

        Return True
    End Function
    Public Sub Make_IRE(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SecPart2Schema As New Generic.List(Of String)
        Console.WriteLine(">>> SUB: MAKE IRE")
#Region "Check if IRE file already exists. If does then abort."
        ' An ire path may have been set by -i or found by Default_file_locations; either way the
        ' build is refused.
        If Not _irefile = "" Then
            MsgBox("An IRE file already exists for this INI - either in the same" & _
                   " folder or specified within the command line parameters." & _
                   " Please check. Returning.")
            Console.WriteLine("IRE Already exists. Returning...")
            Exit Sub
        End If
#End Region

#Region "(Re)confirm user wants to do this as all previous edits will be overwritten"

        Console.WriteLine("Prompt 'Are you sure?'...")
        Dim response As MsgBoxResult
        response = MsgBox("Ensure you save any edits to this file as it stands. Once you start the IRE process, all edits will be lost. Continue? ", _
                          MsgBoxStyle.YesNo, _
                          "IniRedit")

        If response = MsgBoxResult.No Then
            Console.WriteLine("User chose no. Exit save sub.")
            Exit Sub
        End If
#End Region

#Region "Display Open File Dialog for Template irt File - this contains the base schema structure and variable values for recurring data"
        ' This holds the current directory until the dialog below replaces it with the chosen
        ' template path.
        irtFilename = IO.Directory.GetCurrentDirectory
        Dim op As OpenFileDialog = New OpenFileDialog()
        op.Title = "Open IRE Template file Dialog"
        ' The dialog opens in a Templates folder next to the running executable.
        op.InitialDirectory = IO.Path.GetDirectoryName( _
            System.Reflection.Assembly.GetExecutingAssembly.Location) & "\Templates"
        op.DefaultExt = "irt"
        op.Filter = "Template files (*.irt)|*.irt|" & _
                        "All files (*.*)|*.*"
        op.FilterIndex = 0
        If op.ShowDialog() = DialogResult.OK Then

            irtFilename = op.FileName
        Else
            MsgBox("No IRT File selected. Returning..")
            Exit Sub
        End If

        Console.WriteLine("User chose Template file: " & irtFilename)
#End Region

#Region "Populate _irtVars dictionary with Key Value pairs in irt file"
        Dim reader As IO.StreamReader = New IO.StreamReader(irtFilename)
        Dim readResult As [String]
        Dim rline As String()
        While reader.Peek() <> -1
            readResult = reader.ReadLine()
            ' Only the first two parts of the split are used, so "a=b=c" gives key "a" and value
            ' "b".
            rline = readResult.Split(New [Char]() {"="c})
            If rline.Length = 1 Then
                ReDim Preserve rline(1)
                ' A line without "=" is still stored, using the whole line as key and a
                ' placeholder as value.
                rline(1) = "{Non key-value pair}"
            End If
            Try
                ' When a key appears twice, Dictionary.Add throws ArgumentException, which closes
                ' the reader and stops the build before any schema is changed.
                _irtVars.Add(rline(0), rline(1))
            Catch ex As ArgumentException
                MsgBox("Duplicate keys in your IRT file, please check. Duplicate key below. Returning..." + vbLf + rline(0))
                reader.Close()
                Exit Sub
            End Try
        End While
        reader.Close()
#End Region

#Region "Construct base Sections schema from _irtVars dictionary"
        Dim i As Integer
        _secSchema = ""
        For Each kv As KeyValuePair(Of String, String) In _irtVars
            ' Template keys starting with "[" are the section choices offered for each ini key.
            ' The settings block is excluded by an exact, case-sensitive prefix match.
            If Strings.Left(kv.Key, 1) = "[" And Not Strings.Left(kv.Key, 14) = "[IRE SETTINGS]" Then
                SecPart2Schema.Add(kv.Key)
                ' Each choice is followed by "#", and the last "#" is trimmed below, so keys [A]
                ' and [B] give "[A]#[B]".
                _secSchema &= kv.Key & "#"
            End If
        Next
        _secSchema = _secSchema.TrimEnd("#"c)
#End Region

#Region "Populate the Sections edit fields in _ini to build the foundations of the IRE file"
        For i = 0 To _ini.Length - 1
            ' Only real key rows qualify. Section headers, ";" and "#" comment rows, and blank
            ' rows (Left of "" is "") are skipped.
            If Not Strings.Left(_ini(i)(0), 1) = "[" And _
                        Not Strings.Left(_ini(i)(0), 1) = ";" And _
                        Not Strings.Left(_ini(i)(0), 1) = "#" And _
                        Not Strings.Left(_ini(i)(0), 1) = "" Then
                ' Each key starts out assigned to the first section choice in the template.
                _ini(i)(1) = SecPart2Schema(0)
                ' Growing the array by one leaves a new empty slot at the end for this key's
                ' schema row.
                ReDim Preserve _schema(_schema.Length)
                ' The choices are joined with "#" rather than "|", so the whole _secSchema list
                ' stays one field after splitting on "|".
                _schema(_schema.Length - 1) = Split(_ini(i)(0) & "|HelpText|" & _
                                            "LOCK||EDIT|LIST|2|Y|" & _
                                            _secSchema, "|")
            End If
        Next
#End Region

#Region "Set Buttons to disabled"
        ' These editing buttons stay disabled through the rest of the IRE steps, since the table
        ' now shows section choices rather than the ini itself.
        _ButtInsRow.Enabled = False
        _ButtDel.Enabled = False
        _ButtCopy.Enabled = False
        _ButtRUp.Enabled = False
        _ButtRDown.Enabled = False
        _ButtSave.Enabled = False
        _ButtSaveAs.Enabled = False
        _ButtRefr.Enabled = False
        _ButtNoteP.Enabled = False
#End Region
#Region "Run similar routine in Refresh_Table to prepare panel, but no need to update rows"
        Panel1.Controls.Clear()
        Draw_Table()
        _SelRow = -1
        _SelCopyList.Clear()
#End Region

        sender.Text = "IRE Next >>"
        ' Click handlers run in the order they were added, so the next click runs Refresh_Table
        ' first and then Make_IRS.
        RemoveHandler _ButtMakeIRE.Click, AddressOf Make_IRE 'remove prev handler which was "Make IRE"
        AddHandler _ButtMakeIRE.Click, AddressOf Refresh_Table
        AddHandler _ButtMakeIRE.Click, AddressOf Make_IRS 'add handler for next stage - run IRT

    End Sub
    Public Sub Make_IRS(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim n As String
        Dim i As Integer
        Dim newini As New Generic.List(Of Generic.List(Of String))

        newini.Add(New Generic.List(Of String))
        ' The rebuilt _ini always starts with an [IRE Settings] header, followed by every template
        ' entry whose key contains "_Sts".
        newini(0).Add("[IRE Settings]")
        newini(0).Add("")
        i = 1

        '#### Start with IRE Settings
        For Each kv As KeyValuePair(Of String, String) In _irtVars
            If kv.Key.Contains("_Sts") Then
                newini.Add(New Generic.List(Of String))
                newini(i).Add(kv.Key)
                newini(i).Add(kv.Value)
                i += 1
            End If
        Next

        '#### Then the rest
        Dim j As Integer
        Dim SecNameInIniCol1, SecNameInIniCol2, SchemaSecName As String
        For j = 0 To _ini.Length - 1
            If Strings.Left(_ini(j)(0), 1) = "[" Then
                newini.Add(New Generic.List(Of String))
                ' Original section headers are kept only as ";" comment rows. MakeFinalIRE uses
                ' them as boundaries.
                newini(i).Add(";" & _ini(j)(0))
                newini(i).Add("")
                i += 1
            Else
                SecNameInIniCol1 = _ini(j)(0)
                SecNameInIniCol2 = _ini(j)(1)
                newini.Add(New Generic.List(Of String))
                ' Each ini key becomes a section header of its own, named after the key.
                newini(i).Add("[" & _ini(j)(0) & "]")
                newini(i).Add("")
                i += 1
                SchemaSecName = ""
                For Each kv As KeyValuePair(Of String, String) In _irtVars
                    ' Entries are added only after the template key equal to this row's chosen
                    ' section is reached. Then every later key containing that key's value is
                    ' copied, and the matching key itself is not.
                    If kv.Key = SecNameInIniCol2 Then
                        SchemaSecName = kv.Value
                    ElseIf kv.Key.Contains(SchemaSecName) And _
                            Not SchemaSecName = "" Then
                        newini.Add(New Generic.List(Of String))
                        newini(i).Add(kv.Key)
                        newini(i).Add(kv.Value)
                        i += 1
                    End If
                Next
            End If
        Next

        ' The jagged two-column form of _ini is rebuilt from newini, keeping the same row order.
        ReDim _ini(newini.Count - 1)
        Dim row As String()
        Dim k As Integer
        For k = 0 To _ini.Length - 1
            ReDim row(1)
            row(0) = newini(k)(0)
            row(1) = newini(k)(1)
            _ini(k) = row
        Next

        ' The schema is read from a .ire file in the template's folder with the template's base
        ' name.
        n = IO.Path.GetDirectoryName(irtFilename) & "\" & _
             IO.Path.GetFileNameWithoutExtension(irtFilename) & _
             ".ire"

        Lines = IO.File.ReadAllLines(n)
        ' One extra slot is allocated for the default blank row added after the loop.
        ReDim _schema(Lines.Length)

        For i = 0 To Lines.Length - 1
            _schema(i) = Lines(i).Split("|"c)
            ' Any line with fewer than five "|" fields ends the program; the line number in the
            ' message is zero-based.
            If _schema(i).Length < 5 Then
                MsgBox("Error in your IRE file on line: " & i & vbLf & _
                        "Line reads: " & vbLf & Lines(i) & vbLf & _
                        "Please ammend file then restart. Quitting.")
                End
            End If
            ' As in Ire_to_Vars, a line of exactly five gets an empty type.
            If _schema(i).Length = 5 Then ReDim Preserve _schema(i)(5)
        Next

        ' Add a blank line at the end
        _schema(Lines.Length) = _SchemaDefault.Split("|"c)
        Panel1.Controls.Clear()
        Draw_Table()
        _SelRow = -1
        _SelCopyList.Clear()
        sender.Text = "Save IRE"
        RemoveHandler _ButtMakeIRE.Click, AddressOf Refresh_Table
        RemoveHandler _ButtMakeIRE.Click, AddressOf Make_IRS
        AddHandler _ButtMakeIRE.Click, AddressOf Refresh_Table
        ' The third click refreshes the table and then writes the final file, and this pairing
        ' stays attached, so the user can edit and save again.
        AddHandler _ButtMakeIRE.Click, AddressOf MakeFinalIRE
        Console.WriteLine("End IRE Process")
    End Sub

    Public Sub MakeFinalIRE(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim IREFullName As String
        Dim i As Integer
        Dim CurrSec As String = ""
        Dim CurrSecCyc As String = ""
        Dim iniFinal As New Generic.List(Of String)

        For i = 0 To _ini.Length - 1
            ' A ";[" row marks an original section boundary and always flushes the current record,
            ' even when it is empty.
            If Strings.Left(_ini(i)(0), 2) = ";[" Then
                iniFinal.Add(CurrSecCyc)
                CurrSecCyc = ""
            ElseIf Strings.Left(_ini(i)(0), 1) = "[" Then
                ' [IRE Settings] starts no record. Its values are added to an empty record and
                ' come out as "|a|b", which the trim below turns into "a|b".
                If Not _ini(i)(0) = "[IRE Settings]" Then
                    If Not CurrSecCyc = "" Then
                        iniFinal.Add(CurrSecCyc)
                        CurrSecCyc = ""
                    End If
                    ' The section name is stripped of its brackets and becomes the first field of
                    ' its record.
                    CurrSec = _ini(i)(0).TrimStart("["c).TrimEnd("]"c)
                    CurrSecCyc = CurrSec
                End If
            Else
                ' Each value row adds one "|" field to the record, in row order.
                CurrSecCyc = CurrSecCyc & "|" & _ini(i)(1)
            End If
        Next
        'Add last section in
        iniFinal.Add(CurrSecCyc)
        iniFinal(0) = iniFinal(0).TrimStart("|"c)

        Dim j As Integer
        For j = 0 To iniFinal.Count - 1
            ' CR is removed and LF becomes "¬", so a multi-line value cannot split a record across
            ' lines of the output file.
            iniFinal(j) = iniFinal(j).Replace(vbCr, "").Replace(vbLf, "¬")
        Next

        ' The .ire is written beside the output ini (the -d target or the source ini), with the
        ' ini's base name, replacing any earlier file.
        IREFullName = IO.Path.GetDirectoryName(_inifileout) & "\" & _
                IO.Path.GetFileNameWithoutExtension(_inifileout) & _
               ".ire"
        IO.File.WriteAllLines(IREFullName, iniFinal)

        MsgBox("IRE saved to: " & vbLf & IREFullName & vbLf & vbLf & _
               "Now open the ini in another instance of IniRedit to review how" & _
               " things are setup. Clicking OK will return you to the IRE edit" & _
               " screen, allowing you to make any changes and save it again." & _
               " Rinse, and repeat... OK to return.")
    End Sub
    Private Sub CheckForSingleColumn()
        Dim TotLines As Integer = 0
        Dim TotDelims As Integer = 0
        If IO.File.Exists(_inifile) Then
            Dim sr As New System.IO.StreamReader(_inifile)
            Do While sr.Peek() <> -1
                Dim thisline As String = sr.ReadLine()
                If thisline.Contains("=") Then
                    TotDelims += 1
                End If
                TotLines += 1
            Loop
            sr.Close()
        Else
            MsgBox("File Does Not Exist")
        End If
        'Check if less than 20% have = meaning it is or could be a single column ini
        If TotDelims / TotLines < 0.2 Then
            Dim response As MsgBoxResult
            response = MsgBox("This could be a single column ini or list. There are " & TotLines & _
                              " lines and only " & TotDelims & _
                              " contain delimiters." & vbLf & _
                              "Do you want to set IniRedit to single column mode for lists?", _
                          MsgBoxStyle.YesNo, "IniRedit")
            If response = MsgBoxResult.No Then
                Exit Sub
            Else
                ' Answering Yes switches on the same single-line mode that the -l switch sets.
                _cmd1LineMode = True
            End If
        End If
    End Sub
    Private Sub Exit_App(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With the -w switch set, the program closes without asking for confirmation.
        If Not _cmdCPWB Then
            Dim result As MsgBoxResult = MsgBox("Are you sure you want to Quit IniRedit?", MsgBoxStyle.YesNo, "IniRedit")
            If result = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        Me.Close()

    End Sub
End Class
