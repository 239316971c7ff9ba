Imports RenvaVex.allsubs

''' <summary>
''' Exercises shared helpers of RenvaVex.allsubs: splitting file names, the settings file round trip
''' between writemsd and chkMsdfile, ListView sorting, and turning EpiData .rec and .xlsx files into
''' tab-delimited text. The settings test runs inside UI.Run with a signed-in user and a written
''' project. It clears the fields before reading, so only chkMsdfile can fill them again. The list
''' and conversion tests build their inputs in place and compare whole columns or whole output
''' files.
''' </summary>
Public Class AllsubsTests
    <Fact>
    Public Sub PathHelpersTakeBothSeparatorsAndUrls()
        ' Each path ends in b.txt, so the expected parts are cut from its end. For "C:\a\b.txt"
        ' (10 characters) the folder is Left(f, 4) = "C:\a", with no trailing separator, and the
        ' name without extension is Left(f, 6) = "C:\a\b". The mixed path shows that either
        ' separator ends the folder.
        For Each f As String In {"C:\a\b.txt", "/home/a/b.txt", "C:\a/b.txt"}
            Assert.Equal("b", fname2name(f))
            Assert.Equal("b.txt", fname2fname(f))
            Assert.Equal("txt", fname2extension(f))
            Assert.Equal(Left(f, Len(f) - 6), fname2path(f))
            Assert.Equal(Left(f, Len(f) - 4), fname2pname(f))
        Next
        ' URLs split at their forward slashes like paths. A bare name has no folder, a dot inside
        ' a folder name is no extension, and with no extension the pname is the whole path.
        Assert.Equal("t1", fname2name("file:///C:/w/t1/t1.html"))
        Assert.Equal("http://localhost/renvavex", fname2path("http://localhost/renvavex/index.php"))
        Assert.Equal("", fname2path("b.txt"))
        Assert.Equal("", fname2extension("C:\a.b\c"))
        Assert.Equal("C:\a.b\c", fname2pname("C:\a.b\c"))
    End Sub

    'what writemsd writes, chkMsdfile reads back; a guest's lines (rememberme off) never sign in by themselves
    <Fact>
    Public Sub SettingsFileWrittenByWritemsdIsReadBackByChkMsdfile()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = WriteProject()
                   F.a0.osbitstr = "i386" : F.a0.RdefaultVersion = "R343" : F.a0.rememberme = True
                   F.a0.useremail = "ME@EXAMPLE.ORG" : F.a0.userpwd = "pass>word"
                   F.a0.wkpath = Path.GetDirectoryName(ini) : F.a0.projname = "PROJ1" : F.a0.noldproject = 0
                   F.a1_openproject.writemsd()
                   ' These are cleared after the write, so the asserts below pass only if
                   ' chkMsdfile reads them back from the file, with the ">" in the password
                   ' unchanged. The read also records the project as old project 1.
                   F.a0.osbitstr = "" : F.a0.useremail = "" : F.a0.userpwd = ""
                   Assert.True(chkMsdfile())
                   Assert.Equal({"i386", "R343", "ME@EXAMPLE.ORG", "pass>word"}, {F.a0.osbitstr, F.a0.RdefaultVersion, F.a0.useremail, F.a0.userpwd})
                   Assert.Equal(1, F.a0.noldproject)
                   Assert.Equal(F.a0.wkpath & "\PROJ1.ini", F.a0.oldproject(1))

                   F.a0.rememberme = False
                   F.a1_openproject.writemsd()
                   Assert.False(chkMsdfile())
                   Assert.Equal("guest@demo-user.example", F.a0.useremail)
               End Sub)
    End Sub

    ''' <summary>
    ''' Builds a two-column list with "x" in the first column and the given cells, in order, in the
    ''' second, which Col reads back.
    ''' </summary>
    Private Shared Function Lvw(ParamArray cells() As String) As ListView
        Dim l As New ListView
        l.CreateControl() 'Mono's ListView sorts only once it has its window, as on a form
        l.Columns.Add("a") : l.Columns.Add("b")
        For Each c As String In cells
            l.Items.Add(New ListViewItem({"x", c}))
        Next
        Return l
    End Function
    Private Shared Function Col(l As ListView) As String()
        Return l.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub SortMyListViewSortsAsNumbersTextOrDates()
        Dim l As ListView = Lvw("10", "9", "100")
        SortMyListView(l, 1, True, False, "Numeric")
        Assert.Equal({"9", "10", "100"}, Col(l))
        l = Lvw("b", "C", "a")
        ' In ordinal order capital letters come before lower-case ones, so "C" sorts ahead of "a"
        ' and "b".
        SortMyListView(l, 1, True, False, "String")
        Assert.Equal({"C", "a", "b"}, Col(l)) 'ordinal, as the match walks of textMatch compare
        l = Lvw("2024-03-01", "2023-12-31", "2024-01-15")
        SortMyListView(l, 1, True, False, "Date")
        Assert.Equal({"2023-12-31", "2024-01-15", "2024-03-01"}, Col(l))
        'a header click sorts numbers as numbers, and a second click turns the order round
        l = Lvw("10", "9", "100")
        SortMyListView(l, 1, False, True, "")
        Assert.Equal({"9", "10", "100"}, Col(l))
        SortMyListView(l, 1, False, True, "")
        Assert.Equal({"100", "10", "9"}, Col(l))
    End Sub

    'an EpiData .rec: fields by width, records over several 78-character lines, "?" marks a deleted record
    <Fact>
    Public Sub Rec2datWritesTheRecordsAsTabDelimitedText()
        Dim d As String = NewHome()
        Dim rec As String = Path.Combine(d, "a.rec"), txt As String = Path.Combine(d, "a.txt")
        Dim head As String = "3 1" & vbLf &
            "ID         1  1  7  1 10  0  3  7 Id" & vbLf &
            "NAME       1  2  7  1 10  1 80  7 Name" & vbLf &
            "AGE        1  3  7  1 10  0  2  7 Age" & vbLf
        ' Records 1 and 3 each span two lines. The first line holds ID's 3 characters and NAME's
        ' first 75, the second NAME's last 5 and AGE's 2. Record 2 ends with "?" and is left out.
        ' NAME comes back trimmed, as 75 A's then B.
        File.WriteAllText(rec, head & "  1" & New String("A"c, 75) & "!" & vbLf & "B    42!" & vbLf &
                          "  2Bo" & Space(73) & "!" & vbLf & "      7?" & vbLf &
                          "  3Cy" & Space(73) & "!" & vbLf & "      9!" & vbLf)
        Assert.True(rec2dat(rec, txt))
        Assert.Equal({"ID" & vbTab & "NAME" & vbTab & "AGE", "1" & vbTab & New String("A"c, 75) & "B" & vbTab & "42", "3" & vbTab & "Cy" & vbTab & "9"},
                     File.ReadAllLines(txt))
    End Sub

    'the first sheet of an .xlsx as tab-delimited text: an empty row left out, a short row filled
    <Fact>
    Public Sub Xls2txtWritesTheFirstSheetAsTabDelimitedText()
        Dim d As String = NewHome(), xlsx As String = Path.Combine(d, "a.xlsx"), txt As String = Path.Combine(d, "a.txt")
        ' There is no row 3, so it gets no output line. Row 4 has only A4, giving "2" followed by
        ' one tab for the empty score.
        WriteXlsx(xlsx, "<row r=""1""><c r=""A1"" t=""inlineStr""><is><t>id</t></is></c><c r=""B1"" t=""inlineStr""><is><t>score</t></is></c></row>" &
                  "<row r=""2""><c r=""A2""><v>1</v></c><c r=""B2""><v>2.5</v></c></row><row r=""4""><c r=""A4""><v>2</v></c></row>")
        Assert.True(xls2txt(xlsx, txt))
        Assert.Equal({"id" & vbTab & "score", "1" & vbTab & "2.5", "2" & vbTab}, File.ReadAllLines(txt))
    End Sub
End Class
