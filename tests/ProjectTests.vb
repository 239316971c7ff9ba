Imports System.ComponentModel
Imports System.IO.Compression

'The Project jobs: the menu, open, save, new project and update data, clean, imports, website and zip.
Public Class ProjectTests
    ''' <summary>
    ''' Field separator inside one .ini line, the same Chr(0) that WriteProject joins fields with.
    ''' Splitting a line on it gives back the fields, as the label check near the end does.
    ''' </summary>
    Private Shared ReadOnly z As String = Chr(0)

    'Mono has no cmd.exe and no browser: Process.Start of R.bat (runRprogram) or of a page fails there,
    'where Windows starts R or shows the page
    Private Shared Sub NotHere(ByVal a As Action)
        ' xUnit's Assert.Throws matches the exact type, so a subclass of Win32Exception, or no
        ' exception at all where the process starts, fails the test.
        Assert.Throws(Of Win32Exception)(a)
    End Sub

    'the program's file dialog (Mono's own form) answered with a file name and Open
    Private Shared Sub PickFile(ByVal file As String)
        ' The handler fills the first editable combo box (DropDown style) with the file name and
        ' clicks the button captioned Open. First throws if the dialog has no such control, so a
        ' changed dialog layout shows up as an error rather than a silent pass.
        UI.OnDialog = Function(f As Form)
                          f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                          f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                          Return True
                      End Function
    End Sub

    Private Shared Function IsOpen(ByVal t As Type) As Boolean
        ' Matches the exact form type (Is, not a subclass) and needs Visible, so a form that was
        ' hidden but is still in OpenForms counts as closed.
        Return Application.OpenForms.Cast(Of Form).Any(Function(f) f.GetType Is t AndAlso f.Visible)
    End Function

    'PROJ1 with a table "Table 1" (folder t1) and a data step "step1", each with its files; age2 adds
    'the derived variable AGE2
    Private Shared Function FullProject(Optional ByVal age2 As Boolean = False) As String
        ' Starts from WriteProject's .ini and edits it line by line. The indexes below rely on
        ' that array's fixed layout.
        Dim ini As String = WriteProject(), d As String = Path.GetDirectoryName(ini)
        Dim l As List(Of String) = File.ReadAllLines(ini).ToList()
        If age2 Then
            ' Index 7 is WriteProject's "3 z 3 z TRUE" line. Its second number goes from 3 to 4
            ' because one derived-variable row is inserted right after it, which pushes "1 3" from
            ' index 8 to 9.
            l(7) = "3" & z & "4" & z & "TRUE"
            l.Insert(8, "AGE2" & z & "0" & z & "" & z & "AGE2<-AGE*AGE" & z & "Age squared" & z & "")
        End If
        ' Finds the exact "0<tab>0" line: index 19 in a plain project, 20 with AGE2. If the line
        ' is missing, IndexOf returns -1 and l(-1) throws.
        Dim i As Integer = l.IndexOf("0" & vbTab & "0")
        ' The two zeros become 1 and 1, one for each entry added below: a table row ("Table 1",
        ' folder t1) and a step row ("step1"), each followed by two blank lines.
        l(i) = "1" & vbTab & "1"
        l.InsertRange(i + 1, {"Table 1" & z & "t1" & z & "8" & z & "d8_varstat", "", "", "41" & z & "step1" & z & "41" & z & "d3_dtadd", "", ""})
        ' WriteAllLines ends each line with the platform's newline, not the vbCrLf that
        ' WriteProject used.
        File.WriteAllLines(ini, l)
        ' Paths use forward slashes. Path.Combine keeps them, and each file's folder is created
        ' before the file is written. The content "x" only makes the file exist.
        For Each f As String In {"t1/t1.R", "t1/t1.htm", "datastep/step1.R", "datastep/step1.htm"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(d, f)))
            File.WriteAllText(Path.Combine(d, f), "x")
        Next
        Return ini
    End Function

    <Fact>
    Public Sub ProjectMenuItemsReachTheirJobs()
        UI.Run(Sub()
                   SignIn()
                   Dim mf = F.MainFrame
                   ' With no project open yet, import and save start out disabled.
                   Assert.False(mf.project_importINI.Enabled)
                   Assert.False(mf.project_save.Enabled)
                   mf.project_new.PerformClick()
                   Assert.True(F.a1_newproject.Visible)
                   F.a1_newproject.Close()
                   mf.project_open.PerformClick()
                   Assert.True(F.a1_openproject.Visible)

                   ' A real project has to be open before save becomes enabled.
                   Dim ini As String = WriteProject()
                   OpenProject(ini)
                   Assert.True(mf.project_save.Enabled)
                   Dim dialog As String = ""
                   ' Records the title of whatever dialog appears and cancels it, so the import
                   ' reaches the dialog without reading a file.
                   UI.OnDialog = Function(f As Form)
                                     dialog = f.Text : f.DialogResult = DialogResult.Cancel
                                     Return True
                                 End Function
                   mf.project_importINI.PerformClick()
                   Assert.Equal("Open", dialog)
                   mf.txtprojdesp.Text = "Changed"
                   mf.project_save.PerformClick()
                   ' The save message joins the folder and the .ini name with a backslash, even
                   ' where the platform separator differs.
                   Assert.Equal({Path.GetDirectoryName(ini) & "\PROJ1.ini Saved!"}, UI.Messages)
                   mf.txtprojdesp.Text = "Again"
                   ' The description changed again after the save, so exit asks to save. Cancel is
                   ' queued before the click so the program stays open, and the question is the
                   ' second message.
                   UI.Answers.Enqueue(DialogResult.Cancel)
                   mf.project_exit.PerformClick()
                   Assert.Equal("Do you want to save current project?", UI.Messages(1))
                   'a server menu item
                   UI.Answers.Enqueue(DialogResult.No)
                   ' A server menu item ("S_" prefix) reaches the same open form as the menu. The
                   ' still-unsaved change raises a third question, which the queued No answers.
                   mf.act2menuItemName("S_Me_openproject")
                   Assert.True(F.a1_openproject.Visible)
                   Assert.Equal(3, UI.Messages.Count)
                   F.a1_openproject.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenedProjectShowsItsTreeListsAndPanelAndIsListedNextTime()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = FullProject(), d As String = Path.GetDirectoryName(ini), mf = F.MainFrame
                   'as R writes it: more rows than the list lays out at first, a blank line ending each frequency block
                   File.AppendAllText(Path.Combine(d, "data.dst"), String.Concat(Enumerable.Repeat("  Value  N" & vbLf & "  41  2" & vbLf & vbLf, 4)))
                   OpenProject(ini)
                   Assert.Equal("PROJ1", mf.trvw.Nodes(0).Text)
                   ' Nodes(0) is the project and Nodes(1) holds the data steps (step1 is its third
                   ' child). The table takes its own top-level node, with its two files as
                   ' children in the order FullProject wrote them.
                   Assert.Equal("Table 1", mf.trvw.Nodes(2).Text)
                   Assert.Equal({"t1.R", "t1.htm"}, mf.trvw.Nodes(2).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                   Assert.Equal("step1", mf.trvw.Nodes(1).Nodes(2).Text)
                   Assert.Equal(3, mf.varvw.Items.Count)
                   Assert.Equal(22, mf.dstvw.Items.Count)
                   'a variable chosen in the list scrolls the drawn distribution list to its block
                   mf.varvw.Items(2).Selected = True
                   ' Selecting AGE, the third variable, selects the header line of AGE's block in
                   ' the distribution list. The selection goes by the block's title line "AGE  Age
                   ' in years".
                   Assert.Equal({"AGE  Age in years"}, mf.dstvw.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.Text))
                   ' The panel is filled from the .ini's first two lines and the .dst header:
                   ' name, description, folder, data name, 4 observations, 3 variables.
                   Assert.Equal({"PROJ1", "A test project", d, "data", "4", "3"}, {mf.txtprojname.Text, mf.txtprojdesp.Text, mf.txtwkpath.Text, mf.txtssdname.Text, mf.txtnobs.Text, mf.txtnvar.Text})
                   Assert.False(F.a1_openproject.Visible)

                   'each save writes the recent projects into the settings file and lists them; the next start reads them
                   mf.project_save.PerformClick()
                   ' A second project in its own temp folder. After both saves, the most recently
                   ' saved project is listed first.
                   Dim d2 As String = Path.GetDirectoryName(WriteProject())
                   OpenProject(d2 & "\PROJ1.ini")
                   mf.project_save.PerformClick()
                   mf.project_open.PerformClick()
                   Assert.Equal({d2 & "\PROJ1.ini", d & "\PROJ1.ini"}, F.a1_openproject.lstrecentprojects.Items.Cast(Of String).Take(2))
                   F.a1_openproject.Close()
                   ' Clearing the count first makes chkMsdfile rebuild the list from the settings
                   ' file alone. The list then starts at index 1, so Skip(1) drops slot 0.
                   F.a0.noldproject = 0
                   Global.RenvaVex.allsubs.chkMsdfile()
                   Assert.Equal({d2 & "\PROJ1.ini", d & "\PROJ1.ini"}, F.a0.oldproject.Skip(1).Take(2))
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenAnswersAMissingDstOrDataFileAndCopiesTheDataOfAMovedProject()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = WriteProject(), d As String = Path.GetDirectoryName(ini)
                   ' Renaming the .dst away rather than deleting it lets the same project be
                   ' opened again once it is moved back.
                   File.Move(Path.Combine(d, "data.dst"), Path.Combine(d, "x.dst"))
                   OpenProject(ini)
                   Assert.StartsWith("Please move the .dst file: " & d & "\data.dst", UI.Messages(0))
                   File.Move(Path.Combine(d, "x.dst"), Path.Combine(d, "data.dst"))
                   File.Move(Path.Combine(d, "data.Rdata"), Path.Combine(d, "x.Rdata"))
                   OpenProject(ini)
                   ' A missing data file gives the second message. The first message, about the
                   ' .dst, is still at index 0.
                   Assert.Equal("Data file: " & d & "\data.Rdata not found!", UI.Messages(1))
                   File.Move(Path.Combine(d, "x.Rdata"), Path.Combine(d, "data.Rdata"))

                   'the project moved to d2 from a folder that is gone; its data stayed in d
                   Dim d2 As String = Path.Combine(d, "moved"), ini2 As String = Path.Combine(d, "moved", "PROJ1.ini")
                   Directory.CreateDirectory(d2)
                   File.Copy(Path.Combine(d, "data.dst"), Path.Combine(d2, "data.dst"))
                   ' Only the first field of the path line is followed directly by z. The line "d
                   ' z d\data z data.dst" becomes "d\gone z d\data z data.dst", so the project
                   ' folder points at a missing folder while the data path stays valid.
                   File.WriteAllText(ini2, File.ReadAllText(ini).Replace(d & z, d & "\gone" & z))
                   OpenProject(ini2)
                   ' Opening the moved project adds no message: the data is copied from the old
                   ' data path into the .ini's own folder, and the work path becomes that folder.
                   Assert.Equal(2, UI.Messages.Count)
                   Assert.True(File.Exists(Path.Combine(d2, "data.Rdata")))
                   Assert.Equal(d2, F.MainFrame.txtwkpath.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesTheIniThatOpenReadsBack()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = WriteProject(), mf = F.MainFrame
                   OpenProject(ini)
                   ' Right after open, the panel matches the .ini, so iniChanged reports no change
                   ' until a field is edited.
                   Assert.False(mf.iniChanged())
                   mf.txtprojdesp.Text = "Changed"
                   Assert.True(mf.iniChanged())
                   mf.saveproject()
                   OpenProject(ini)
                   Assert.Equal("Changed", F.a0.projdesp)
                   ' sltvars is the .ini line "1 3" read back unchanged, which shows that a save
                   ' keeps the lines it does not edit.
                   Assert.Equal("1 3", F.a0.sltvars)
                   Assert.Equal(2, mf.varvw.sltrows)

                   'an unsaved change left in _tmp.inm is offered at the next open
                   mf.txtprojdesp.Text = "Unsaved"
                   UI.Messages.Clear()
                   ' Called for what it writes, not for its result: the unsaved description is
                   ' left in _tmp.inm.
                   mf.iniChanged()
                   ' Moves the .ini's write time a minute back, to before the change iniChanged
                   ' just recorded, so the open finds unsaved work to offer.
                   File.SetLastWriteTime(ini, Now.AddMinutes(-1))
                   UI.Answers.Enqueue(DialogResult.Yes)
                   OpenProject(ini)
                   Assert.Equal("Found unsaved project .ini file, do you want to recover from it?", UI.Messages(0))
                   ' Yes restores the unsaved description instead of the one saved in the .ini.
                   Assert.Equal("Unsaved", F.a0.projdesp)
               End Sub)
    End Sub

    <Fact>
    Public Sub NewAndOpenAskToSaveAChangedProject()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = WriteProject(), mf = F.MainFrame
                   OpenProject(ini)
                   mf.txtprojdesp.Text = "Changed"
                   UI.Answers.Enqueue(DialogResult.Cancel)
                   ' Cancel on the save question stops newproject before its form appears.
                   mf.newproject()
                   Assert.Equal({"Do you want to save current project?"}, UI.Messages)
                   Assert.False(IsOpen(GetType(Global.RenvaVex.a1_newproject)))
                   UI.Answers.Enqueue(DialogResult.Yes)
                   ' Yes saves first: the .ini then holds "PROJ1 z Changed". Only after that does
                   ' the open form show, and the second message is that save's.
                   mf.openproject()
                   Assert.Equal(2, UI.Messages.Count)
                   Assert.Contains("PROJ1" & z & "Changed", File.ReadAllText(ini))
                   Assert.True(F.a1_openproject.Visible)
                   F.a1_openproject.Close()
               End Sub)
    End Sub

    'the project panel's "Save the Changes": the name and the data folder are checked
    <Fact>
    Public Sub PanelSaveChecksTheNameAndTheDataFolder()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = WriteProject(), d As String = Path.GetDirectoryName(ini), mf = F.MainFrame
                   OpenProject(ini)
                   ' Selecting the project node fills the panel that "Save the Changes" reads.
                   mf.nodeProjectSelected()
                   ' A name with a space is refused, and the field goes back to the saved name.
                   mf.txtprojname.Text = "my proj"
                   mf.btnSaveChange.PerformClick()
                   Assert.Equal("Invalid project name!", UI.Messages(0))
                   Assert.Equal("PROJ1", mf.txtprojname.Text)
                   ' The temp folder has no data.Rdata, so the folder is refused and the field
                   ' goes back to d.
                   mf.txtssdpath.Text = Path.GetTempPath()
                   mf.btnSaveChange.PerformClick()
                   Assert.Equal("data.Rdata does not found in " & Path.GetTempPath(), UI.Messages(1))
                   Assert.Equal(d, mf.txtssdpath.Text)
                   mf.txtprojdesp.Text = "From the panel"
                   ' A valid edit adds no message, shows the saved label, updates the description,
                   ' and lists the .ini in the settings file named by msdFName.
                   mf.btnSaveChange.PerformClick()
                   Assert.Equal(2, UI.Messages.Count)
                   Assert.True(mf.lblsaved.Visible)
                   Assert.Equal("From the panel", F.a0.projdesp)
                   Assert.Contains(d & "\PROJ1.ini", File.ReadAllText(F.a0.msdFName))
               End Sub)
    End Sub

    'a folder's data files, the default name, the format, the _dst.R script; R would then write the .dst
    <Fact>
    Public Sub NewProjectWritesTheDstScriptForTheChosenData()
        UI.Run(Sub()
                   SignIn()
                   Dim d As String = Path.GetDirectoryName(WriteProject()), np = F.a1_newproject
                   File.WriteAllText(Path.Combine(d, "study.csv"), "ID,SEX,AGE" & vbLf & "1,1,30" & vbLf & "2,2,41" & vbLf)
                   File.WriteAllText(Path.Combine(d, "notes.doc"), "")
                   ' With PROJ1 as the only recent project, the new-project form proposes PROJ2.
                   F.a0.noldproject = 1 : F.a0.oldproject(1) = d & "\PROJ1.ini"
                   F.MainFrame.act2menuItemName("S_Me_newproject")
                   Assert.Equal("PROJ2", np.txtprojname.Text)
                   ' The folder browser starts at the preset path, and the handler only clicks OK,
                   ' so the chosen folder is d.
                   np.FolderBrowserDialog1.SelectedPath = d
                   UI.OnDialog = Function(f As Form)
                                     f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                     Return True
                                 End Function
                   np.btnbrowsewkpath.PerformClick()
                   Assert.Equal(d, np.txtwkpath.Text)
                   ' Only data files are offered. notes.doc, data.dst and PROJ1.ini are left out,
                   ' and data.Rdata comes before study.csv.
                   Assert.Equal({Path.Combine(d, "data.Rdata"), Path.Combine(d, "study.csv")}, np.txtssdname.Items.Cast(Of String))
                   np.txtssdname.Text = Path.Combine(d, "study.csv")
                   ' The click writes study_dst.R and sets the format to CSV before it fails to
                   ' start R.
                   NotHere(Sub() np.btnopen.PerformClick())
                   Assert.Equal("CSV", np.ssdformat)
                   Dim r() As String = File.ReadAllLines(Path.Combine(d, "study_dst.R"))
                   Assert.Equal("R.Version4RUN<-343; #doBy R.oo#;", r(0))
                   Assert.Contains("setwd(""" & d & """)", r)
                   Assert.Contains("inFile<-""" & d & "/study.csv""", r)
                   Assert.Contains("EmpowerStatsR<-readEPD(inFile,""CSV"")", r)
                   Assert.Contains("save(EmpowerStatsR, file=""study.Rdata"")", r)
                   ' The three lines that start two lines after the save line set the output .dst
                   ' path, the data file name and the folder. Paths in the script use forward
                   ' slashes.
                   Assert.Equal({"outfile<-""" & d & "/study.dst""", "datatxt<-""study.csv""", "pathtxt<-""" & d & """"}, r.Skip(Array.IndexOf(r, "save(EmpowerStatsR, file=""study.Rdata"")") + 2).Take(3))

                   'stands where R would: the .dst that createDST writes (the tests' markers); Open, and
                   '"No" to overwriting it, opens the project on it
                   File.Copy(Path.Combine(d, "data.dst"), Path.Combine(d, "study.dst"))
                   ' Answering No keeps the existing study.dst and opens the project on it, so the
                   ' name, data name and variable count come from the tests' .dst.
                   UI.Answers.Enqueue(DialogResult.No)
                   np.btnopen.PerformClick()
                   Assert.EndsWith("study.dst exist, do you want to overwrite it?", UI.Messages.Last())
                   Assert.Equal({"PROJ2", "study", "3"}, {F.MainFrame.txtprojname.Text, F.a0.ssdname, F.MainFrame.txtnvar.Text})
                   Assert.False(IsOpen(GetType(Global.RenvaVex.a1_newproject)))

                   'a .dst cut short before its header ends is read to its end, not on and on
                   Dim a As Global.RenvaVex.a0 = F.a0
                   ' The first five lines stop at "N of vars:" and never reach the header-end
                   ' marker. The 10-second Wait makes a readdst that loops forever fail the test
                   ' instead of hanging it.
                   File.WriteAllLines(Path.Combine(d, "study.dst"), File.ReadAllLines(Path.Combine(d, "data.dst")).Take(5))
                   Assert.True(Threading.Tasks.Task.Run(Function() a.readdst(True)).Wait(10000))
               End Sub)
    End Sub

    <Fact>
    Public Sub NewProjectConvertsExcelAndEpiDataFilesToText()
        UI.Run(Sub()
                   SignIn()
                   Dim d As String = Path.GetDirectoryName(WriteProject()), np = F.a1_newproject
                   ' Row 1 holds inline strings (ID, SCORE) and row 2 holds plain numbers (1, 7).
                   ' The converted text keeps both rows as tab-separated cells.
                   WriteXlsx(Path.Combine(d, "scores.xlsx"), "<row r=""1""><c r=""A1"" t=""inlineStr""><is><t>ID</t></is></c><c r=""B1"" t=""inlineStr""><is><t>SCORE</t></is></c></row><row r=""2""><c r=""A2""><v>1</v></c><c r=""B2""><v>7</v></c></row>")
                   ' One record, "  142!", which the conversion splits into ID 1 and AGE 42, as
                   ' the converted file shows.
                   File.WriteAllText(Path.Combine(d, "visits.rec"), "2 1" & vbLf & "ID         1  1  7  1 10  0  3  7 Id" & vbLf & "AGE        1  2  7  1 10  0  2  7 Age" & vbLf & "  142!" & vbLf)
                   F.MainFrame.newproject()
                   np.txtwkpath.Text = d
                   np.txtssdname.Text = Path.Combine(d, "scores.xlsx")
                   ' Yes to the Excel question converts the file to scores.txt. The script then
                   ' reads the .txt as TAB, not the .xlsx.
                   UI.Answers.Enqueue(DialogResult.Yes)
                   NotHere(Sub() np.btnopen.PerformClick())
                   Assert.Equal("The data file is an Excel file, do you want Empower(R) to convert it to tab delimited text file?", UI.Messages(0))
                   Assert.Equal({"ID" & vbTab & "SCORE", "1" & vbTab & "7"}, File.ReadAllLines(Path.Combine(d, "scores.txt")))
                   Assert.Contains("inFile<-""" & d & "/scores.txt""", File.ReadAllLines(Path.Combine(d, "scores_dst.R")))
                   Assert.Contains("EmpowerStatsR<-readEPD(inFile,""TAB"")", File.ReadAllLines(Path.Combine(d, "scores_dst.R")))

                   np.txtssdname.Text = Path.Combine(d, "visits.rec")
                   ' The .rec file is converted without asking. The message reports the output
                   ' with a forward slash, and the script again reads TAB.
                   NotHere(Sub() np.btnopen.PerformClick())
                   Assert.Contains("Epidata .rec file was converted to: " & d & "/visits.txt (tab delimited)", UI.Messages)
                   Assert.Equal({"ID" & vbTab & "AGE", "1" & vbTab & "42"}, File.ReadAllLines(Path.Combine(d, "visits.txt")))
                   Assert.Contains("EmpowerStatsR<-readEPD(inFile,""TAB"")", File.ReadAllLines(Path.Combine(d, "visits_dst.R")))
                   np.Close()
               End Sub)
    End Sub

    'Update source data: the open project's name and folder are kept, and its derived variables come back
    <Fact>
    Public Sub UpdateDataKeepsTheProjectAndItsDerivedVariables()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = FullProject(True), d As String = Path.GetDirectoryName(ini), np = F.a1_newproject
                   OpenProject(ini)
                   File.WriteAllText(Path.Combine(d, "new.csv"), "ID,SEX,AGE" & vbLf & "1,1,30" & vbLf)
                   ' Placed beforehand to show that an update does not ask about overwriting: no
                   ' such question appears, and new.dst is gone after the click.
                   File.Copy(Path.Combine(d, "data.dst"), Path.Combine(d, "new.dst"))
                   F.MainFrame.act2menuItemName("S_Me_updateData")
                   ' In update mode the form is retitled and keeps the open project's name, with
                   ' the name field disabled, and its folder.
                   Assert.Equal({"Update source data", "PROJ1", d, "False"}, {np.Text, np.txtprojname.Text, np.txtwkpath.Text, np.txtprojname.Enabled.ToString})
                   np.txtssdname.Text = Path.Combine(d, "new.csv")
                   UI.Messages.Clear()
                   NotHere(Sub() np.btnopen.PerformClick())
                   Assert.DoesNotContain(UI.Messages, Function(m) m.Contains("overwrite"))
                   Assert.False(File.Exists(Path.Combine(d, "new.dst")))
                   'stands where R would: the .dst of the new data; getData2dst then opens the project on it
                   File.Copy(Path.Combine(d, "data.dst"), Path.Combine(d, "new.dst"))
                   np.openProject()
                   Assert.Equal({"PROJ1", "new"}, {F.a0.projname, F.a0.ssdname})
                   ' SubItems(2) holds the variable name. AGE2 comes back after the three
                   ' variables of the new data.
                   Assert.Equal("ID SEX AGE AGE2", String.Join(" ", F.MainFrame.varvw.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text)))
               End Sub)
    End Sub

    <Fact>
    Public Sub CleanAndImportDerivedVariablesAndLabels()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = FullProject(), d As String = Path.GetDirectoryName(ini), mf = F.MainFrame
                   OpenProject(ini)
                   Directory.CreateDirectory(Path.Combine(d, "old1"))
                   File.WriteAllText(Path.Combine(d, "datastep", "junk.txt"), "")
                   File.WriteAllText(Path.Combine(d, "x_ssd_contents.txt"), "")
                   mf.nodeProjectSelected()
                   ' Three Yes answers, one for each item offered for deletion: the junk file, the
                   ' old1 folder and the contents file.
                   For i As Integer = 1 To 3
                       UI.Answers.Enqueue(DialogResult.Yes)
                   Next
                   mf.btncleanproject.PerformClick()
                   ' Turns forward slashes into backslashes, so messages and expected paths
                   ' compare the same whichever separator the program used.
                   Dim bs = Function(m As String) m.Replace("/", "\")
                   ' In the expected order only the second item, old1, is a folder, given by bare
                   ' name and worded "Delete directory ". Each message ends with a full-width
                   ' question mark.
                   Assert.Equal({bs(d & "\datastep\junk.txt"), "old1", bs(d & "\x_ssd_contents.txt")}.Select(Function(m, i) If(i = 1, "Delete directory ", "Delete ") & m & "？"),
                                UI.Messages.Select(bs))
                   ' Cleaning keeps the project's folders and the step's own files. Only the added
                   ' folder and files are removed.
                   Assert.Equal({"datastep", "t1"}, Directory.GetDirectories(d).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
                   Assert.False(File.Exists(Path.Combine(d, "x_ssd_contents.txt")))
                   Assert.True(File.Exists(Path.Combine(d, "datastep", "step1.R")))

                   'the derived variables of another project; one already there is not taken twice
                   Dim other As String = FullProject(True)
                   ' The same project is imported twice, once through the menu and once through
                   ' importini. AGE2 is added only once, which gives four variables.
                   PickFile(other)
                   mf.project_importINI.PerformClick()
                   PickFile(other)
                   mf.importini()
                   Assert.Equal(4, F.a0.nnv)
                   Assert.Equal("ID SEX AGE AGE2", String.Join(" ", mf.varvw.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text)))

                   ' The NOSUCH row names no variable of the project, so only the SEX row counts.
                   File.WriteAllText(Path.Combine(d, "labels.csv"), "SEX,Gender,1=Male|2=Female" & vbLf & "NOSUCH,x" & vbLf)
                   PickFile(Path.Combine(d, "labels.csv"))
                   UI.Messages.Clear()
                   mf.act2menuItemName("S_Me_importvlbl")
                   Assert.Equal({"1 variable labels were read from labels.csv"}, UI.Messages)
                   ' SEX's row keeps its name, type and codes. Only the label and the value
                   ' labels, separated by tabs, change.
                   Assert.Equal({"SEX", "2", "1" & vbTab & "2", "numeric", "Gender", "Male" & vbTab & "Female"}, Split(F.a0.vtxt(2), z))
               End Sub)
    End Sub

    'the website's files, and the website and the project packed by zip.exe of the data folder
    <Fact>
    Public Sub WebsiteIsWrittenAndZippedWithTheProject()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = FullProject(), d As String = Path.GetDirectoryName(ini), w As String = Path.Combine(d, "PROJ1_website"), mf = F.MainFrame
                   ' A stub zip.exe copied from four folders above the test binaries into myPath0.
                   ' It is overwritten if already there.
                   File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/zip.exe"), F.a0.myPath0 & "\zip.exe", True)
                   OpenProject(ini)
                   mf.nodeProjectSelected()
                   ' Before the website exists, its zip button is disabled.
                   Assert.False(mf.btnzipProjHtml.Enabled)
                   'writeMenuHTML's data page (R) does not run here; updateProjectHTM then shows index.html in the browser
                   NotHere(Sub() mf.btncreateProjHtml.PerformClick())
                   ' Ordinal order puts uppercase before '_' before lowercase. For example, 'P'
                   ' (80) < '_' (95) < 'i' (105), and "PROJ1." sorts before "PROJ1_" because '.'
                   ' (46) < '_'.
                   Assert.Equal({"PROJ1.htm", "PROJ1_variables.xls", "_MENU.htm", "index.html", "step1.R", "step1.htm", "t1.R", "t1.htm"},
                                Directory.GetFiles(w).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x, StringComparer.Ordinal))
                   Assert.Contains("<tr><td align=""left"">Data: </td><td>" & d & "\data.Rdata</td></tr>", File.ReadAllLines(Path.Combine(w, "PROJ1.htm")))
                   ' Variables with value labels get a name row with an empty code column, then
                   ' one row per code with an empty name column.
                   Assert.Equal({"Variable Name" & vbTab & "Code" & vbTab & "Label", "ID" & vbTab & vbTab & "Subject id", "SEX" & vbTab & vbTab & "Sex",
                                 vbTab & "1" & vbTab & "Man", vbTab & "2" & vbTab & "Woman", "AGE" & vbTab & vbTab & "Age in years"}, File.ReadAllLines(Path.Combine(w, "PROJ1_variables.xls")))

                   ' Selected again so the panel re-enables the zip button now that the website
                   ' folder exists.
                   mf.nodeProjectSelected()
                   UI.Messages.Clear()
                   mf.btnzipProjHtml.PerformClick()
                   ' This message ends with a full-width exclamation mark, while the project zip's
                   ' message uses an ASCII one.
                   Assert.Equal({d & "\PROJ1_website.zip created！"}, UI.Messages)
                   Using a As ZipArchive = ZipFile.OpenRead(Path.Combine(d, "PROJ1_website.zip"))
                       Assert.Contains("index.html", a.Entries.Select(Function(e) e.FullName))
                       ' The archive holds exactly the eight website files listed above.
                       Assert.Equal(8, a.Entries.Count)
                   End Using
                   mf.btnzipProjPath.PerformClick()
                   Assert.Equal(d & "\PROJ1.zip created!", UI.Messages(1))
                   Using a As ZipArchive = ZipFile.OpenRead(Path.Combine(d, "PROJ1.zip"))
                       Assert.Contains("PROJ1.ini", a.Entries.Select(Function(e) e.FullName))
                       ' Entry names use forward slashes, so the table's files keep their t1
                       ' folder inside the archive.
                       Assert.Contains("t1/t1.R", a.Entries.Select(Function(e) e.FullName))
                   End Using
                   File.Delete(F.a0.myPath0 & "\zip.exe")
                   ' PROJ1.zip, made by the step before, no longer exists afterwards. zipProject
                   ' removes the old archive even when zip.exe is missing.
                   mf.zipProject()
                   Assert.Equal("zip.exe not found!", UI.Messages(2))
                   Assert.False(File.Exists(Path.Combine(d, "PROJ1.zip")))
               End Sub)
    End Sub
End Class
