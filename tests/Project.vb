Imports System.IO.Compression
Imports System.Text

'The state a sign-in sets, and a small project of the tests' own, for the jobs behind the sign-in.
Friend Module Project
    'the program's forms of the UI thread
    Public ReadOnly Property F As Global.RenvaVex.My.MyProject.MyForms
        Get
            Return Global.RenvaVex.My.MyProject.Forms
        End Get
    End Property

    'the tests' own markers of a .dst (a sign-in reply would set them through tstrp1)
    Public ReadOnly Markers() As String = {"", "== HEADER END ==", "Data name:", "Data path:", "N of obs:", "N of vars:", "Value"}

    'as a0 after a sign-in: data folder, user, .dst markers, the server's menus; then MainFrame as a0 shows it
    Public Sub SignIn(Optional ByVal menu As String = "")
        If F.a0.msdpath = "" Then
            NewHome()
            F.a0.Show()
            F.a0.Hide()
        End If
        For i As Integer = 1 To 6
            Global.RenvaVex.allsubs.tstr(i) = Markers(i)
        Next
        F.a0.useremail = "TESTER@EXAMPLE.ORG"
        F.a0.userpwd = "secret1"
        F.a0.loginstatus = 1
        F.a0.RdefaultVersion = "R343"
        F.a0.addMenu = menu
        F.MainFrame.Show()
        If menu > "" Then F.MainFrame.showMenu()
        F.MainFrame.formload(0)
    End Sub

    'a project PROJ1 on data "data" with ID, SEX (1=Man 2=Woman) and AGE; returns the .ini
    Public Function WriteProject() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "rvproj-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim z As String = Chr(0)
        Directory.CreateDirectory(d)
        File.WriteAllText(Path.Combine(d, "data.Rdata"), "")
        Dim dst As New StringBuilder
        dst.AppendLine("Data description").AppendLine(Markers(2).PadRight(24) & "data").AppendLine(Markers(3).PadRight(24) & d)
        dst.AppendLine(Markers(4).PadRight(24) & "4").AppendLine(Markers(5).PadRight(24) & "3").AppendLine(Markers(1))
        dst.AppendLine("ID        numeric   Subject id").AppendLine("SEX       numeric   Sex" & vbTab & "1=Man|2=Woman").AppendLine("AGE       numeric   Age in years")
        dst.AppendLine().AppendLine()
        dst.AppendLine("ID  Subject id").AppendLine("  N 4  Mean 2.5")
        dst.AppendLine("SEX  Sex").AppendLine("  Value  N").AppendLine("  1  2").AppendLine("  2  2").AppendLine("  Total 4").AppendLine("")
        dst.AppendLine("AGE  Age in years").AppendLine("  N 4  Mean 41.5")
        File.WriteAllText(Path.Combine(d, "data.dst"), dst.ToString)
        Dim ini() As String = {"PROJ1" & z & "A test project", d & z & d & "\data" & z & "data.dst", "3",
            "ID" & z & "0" & z & "" & z & "numeric" & z & "Subject id" & z & "",
            "SEX" & z & "2" & z & "1" & vbTab & "2" & z & "numeric" & z & "Sex" & z & "Man" & vbTab & "Woman",
            "AGE" & z & "0" & z & "" & z & "numeric" & z & "Age in years" & z & "",
            "0" & z & "TRUE", "3" & z & "3" & z & "TRUE", "1 3", "", "", "", "", "", "", "", "", "", "", "0" & vbTab & "0", "2026-12-01"}
        File.WriteAllText(Path.Combine(d, "PROJ1.ini"), Join(ini, vbCrLf) & vbCrLf)
        Return Path.Combine(d, "PROJ1.ini")
    End Function

    'the menu item "U_<name>": the form act2menuItemName opens by name
    Public Function OpenByMenu(ByVal name As String) As Form
        Dim before As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        F.MainFrame.act2menuItemName("U_" & name)
        Return Application.OpenForms.Cast(Of Form).First(Function(x) x.Name = name AndAlso Not before.Contains(x))
    End Function

    'a minimal .xlsx, its parts in a workbook's order: one sheet of the rows given
    Public Sub WriteXlsx(ByVal file As String, ByVal rows As String)
        Dim ns As String = " xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"""
        Using a As ZipArchive = ZipFile.Open(file, ZipArchiveMode.Create)
            For Each p In {({"[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""/>"}),
                           ({"xl/workbook.xml", "<workbook" & ns & "><sheets><sheet name=""S"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>"}),
                           ({"xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>"}),
                           ({"xl/worksheets/sheet1.xml", "<worksheet" & ns & "><sheetData>" & rows & "</sheetData></worksheet>"})}
                Using w As New StreamWriter(a.CreateEntry(p(0)).Open())
                    w.Write(p(1))
                End Using
            Next
        End Using
    End Sub

    'Project > Open as the user does it: the .ini named in a1_openproject
    Public Sub OpenProject(ByVal ini As String)
        F.a1_openproject.Show()
        F.a1_openproject.txtprojectname.Text = ini
        F.a1_openproject.openProject()
    End Sub
End Module
