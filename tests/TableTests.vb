Imports System.Drawing

'Tables of an opened project (tree nodes 2 and up) and the viewers of outputs. R and the server do not
'run here: the parts before and after them do.
Public Class TableTests
    'PROJ1 with n tables "Table i" in folders t1..tn, each with its .R and the given output files of t1;
    'returns the project folder
    Private Function OpenTables(ByVal n As Integer, ParamArray ByVal outputs() As String) As String
        SignIn()
        Dim ini As String = WriteProject(), d As String = Path.GetDirectoryName(ini), z As String = Chr(0)
        Dim tb As String = n & vbTab & "0" & vbCrLf
        For i As Integer = 1 To n
            tb &= "Table " & i & z & "t" & i & z & (20 + i) & z & "" & vbCrLf & "p" & i & vbCrLf & "AGE" & z & "SEX" & vbCrLf
            Directory.CreateDirectory(Path.Combine(d, "t" & i))
            File.WriteAllText(Path.Combine(d, "t" & i, "t" & i & ".R"), "R.Version4RUN<-343;" & vbCrLf)
        Next
        For Each o As String In outputs
            File.WriteAllText(Path.Combine(d, "t1", o), "a" & vbLf & "b" & vbLf)
        Next
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("0" & vbTab & "0" & vbCrLf, tb))
        'the package list of the R version is there, so selecting a table downloads nothing
        File.WriteAllText(F.a0.msdpath & "\xfidPackagesR343.txt", "")
        OpenProject(ini)
        Return d
    End Function
    Private Function Kids(ByVal n As TreeNode) As String
        Return String.Join(" ", n.Nodes.Cast(Of TreeNode).Select(Function(x) x.Text))
    End Function

    'Write R code: the table's folder is emptied and its script begins with the R header; the server's
    'reply (p=wrtRcode) then adds the code and the script node
    <Fact>
    Public Sub WritingRCodeForATableWritesTheScriptHeader()
        UI.Run(Sub()
                   Dim d As String = OpenTables(1, "t1.htm")
                   Dim tv As TreeView = F.MainFrame.trvw
                   Assert.Equal("t1.R t1.htm", Kids(tv.Nodes(2)))
                   tv.SelectedNode = tv.Nodes(2)
                   F.MainFrame.wrtCode4theTable0()
                   Assert.Equal(0, F.a0.RwrtNrun)
                   Assert.Equal({Path.Combine(d, "t1", "t1.R")}, Directory.GetFiles(Path.Combine(d, "t1")))
                   Dim r As String = File.ReadAllText(Path.Combine(d, "t1", "t1.R"))
                   Assert.StartsWith("R.Version4RUN<-343;", r)
                   Assert.Contains("setwd(""" & d & "/t1"")", r)
                   Assert.Equal(0, tv.Nodes(2).Nodes.Count)
               End Sub)
    End Sub

    'Run / Re-run: the earlier outputs and their node go, the script stays, and R is started through R.bat
    <Fact>
    Public Sub RunningATableDropsItsEarlierOutputs()
        UI.Run(Sub()
                   Dim d As String = OpenTables(1, "t1.htm", "t1.log")
                   Dim tv As TreeView = F.MainFrame.trvw
                   tv.SelectedNode = tv.Nodes(2).Nodes(0)
                   F.MainFrame.runCode()
                   Assert.Equal({Path.Combine(d, "t1", "t1.R")}, Directory.GetFiles(Path.Combine(d, "t1")))
                   Assert.Equal("t1.R", Kids(tv.Nodes(2)))
                   Dim s As String = F.a0.wkpath & "\t1\t1"
                   Assert.Equal(F.a0.msdpath & "\R343\bin\" & F.a0.osbitstr & "\R CMD BATCH --vanilla """ & s & ".R"" """ & s & ".log""",
                                File.ReadAllText(F.a0.myPath0 & "\R.bat").TrimEnd())
               End Sub)
    End Sub

    'View Log shows the log line by line, whether R ended its lines with LF or CR LF
    <Fact>
    Public Sub ViewLogShowsTheLogLineByLine()
        UI.Run(Sub()
                   Dim d As String = OpenTables(1, "t1.log")
                   F.MainFrame.trvw.SelectedNode = F.MainFrame.trvw.Nodes(2).Nodes(0)
                   F.MainFrame.viewCodeLog()
                   Assert.Equal("a" & vbCrLf & "b" & vbCrLf, F.MainFrame.txtview.Text)
                   File.WriteAllText(Path.Combine(d, "t1", "t1.log"), "c" & vbCrLf & "d")
                   F.MainFrame.viewCodeLog()
                   Assert.Equal("c" & vbCrLf & "d", F.MainFrame.txtview.Text)
               End Sub)
    End Sub

    'Delete (the code, after a Yes) and Delete the Table/Graph (its entry, folder and node)
    <Fact>
    Public Sub DeletingTheCodeOrTheTable()
        UI.Run(Sub()
                   Dim d As String = OpenTables(2, "t1.htm")
                   Dim tv As TreeView = F.MainFrame.trvw
                   tv.SelectedNode = tv.Nodes(2).Nodes(0)
                   UI.Answers.Enqueue(DialogResult.No)
                   F.MainFrame.deleteCode()
                   Assert.Equal(2, Directory.GetFiles(Path.Combine(d, "t1")).Length)
                   UI.Answers.Enqueue(DialogResult.Yes)
                   F.MainFrame.deleteCode()
                   Assert.Empty(Directory.GetFiles(Path.Combine(d, "t1")))
                   Assert.Equal(0, tv.Nodes(2).Nodes.Count)

                   tv.SelectedNode = tv.Nodes(2)
                   UI.Answers.Enqueue(DialogResult.Yes)
                   F.MainFrame.deleteSelectedTable()
                   Assert.Equal(1, F.a0.ntable)
                   Assert.StartsWith("Table 2" & Chr(0) & "t2", F.a0.strtbtitle(1))
                   Assert.Equal("", F.a0.strtbtitle(2))
                   Assert.False(Directory.Exists(Path.Combine(d, "t1")))
                   Assert.Equal(3, tv.Nodes.Count)
                   Assert.Equal("Table 2", tv.Nodes(2).Text)
                   Assert.Equal("t2.R", Kids(tv.Nodes(2)))
               End Sub)
    End Sub

    'dragging a table onto another puts it there, with its nodes; the project and data nodes stay
    <Fact>
    Public Sub DraggingATableReordersTheTables()
        UI.Run(Sub()
                   OpenTables(3)
                   Dim tv As TreeView = F.MainFrame.trvw
                   Dim drop = Sub(src As TreeNode, dst As TreeNode)
                                  Dim p As Point = tv.PointToScreen(New Point(dst.Bounds.X + 2, dst.Bounds.Y + dst.Bounds.Height \ 2))
                                  F.MainFrame.trvw_DragDrop(tv, New DragEventArgs(New DataObject(src), 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move))
                              End Sub
                   Dim order = Function() String.Join(",", Enumerable.Range(1, 3).Select(Function(i) Split(F.a0.strtbtitle(i), Chr(0))(0) & "/" & tv.Nodes(i + 1).Text & "/" & Kids(tv.Nodes(i + 1))))
                   tv.SelectedNode = tv.Nodes(0)
                   drop(tv.Nodes(4), tv.Nodes(2))
                   Assert.Equal("Table 3/Table 3/t3.R,Table 1/Table 1/t1.R,Table 2/Table 2/t2.R", order())
                   drop(tv.Nodes(2), tv.Nodes(4))
                   Assert.Equal("Table 1/Table 1/t1.R,Table 2/Table 2/t2.R,Table 3/Table 3/t3.R", order())
                   drop(tv.Nodes(1), tv.Nodes(3))
                   Assert.Equal("Table 1/Table 1/t1.R,Table 2/Table 2/t2.R,Table 3/Table 3/t3.R", order())
                   Assert.Equal(5, tv.Nodes.Count)
               End Sub)
    End Sub

    'the plot menu shows for a table's .html plot only
    <Fact>
    Public Sub ThePlotMenuShowsOnHtmlPlots()
        UI.Run(Sub()
                   OpenTables(1, "t1.html")
                   Dim tv As TreeView = F.MainFrame.trvw
                   Assert.Equal("t1.R t1.html", Kids(tv.Nodes(2)))
                   tv.SelectedNode = tv.Nodes(2).Nodes(1)
                   Assert.True(F.MainFrame.menuGraph.Available)
                   tv.SelectedNode = tv.Nodes(2).Nodes(0)
                   Assert.False(F.MainFrame.menuGraph.Available)
               End Sub)
    End Sub

    'ShowOutputFile: text in view_text, .xls in dataview (no Excel here), images on a page of view_webshow
    <Fact>
    Public Sub OutputsOpenInTheirViewers()
        UI.Run(Sub()
                   Dim d As String = OpenTables(1, "t1.txt", "t1_1.png", "t1_2.png")
                   Dim t1 As String = Path.Combine(d, "t1")
                   F.MainFrame.ShowOutputFile(Path.Combine(t1, "t1.txt"))
                   Assert.True(F.view_text.Visible)
                   Assert.Equal(Path.Combine(t1, "t1.txt"), F.view_text.Text)
                   Assert.Equal("a" & vbCrLf & "b" & vbCrLf, F.view_text.txt.Text)

                   File.WriteAllText(Path.Combine(t1, "t1.xls"), "ID" & vbTab & "AGE" & vbCrLf & "1" & vbTab & "40" & vbCrLf & "2" & vbTab & "43" & vbCrLf)
                   F.MainFrame.ShowOutputFile(Path.Combine(t1, "t1.xls"))
                   Assert.True(F.dataview.Visible)
                   Assert.Equal(2, F.dataview.lstdata.Items.Count)

                   'a table's image: a page of all its images in the table's folder
                   F.MainFrame.trvw.SelectedNode = F.MainFrame.trvw.Nodes(2).Nodes(0)
                   F.MainFrame.ShowOutputFile(Path.Combine(t1, "t1_2.png"))
                   Dim page As String = File.ReadAllText(Path.Combine(t1, "tmp.htm"))
                   Assert.Equal(2, Split(page, "<img src=").Length - 1)
                   Assert.Contains("t1_1.png""", page)
                   Assert.Contains("t1_2.png""", page)
                   'an image with no table selected: a page of its own beside it
                   Dim pic As String = Path.Combine(d, "pics", "p.png")
                   Directory.CreateDirectory(Path.GetDirectoryName(pic))
                   File.WriteAllText(pic, "")
                   F.MainFrame.trvw.SelectedNode = Nothing
                   F.MainFrame.ShowOutputFile(pic)
                   Assert.Contains("<img src=""" & pic & """", File.ReadAllText(Path.Combine(d, "pics", "tmp.htm")))
               End Sub)
    End Sub

    'web tools (a table index of 700 and up), account pages (W_) and help open their windows;
    'the main window stays open until the server answers the logout
    <Fact>
    Public Sub WebToolsAccountPagesAndHelpOpenTheirWindows()
        UI.Run(Sub()
                   SignIn()
                   F.MainFrame.act2menuItemName("U_700_webtools")
                   Assert.True(F.webtools.Visible)
                   Assert.Equal(700, F.webtools.webToolsidx)
                   F.webtools.menuHelp.PerformClick()
                   Assert.True(F.view_webshow.Visible)
                   F.MainFrame.act2menuItemName("W_myaccount")
                   Assert.True(F.webshow.Visible)
                   F.MainFrame.Close()
                   Assert.True(F.MainFrame.Visible)
                   Assert.Empty(UI.Messages)
               End Sub)
    End Sub
End Class
