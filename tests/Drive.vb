''' <summary>
''' Drives Form1 as its start does once the command line is read: the fields that ParseCmdParams
''' would set are set first, then Open_Ini runs. Private members are reached by reflection.
''' </summary>
Friend Module Drive
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    ''' <summary>A schema's settings line (row 0).</summary>
    Friend Const Settings As String = "Types|Key|Value|Navy|White|||Gray|White||LightGray|Black|LightGray|Black|Honeydew|DarkGreen||||||||||||||||About"

    ''' <summary>Writes name/text pairs into a new temporary folder and returns the folder.</summary>
    Function Folder(ParamArray files() As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        For i As Integer = 0 To files.Length - 1 Step 2
            File.WriteAllText(Path.Combine(dir, files(i)), files(i + 1))
        Next
        Return dir
    End Function

    ''' <summary>
    ''' Shows the form with the command-line fields given as name/value pairs; its Load runs Open_Ini
    ''' as Form1_Load does after ParseCmdParams.
    ''' </summary>
    Function Open(ini As String, ParamArray cmd() As Object) As Form1
        Dim f As New Form1()
        SetF(f, "_inifile", ini)
        For i As Integer = 0 To cmd.Length - 1 Step 2
            SetF(f, cmd(i), cmd(i + 1))
        Next
        RemoveHandler f.Load, [Delegate].CreateDelegate(GetType(EventHandler), f, GetType(Form1).GetMethod("Form1_Load", Flags))
        AddHandler f.Load, Sub() Run(f, "Open_Ini")
        f.Show()
        Return f
    End Function

    Function GetF(f As Form1, name As String) As Object
        Return GetType(Form1).GetField(name, Flags).GetValue(f)
    End Function

    Sub SetF(f As Form1, name As String, value As Object)
        GetType(Form1).GetField(name, Flags).SetValue(f, value)
    End Sub

    Function Run(f As Form1, name As String, ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(name, Flags).Invoke(f, args)
    End Function

    ''' <summary>Runs a button's handler as a click does.</summary>
    Sub Click(f As Form1, name As String)
        Run(f, name, Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Clicks a button through the handler that the start wired to it.</summary>
    Sub Press(f As Form1, button As String)
        Fire(GetF(f, button), "OnClick")
    End Sub

    ''' <summary>Raises a control's event (OnClick, OnLostFocus...) as the user's action does.</summary>
    Sub Fire(c As Control, method As String, Optional e As EventArgs = Nothing)
        c.GetType().GetMethod(method, Flags).Invoke(c, {If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>The table's control for an ini row and column (0 key, 1 value).</summary>
    Function Cell(f As Form1, row As Integer, col As Integer) As Control
        For Each c As Control In CType(GetF(f, "Panel1"), Panel).Controls
            If TypeOf c.Tag Is String AndAlso c.Tag.ToString().StartsWith("Cell," & col & "," & row & ",") Then Return c
        Next
        Return Nothing
    End Function
End Module
