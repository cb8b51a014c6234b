''' <summary>
''' Checks the step that builds a schema from a plain ini. The test sets up by hand what the first
''' step leaves: the template file name, the template's name=value pairs loaded into _irtVars, and a
''' template section name in column 1 of each key row. It then runs Make_IRS and reads back the
''' rebuilt rows, one cell and the button caption.
''' </summary>
Public Class MakeIreTests
    <Fact, Trait("Job", "14")>
    Sub SecondStepLaysOutTheTemplateFieldsOfEachKey()
        Dim dir As String = Folder("a.ini", "[Main]" & vbLf & "Name=Alice" & vbLf & "Port=8080" & vbLf)
        Dim f As Form1 = Open(Path.Combine(dir, "a.ini"))
        ' What the first step leaves: the template read, and a template section chosen for each key.
        Dim irt As String = Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "Templates", "Standard.irt")
        SetF(f, "irtFilename", irt)
        Dim vars As Dictionary(Of String, String) = GetF(f, "_irtVars")
        For Each line As String In File.ReadAllLines(irt)
            ' Every template line must hold an '=' and every name must be new, since
            ' Dictionary.Add refuses a repeated key.
            vars.Add(line.Split("="c)(0), line.Split("="c)(1))
        Next
        Dim rows As String()() = GetF(f, "_ini")
        ' Row 0 is the [Main] header, so rows 1 and 2 are Name and Port; column 1 names the
        ' template section each key should use.
        rows(1)(1) = "[TEXT]"
        rows(2)(1) = "[NUM]"

        Run(f, "Make_IRS", GetF(f, "_ButtMakeIRE"), EventArgs.Empty)

        rows = GetF(f, "_ini")
        Dim keys As List(Of String) = rows.Select(Function(r) r(0)).ToList()
        Assert.Equal({"[IRE Settings]", "Title_Sts"}, keys.Take(2))
        ' Rows 0 to 32 hold the settings block, so the old header, now a ';' comment, lands at 33;
        ' each key is then followed by its template fields suffixed with its chosen section, TEXT
        ' or NUM.
        Assert.Equal(33, keys.IndexOf(";[Main]"))
        Assert.Equal({"[Name]", "Help_TEXT", "KeyEdit_TEXT", "Name_TEXT", "ValueEdit_TEXT", "Type_TEXT", "[Port]", "Help_NUM"}, keys.Skip(34).Take(8))
        Assert.Equal("NUM", rows(keys.IndexOf("Type_NUM"))(1))
        Assert.Equal("Shown name", Cell(f, keys.IndexOf("Name_TEXT"), 0).Text)
        Assert.Equal("Save IRE", CType(GetF(f, "_ButtMakeIRE"), Button).Text)
    End Sub
End Class
