Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim lbl As Label
    Dim txt As TextBox
    Dim freecol_bg As Color

    '## IMAGE AND FILE FUNCTIONS AND HANDLERS ##'
    Private Sub PicSwap(ByVal sender As Object, ByVal e As EventArgs)
        'safety - non-entered fields are not counted; every keypress is an event, so only testing character at a time
        If sender.text = Nothing Then
            ' With =, Nothing also matches an empty string, so a cleared field lands here too.
            picboxinfo.Text = "This field is null. Please enter some data."
        Else
            ' The tag is comma-separated and element 3 is the schema row index. The code needs at
            ' least four elements.
            Dim tagdetails() As String = sender.tag.split(",")
            Dim fields As List(Of String) = tagdetails.ToList
            'Get control type
            If _schema(fields(3))(7) = "FILENAME" Then
                ' Fields that store only a file name get no preview.
                Exit Sub
            End If
            Dim isValid As Boolean = IsValidFileNameOrPath(sender.text)
            If Not isValid Then
                Console.WriteLine("PicSwap: Invalid filename/path passed")
                Exit Sub
            End If

            'Check if file is an image by analysing its extention
            If Not IsValidImage(sender.text) Then
                picboxinfo.Text = "File entered against this image key is not an image file! Please revise..."
                ' A non-image path is marked red. The colours go back to white and black only once
                ' an image path passes this check, whether or not the file exists.
                sender.backcolor = Color.Red
                sender.forecolor = Color.White
                Exit Sub
            End If

            'do things to image and data box
            Dim myFile As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sender.text)

            If myFile.Exists Then
                ' Bytes become kB with two decimals and grouping. For example, 1,264,230 bytes
                ' shows as "1,234.60".
                Dim fileSize As Double = myFile.Length / 1024
                Dim BytesRounded = Format(fileSize, "###,###,##0.00")
                ' The picture is loaded once, and the one it replaces is disposed, which frees its file.
                Dim img As Image = Image.FromFile(sender.text)
                Dim oldimg As Image = picbox.BackgroundImage
                picbox.BackgroundImage = img
                If oldimg IsNot Nothing Then oldimg.Dispose()
                picboxinfo.Text = "Filename: " & myFile.Name & vbCrLf &
                    "Extention: " & myFile.Extension & vbCrLf &
                    "Width: " & img.Width & vbCrLf &
                    "Height: " & img.Height & vbCrLf &
                    "Filesize: " & BytesRounded & " kB"
            Else
                picboxinfo.Text = "File does not exist!!"
            End If
            sender.backcolor = Color.White
            sender.forecolor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' PicSwap's counterpart for a plain file: its details go to picboxinfo. Where schema field 8 is
    ''' CHECK, a missing file is marked red and an existing one white.
    ''' </summary>
    Private Sub FileSwap(ByVal sender As Object, ByVal e As EventArgs)
        If sender.text = Nothing Then
            picboxinfo.Text = "This field is null. Please enter some data."
            Exit Sub
        End If
        Dim fields() As String = sender.tag.split(",")
        If _schema(fields(3))(7) = "FILENAME" Or Not IsValidFileNameOrPath(sender.text) Then
            Exit Sub
        End If
        ' File.Exists takes any text typed on the way to a path, such as a folder ending in "/".
        Dim exists As Boolean = IO.File.Exists(sender.text)
        If exists Then
            Dim myFile As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sender.text)
            picboxinfo.Text = "Filename: " & myFile.Name & vbCrLf &
                "Extention: " & myFile.Extension & vbCrLf &
                "Filesize: " & Format(myFile.Length / 1024, "###,###,##0.00") & " kB"
        Else
            picboxinfo.Text = "File does not exist!!"
        End If
        ' A PIC line may end at field 7, so field 8 is read only where it exists.
        If _schema(fields(3)).Length > 8 AndAlso _schema(fields(3))(8) = "CHECK" Then
            sender.backcolor = If(exists, Color.White, Color.Red)
            sender.forecolor = If(exists, Color.Black, Color.White)
        End If
    End Sub

    ''' <summary>
    ''' FileSwap for a folder: its details, or "Folder does not exist!!", go to picboxinfo.
    ''' </summary>
    Private Sub FolderSwap(ByVal sender As Object, ByVal e As EventArgs)
        If sender.text = Nothing Then
            picboxinfo.Text = "This field is null. Please enter some data."
        ElseIf IsValidFileNameOrPath(sender.text) Then
            Dim myDir As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(sender.text)
            If myDir.Exists Then
                picboxinfo.Text = "Folder: " & myDir.FullName & vbCrLf &
                    "Files: " & myDir.GetFiles.Length & vbCrLf &
                    "Folders: " & myDir.GetDirectories.Length
            Else
                picboxinfo.Text = "Folder does not exist!!"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tells an image file by its extension alone; the file is not opened.
    ''' </summary>
    Function IsValidImage(name As String) As Boolean
        Select Case IO.Path.GetExtension(name).ToLower
            Case ".bmp", ".gif", ".jpg", ".jpeg", ".png", ".tif", ".tiff", ".ico"
                Return True
        End Select
        Return False
    End Function

    Function IsValidFileNameOrPath(name As String) As Boolean
        ' Determines if the name is Nothing.
        Console.WriteLine("IsValidFileNameOrPath")
        If name Is Nothing Then
            Console.WriteLine("Field is null. Return")
            Return False
        End If
        ' Determines if there is an illegal character in the name.
        For Each badChar As Char In System.IO.Path.GetInvalidPathChars
            ' InStr is 1-based and returns 0 when the character is absent. Only characters invalid
            ' anywhere in a path are rejected, and existence is not checked. An empty string
            ' passes.
            If InStr(name, badChar) > 0 Then
                Console.WriteLine("Text contains bad chars...Return")
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub PicSwapClear(ByVal sender As Object, ByVal e As EventArgs)
        picbox.BackgroundImage = Nothing
        picboxinfo.Text = Nothing
    End Sub

    Sub FreeCol_Select(sender As System.Object, e As EventArgs)
        Console.WriteLine("")
        Console.WriteLine(">> SUB FREECOL Select = Opens Color dialogue, changes text to color and changes bg color. ")

        Using cpick As New ColorDialog()
            ' bring up the color picker (color changed within)
            If cpick.ShowDialog = Windows.Forms.DialogResult.OK Then
                sender.BackColor = cpick.Color
                ' ToArgb is signed, so opaque white shows as -1.
                sender.text = cpick.Color.ToArgb
                sender.forecolor = GetContrastColor(cpick.Color)
            End If
        End Using
    End Sub


    Sub FreeCol_Change(ByVal sender As Object, e As EventArgs)
        Console.WriteLine("")
        Console.WriteLine(">> SUB FREECOL Change - change text and text to that of new background + set contasting text color. ")

        Dim TagDetails As String() = Split(sender.Tag, ",")
        Dim colType As String
        Dim mask As String
        Dim format As String
        Dim schemaLine As Integer

        ' The tag is "Cell", column, ini row and schema line; that line holds the colour type in
        ' field 6, the format in field 7 and the mask in field 8.
        Select Case TagDetails(0)
            Case "Cell"
                Console.WriteLine("=========================")
                Console.WriteLine("Text: " & sender.Text)
                Console.WriteLine("Tag: " & sender.Tag)
                Console.WriteLine("Type: " & sender.GetType().ToString())
                Console.WriteLine("----------------------")
                schemaLine = Integer.Parse(TagDetails(3))
        End Select
        colType = _schema(schemaLine)(6)
        format = _schema(schemaLine)(7)
        mask = _schema(schemaLine)(8)

        ' The foreground is taken from the current background, so the text stays readable against
        ' whatever colour is shown.
        sender.forecolor = GetContrastColor(sender.backcolor)
        sender.Text = ConvertBGColorToText(sender.BackColor, colType, mask, format)

    End Sub

    Private Function ConvertBGColorToText(ByVal _color As Color, ByVal _coltype As String, ByVal _mask As String, ByVal _format As String) As String
        Console.WriteLine("")
        Console.WriteLine(">> FUNCTION convert bg color to text and return")

        Console.WriteLine("Recived vars: col: {0} | coltype: {1} | mask: {2} | format: {3}", _color, _coltype, _mask, _format)
        Dim colterms As New Dictionary(Of String, String)

        'create the dictionary of A,R,G,B with the correct value for setting the return mask with
        If _format = "DEC" Then
            colterms.Add("A", _color.A)
            colterms.Add("R", _color.R)
            colterms.Add("G", _color.G)
            colterms.Add("B", _color.B)
        ElseIf _format = "HEX" Then
            ' X2 pads to two uppercase digits, so R=10 becomes "0A" and the mask always receives
            ' fixed-width pairs.
            colterms.Add("A", _color.A.ToString("X2"))
            colterms.Add("R", _color.R.ToString("X2"))
            colterms.Add("G", _color.G.ToString("X2"))
            colterms.Add("B", _color.B.ToString("X2"))
        Else ' is RAW or something messed up in ire file
            Console.WriteLine("DEC, HEX or RAW not specified in ire. Returning...")
            ' Any format other than DEC or HEX returns the signed ARGB integer as text.
            Return _color.ToArgb()
        End If

        'Sort out the mask keys for a search and replace
        Dim ircolmask As Object
        If _coltype = "ARGB" Then
            ircolmask = "{[A|R|G|B]}"
        ElseIf _coltype = "RGB" Then
            ircolmask = "{[R|G|B]}"
        ElseIf _coltype = "RAW" Then
            Console.WriteLine("RAW format set in IRE. Setting to numeric. Returning...")
            Return _color.ToArgb()
        Else
            Console.WriteLine("Passed Color Type (coltype) not in valid format. Exiting with color set to white.")
            Console.WriteLine("RAW Format - returning string in raw format: {0}", _color.ToArgb())
            Return _color.ToArgb()
        End If

        Dim ircolor As String = _mask
        Dim result = ""

        ' All four keys are substituted whatever the colour type. A key the mask doesn't contain
        ' leaves the mask unchanged.
        For Each col In colterms
            ' In .NET regex a brace not followed by a valid quantifier is literal, so "{R}"
            ' matches the text "{R}" in the mask. For example, HEX (255,0,128) with mask
            ' "#{R}{G}{B}" gives "#FF0080".
            result = System.Text.RegularExpressions.Regex.Replace(ircolor, "{" + col.Key + "}", col.Value)
            Console.WriteLine(System.Text.RegularExpressions.Regex.Replace(ircolor, "{" + col.Key + "}", col.Value))
            ircolor = result
        Next
        Console.WriteLine("End of process. Output:" + ircolor)
        Console.WriteLine("> END BG color to text")
        Return ircolor

    End Function

    Private Function ConvertFreeColText(ByVal _text As String, ByVal _coltype As String, ByVal _mask As String, ByVal _format As String) As Color
        Console.WriteLine("")
        Console.WriteLine(">> FUNCTION Convert text to color and return it....")
        Console.WriteLine(">>SUB: Text to color converter")
        Console.WriteLine(_text)
        Console.WriteLine(_coltype)
        Console.WriteLine(_mask)
        Dim colterms As New Dictionary(Of String, String)
        Dim ircolmask As Object
        If _coltype = "ARGB" Then
            ircolmask = "{[A|R|G|B]}"
        ElseIf _coltype = "RGB" Then
            ircolmask = "{[R|G|B]}"
        ElseIf _coltype = "RAW" Then
            ' "0" skips the integer test and becomes FromArgb(0), which is transparent black.
            If Not _text = "0" Then
                Dim isnumber As Boolean = Integer.TryParse(_text, 0)
                If isnumber = True Then
                    Return Color.FromArgb(_text)
                Else
                    MsgBox("RAW format selected, but value not in raw format (integer). Highlighting value... ", MsgBoxStyle.OkOnly)
                    ' Red doubles as the error marker for the calling field, so a real red can't
                    ' be told apart from a failure here.
                    Return Color.Red
                End If
            Else
                Return Color.FromArgb(_text)
            End If
        Else
            Console.WriteLine("Passed Color Type (coltype) not in valid format. Exiting with value highlighted red - check the ire component.")
            Return Color.Red
        End If

        'create regex value for hex or number to feed into the regex pattern
        ' Any other format keeps the empty pattern, which fails the mask test below.
        Dim ircolreg As String = ""
        If _format = "HEX" Then
            ircolreg = "([A-Fa-f0-9][A-Fa-f0-9])"
        ElseIf _format = "DEC" Then
            'this checks any number 0-255 https://regex101.com/
            ircolreg = "(25[0-5])|(2[0-4][0-9])|([0-1][0-9][0-9])|([0-9][0-9])|[0-9]"
        End If
        Console.WriteLine("mask regex: " + Regex.Replace(_mask, ircolmask, "?")) 'use '?" here - colours will always fail the test O0.
        Console.WriteLine("text regex: " + Regex.Replace(_text, ircolreg, "?"))

        ' The mask and the text are each reduced to a skeleton, with every colour key in the mask
        ' and every hex pair or decimal number in the text replaced by "?", and the two must be
        ' equal. For example, mask "{R},{G},{B}" gives "?,?,?", and so does text "255,0,128".
        If Not Regex.Replace(_mask, ircolmask, "?") = Regex.Replace(_text, ircolreg, "?") Then
            MsgBox("Key value does not match the pattern in the .ire mask; or hex or decimal values not used or key values outside of ranges. Returning with the problem key value highlighted. Check the value and if not that, check the mask in the corresponding .ire.")
            Return Color.Red
        End If
        Console.WriteLine("Match!!!")

        colterms.Clear()

        Dim iiCount As Integer = 0
        Dim iiCount2 As Integer = 0

        Console.WriteLine("Mask Search:")
        For Each mrow As Match In Regex.Matches(_mask, ircolmask)
            Console.WriteLine("Mask: '{0}' found at index {1}. Count= {2}",
                              mrow.Value,
                              mrow.Index,
                              iiCount)
            ' The nth key found in the mask is paired with the nth value found in the text by
            ' matching the two counters. With mask "{B}{G}{R}" and text "8000FF" this gives B=80,
            ' G=00, R=FF.
            For Each srow As Match In Regex.Matches(_text, ircolreg)
                Console.WriteLine("'>>String: {0}' found at index {1}. Count = {2}",
                                  srow.Value,
                                  srow.Index,
                                  iiCount2)

                'Make both counts the same and then add the value to an array if key not in the the list
                If iiCount = iiCount2 Then
                    ' A key that appears twice in the mask is rejected rather than overwritten.
                    If colterms.ContainsKey(Regex.Replace(mrow.Value, "[{}]", "")) Then
                        Console.WriteLine(">>>>>Dupe found...<<<<<<<<<")
                        MsgBox("You have a repeat color value in your .ire FREECOL mask. The mask is:" & vbLf & vbLf & _mask & vbLf & vbLf _
                               & "For Color value: " & vbLf & vbLf & _text & vbLf & vbLf & "Highlighting the problem value in red. Adjust the corresponding .ire line.")
                        Return Color.Red
                    Else
                        colterms.Add(Regex.Replace(mrow.Value, "[{}]", ""), srow.Value)
                    End If
                End If
                iiCount2 += 1
            Next
            iiCount2 = 0
            iiCount += 1

            Console.WriteLine("End of first cycle...")
        Next

        Dim _am As String = Nothing
        ' An RGB mask has no alpha key, so the hex string starts with an opaque "FF" alpha.
        If _coltype = "RGB" Then
            _am = _am & "FF"
        End If

        ' The values are joined in A, R, G, B order whatever order the mask named them in.
        For Each item As KeyValuePair(Of String, String) In colterms.OrderBy(Function(kv) "ARGB".IndexOf(kv.Key))

            'handle alpha value cases
            If item.Key = "A" And Not item.Value = "FF" Then
                _am = _am & "FF"
                'add leading 0 if alpha 0 due value dec to hex conversion bug
            ElseIf _format = "DEC" Then
                Dim m As Integer = Convert.ToInt32(item.Value)
                _am = _am & m.ToString("X2")
                Console.WriteLine(">Table key: {0}", m.ToString("X2"))
            Else
                _am = _am & item.Value
                Console.WriteLine(">Table key: {0}", item.Value)
            End If

        Next
        Console.WriteLine(">> Finished process. Returning: {0}", _am)
        ' Base-16 parsing of eight digits wraps into a negative Int32, which FromArgb takes as
        ' packed ARGB. For example, "FFFF0080" gives -65408.
        Dim _amr As Integer = Convert.ToInt32(_am, 16)
        Return Color.FromArgb(_amr)

    End Function

    Public Function GetContrastColor(background As Color) As Color
        Dim red As Integer = background.R
        Dim green As Integer = background.G
        Dim blue As Integer = background.B
        ' These are weighted luma terms summing to 1000, giving a result in the range 0-255.
        ' Yellow (255,255,0) gives 225, so black text. Red (255,0,0) gives 76, so white text.
        Dim brightness As Integer = ((red * 299) + (green * 587) + (blue * 114)) \ 1000
        If brightness >= 128 Then
            Return Color.Black
        Else
            Return Color.White
        End If
    End Function

    Private Sub File_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' -- sub to deal with ini object that are actually filepaths (and thus when clicked, opens a dialogue) --'

        '?? Validate Input ??
        Dim isValid As Boolean = IsValidFileNameOrPath(sender.text)
        ' Text that fails the path check blocks the dialog entirely and marks the field red.
        If Not isValid Then
            Console.WriteLine("File_Click Sub: Invalid filename/path passed")
            picboxinfo.Text = "This is not a valid file. Please revise. "
            sender.backcolor = Color.Red
            sender.forecolor = Color.White
            'exit out of the file open dialogue
            Exit Sub
        End If

        ' Open the dialogue
        Dim OpenFileDialogue As New OpenFileDialog
        OpenFileDialogue.Title = "Open File Dialog"

        ' Bit of code to select/filter the box when a value already exists in it
        If sender.text <> Nothing Then
            ' An existing value seeds the dialog with its folder and name.
            Dim myFile As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sender.Text)
            Dim location As String = myFile.DirectoryName
            Dim ffilename As String = myFile.Name
            OpenFileDialogue.InitialDirectory = location
            OpenFileDialogue.FileName = ffilename
        End If

        'get the filter from the relevant ini element of the tag (to build the array) i.e. data-type
        Dim filter As String
        Dim tagdetails2() As String = sender.tag.split(",")
        Dim elements As List(Of String) = tagdetails2.ToList
        ' OpenFileDialog wants pipe-separated description and pattern pairs. For example,
        ' "Images;*.png;All;*.*" becomes "Images|*.png|All|*.*".
        filter = _schema(elements(3))(9)
        filter = Replace(filter, ";", "|")

        OpenFileDialogue.Filter = filter
        ' FilterIndex is 1-based, so this preselects the second pair.
        OpenFileDialogue.FilterIndex = 2
        ' open initialised to last dir.
        OpenFileDialogue.RestoreDirectory = True

        ' Only CHECK makes the dialog insist on an existing file. Any other value allows new
        ' names.
        If _schema(elements(3))(8) <> "CHECK" Then
            OpenFileDialogue.CheckFileExists = False
        Else
            OpenFileDialogue.CheckFileExists = True
        End If

        ' Set results if isok
        If OpenFileDialogue.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim FilePath As String
            'set just the filename (non-path)
            If _schema(elements(3))(7) = "FILENAME" Then
                ' FILENAME fields store just the name, with the folder dropped.
                FilePath = System.IO.Path.GetFileName(OpenFileDialogue.FileName)
            Else
                FilePath = OpenFileDialogue.FileName
            End If

            ' push out the selected file to its owner.
            sender.Text = FilePath
        End If
        OpenFileDialogue.Dispose()

    End Sub

    Private Sub Folder_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' -- sub to deal with ini object that are actually folder paths (and thus when clicked, opens a dialogue) --'

        '?? Validate Input ??
        Dim isValid As Boolean = IsValidFileNameOrPath(sender.text)
        If Not isValid Then
            Console.WriteLine("Folder Click: Invalid filename/path passed")
            Exit Sub
        End If

        ' Open the dialogue
        Dim FolderBrowserDialogue As New FolderBrowserDialog

        ' Bit of code to select/filter the box when a value already exists in it
        Dim location As String = "C:"
        If sender.text <> Nothing Then
            Dim myDir As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(sender.Text)
            location = myDir.FullName

            FolderBrowserDialogue.SelectedPath = location
            FolderBrowserDialogue.ShowNewFolderButton = True
        Else
            ' An empty field starts from the last folder chosen in this session. That is Nothing
            ' until a folder has been picked once.
            FolderBrowserDialogue.SelectedPath = _LastFolder
        End If

        ' Set results if isok
        If FolderBrowserDialogue.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' push out the selected folder to its owner and remember it.
            Dim selectedFolder As String = FolderBrowserDialogue.SelectedPath
            ' The sender must be a TextBox, otherwise the cast throws.
            Dim box As TextBox = CType(sender, TextBox)
            box.Text = selectedFolder
            _LastFolder = selectedFolder
        End If


    End Sub

End Class
