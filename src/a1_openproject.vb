''' <summary>
''' Drives the open-project dialog: the user picks an .ini file by typing, browsing or choosing from
''' a list, and openProject parses it with openProjectIniFile into the a0 fields before handing off
''' to MainFrame. The list shows either recently opened projects or the examples folder, switched by
''' iniloadindex. writemsd rewrites the settings file, whose first five lines are headers and whose
''' remaining lines are recent project paths, then calls readmsdProjects to reload that list.
''' openProjectIniFile reads the .ini strictly in line order, so each section's counts decide how
''' many following lines belong to it.
''' </summary>
Public Class a1_openproject
    ''' <summary>
    ''' Which list lstrecentprojects holds: 0 for recent projects, 1 for example projects; writemsd
    ''' also checks it to decide how the project list is written.
    ''' </summary>
    Dim iniloadindex As Integer

    Public Sub openProject()
        a0.a0_refresh(0)
        MainFrame.formload(0)
        ' Each step runs only if the one before succeeded: the .ini parse, then readdst, then the
        ' main form reload; the dialog hides only after all of them.
        If openProjectIniFile(txtprojectname.Text.Trim) Then
            If (a0.readdst(0)) Then
                MainFrame.formload(1)
                Me.Hide()
                Dim rv As Object = chkNewVar()
                ' rv is compared as text, so any non-empty result from chkNewVar is shown.
                If rv > "" Then
                    MsgBox(rv)
                End If
            End If
        End If

    End Sub

    Private Sub btnopen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnopen.Click
        openProject()
    End Sub


    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Me.Close()
        MainFrame.Focus()
    End Sub

    Private Sub btnbrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbrowse.Click

        ' Clearing FileName first means a cancelled dialog returns an empty name and the text box
        ' keeps its value.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Empower (*.ini)|*.ini"
        OpenFileDialog1.ShowDialog()
        Dim filen = OpenFileDialog1.FileName
        If Trim(filen) > "" Then
            txtprojectname.Text = filen
            txtprojectname.Select(txtprojectname.Text.Length, 0)
        End If

    End Sub

    Private Sub txtprojectname_lostfocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtprojectname.LostFocus
        ' A blank entry is allowed; only a non-empty path to a missing file is rejected and
        ' cleared.
        If Not IO.File.Exists(txtprojectname.Text.ToString) And txtprojectname.Text.ToString.Trim > "" Then
            MsgBox("File not found!")
            txtprojectname.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the parse reaches its end; a parse error or invalid path jumps to
    ''' label 100, which shows an error and calls a0.a0_refresh(1), while the early exits for
    ''' missing data or .dst files return False without that message.
    ''' </summary>
    Public Function openProjectIniFile(ByVal iniFname As String) As Boolean
        '   check if .dst file exists or  _tmp.inm files exists (ask for recovery)
        If Not IO.File.Exists(iniFname) Then
            MsgBox("File does not exist!")
            Return (0)
        End If
        ' A _tmp.inm beside the .ini is offered for recovery only when it is newer than the .ini
        ' and compare2ini returns 1; accepting swaps the file that gets parsed.
        Dim iniTXT = fname2path(iniFname) & "\_tmp.inm"
        If IO.File.Exists(iniTXT) Then
            If IO.File.GetLastWriteTime(iniTXT) > IO.File.GetLastWriteTime(iniFname) AndAlso _
             MainFrame.compare2ini(iniFname, iniTXT) = 1 Then
                If MsgBox("Found unsaved project .ini file, do you want to recover from it?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    iniFname = iniTXT
                End If
            End If
        End If

        a0.a0_refresh(0)
        Dim rv As Boolean = False

        Dim path1 As String = fname2path(iniFname)
        Dim fromexampleProj = False
        ' Projects inside the examples folder always read their data from that folder, whatever
        ' path the .ini records.
        If (StrComp(a0.myPath0 & "\RenvaVex_examples", path1, CompareMethod.Text) = 0) Then
            fromexampleProj = True
        End If
        Dim fss = New IO.StreamReader(iniFname, System.Text.Encoding.GetEncoding(rencode))

        Dim Str As String
        Dim Temp() As String
        Dim vstr() As String
        Dim nvstr As Integer
        Dim i As Integer
        nvstr = 0
        ' From here any runtime error, such as a missing field in Temp or a non-numeric count,
        ' lands at label 100 with rv still False.
        On Error GoTo 100

        '  line 1:   Project name   \0   Project description
        Str = fss.ReadLine()
        Temp = Split(Str, vbNullChar)
        a0.projname = Temp(0)
        a0.projdesp = Temp(1)


        '  line 2:   project path  \0   ssd file name (sasdatasets can be on a different directories and projects)
        Str = fss.ReadLine()
        Temp = Split(Str, vbNullChar)

        ' wkpath comes from where the .ini lies now, not from the path stored in the file, so a
        ' moved project still resolves.
        a0.wkpath = path1
        If Not IsValidString(a0.wkpath, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789.:\/_-") Then
            MsgBox("Invalid project path: " & a0.wkpath)
            GoTo 100
        End If
        a0.ssdpath = fname2path(Temp(1)) 'may be equal to wkpath
        If a0.ssdpath = "" Then
            a0.ssdpath = a0.wkpath
        End If
        a0.ssdname = fname2name(Temp(1))
        a0.dstname = fname2fname(Temp(2))
        '  file name may be changed when moving a project 

        If fromexampleProj Then
            a0.ssdpath = a0.myPath0 & "\RenvaVex_examples"
        ElseIf StrComp(path1, Temp(0), CompareMethod.Text) <> 0 Then
            'copy data to current directory  if data is in different directory than project
            If (a0.runpcR) Then
                ' The project has moved and runpcR is set: a data copy already next to the .ini is
                ' used without asking if the old data folder is gone, otherwise the user chooses.
                If (IO.File.Exists(a0.wkpath & "\" & a0.ssdname & ".Rdata")) Then
                    'new data exists
                    If Not IO.Directory.Exists(fname2path(Temp(1))) Then
                        'old data path no longer exist
                        a0.ssdpath = a0.wkpath
                    Else
                        Dim tstr = iniFname & " was from " & Temp(0) & ", and " & a0.ssdname & ".Rdata found in " & path1
                        tstr = tstr & vbCrLf & "Do you want to use " & a0.wkpath & "\" & a0.ssdname & ".Rdata?"
                        If MsgBox(tstr, MsgBoxStyle.YesNo, "Data location changed") = MsgBoxResult.Yes Then
                            a0.ssdpath = a0.wkpath
                        End If
                    End If
                Else
                    ' No local copy yet: copy it from the old location if that file still exists;
                    ' if neither exists the open stops.
                    If Not IO.File.Exists(a0.wkpath & "\" & a0.ssdname & ".Rdata") _
                        AndAlso IO.File.Exists(Temp(1) & ".Rdata") Then
                        'not copied yet and old data file exists
                        IO.File.Copy(Temp(1) & ".Rdata", a0.wkpath & "\" & a0.ssdname & ".Rdata")
                    End If
                    If Not IO.File.Exists(a0.wkpath & "\" & a0.ssdname & ".Rdata") Then
                        MsgBox("Please copy the original data file: " & Temp(1) & ".Rdata to " & a0.wkpath, , "Data file not found")
                        Exit Function
                    End If
                End If
            End If
        End If
        ' Whichever ssdpath was chosen above, the data file must exist there when runpcR is set.
        If (a0.runpcR) AndAlso Not (IO.File.Exists(a0.ssdpath & "\" & a0.ssdname & ".Rdata")) Then
            MsgBox("Data file: " & a0.ssdpath & "\" & a0.ssdname & ".Rdata not found!", , "Data file not found")
            Exit Function
        End If

        If Not (IO.File.Exists(a0.wkpath & "\" & a0.dstname)) Then
            MsgBox("Please move the .dst file: " & Temp(0) & "\" & Temp(2) & " to " & a0.wkpath, , ".dst file not found")
            Exit Function
        End If


        '   line 3   n: number of variables
        '               n lines of varibles
        Str = fss.ReadLine()
        ' This line gives n and exactly n variable lines follow; blank ones are skipped, so a0.nv
        ' can end below n.
        nvstr = Str

        a0.nv = 0
        For i = 1 To nvstr
            Str = Trim(fss.ReadLine())
            If Str > "" Then
                a0.nv = a0.nv + 1
                a0.vtxt(a0.nv) = Str
            End If
        Next

        ' loadednv turns False when a section lists entries but lacks the createNewVarbyR flag;
        ' the selection and table sections are then not read, yet the parse still returns True.
        Dim loadednv = True

        Dim ix As Integer

        ' pop up variables
        Str = fss.ReadLine()
        Temp = Split(Str, vbNullChar)
        ' The pop-up line is count, NUL, flag; a line without the flag is read as False.
        If UBound(Temp) > 0 Then
            a0.createNewVarbyR = Temp(1)
        Else
            a0.createNewVarbyR = False
        End If
        a0.npopslt = 0
        ix = Temp(0)
        ' Without the flag the listed lines are still read and discarded so the stream stays
        ' aligned with the next section.
        If a0.createNewVarbyR Then
            For i = 1 To ix
                Str = Trim(fss.ReadLine())
                If Str > "" Then
                    a0.npopslt = a0.npopslt + 1
                    a0.popslt(a0.npopslt) = Str
                End If
            Next
        Else
            If ix > 0 Then
                loadednv = False
            End If
            For i = 1 To ix
                fss.ReadLine()
            Next
        End If


        ' newly created  variables
        Str = fss.ReadLine()
        Temp = Split(Str, vbNullChar)
        If UBound(Temp) > 1 Then
            a0.createNewVarbyR = Temp(2)
        Else
            a0.createNewVarbyR = False
        End If
        a0.nnv = a0.nv
        ' This line is start, NUL, end, NUL, flag; for example 10, 12 and True means lines for
        ' variables 11 and 12 follow, so ix is 2.
        ix = Temp(1) - Temp(0)
        Dim loadednvadd = False
        If a0.createNewVarbyR Then
            For i = Temp(0) + 1 To Temp(1)
                Str = Trim(fss.ReadLine())
                If Str > "" Then
                    a0.nnv = a0.nnv + 1
                    a0.vtxt(a0.nnv) = Str
                Else
                    ' A blank new-variable line means fewer new variables were loaded than saved,
                    ' so the saved selection is rebuilt below.
                    loadednvadd = True
                End If

            Next
        Else
            If ix > 0 Then
                loadednv = False
            End If
            For i = 1 To ix
                fss.ReadLine()
            Next
        End If


        If loadednv Then
            Str = Trim(fss.ReadLine())
            ' Worked case: nv 10, nnv 12, saved selection "1 3 14": 1 and 3 are kept, 14 is
            ' dropped, then 11 and 12 are appended, giving "1 3 11 12".
            If loadednvadd And Str > "" Then
                Temp = Split(Str, " ")
                Str = ""
                For i = 0 To UBound(Temp)
                    If Temp(i) <= a0.nv Then
                        Str = Str & " " & Temp(i)
                    End If
                Next
                For i = a0.nv + 1 To a0.nnv
                    Str = Str & " " & i
                Next
                Str = Trim(Str)
            End If
            a0.sltvars = Str
            a0.yvar = fss.ReadLine()

            a0.xvar = fss.ReadLine()
            a0.covf = fss.ReadLine()
            a0.covp = fss.ReadLine()

            a0.colvar = fss.ReadLine()
            a0.byvar = fss.ReadLine()
            a0.geesubj = fss.ReadLine()
            a0.geetype = fss.ReadLine()

            'idx_?_groupby.categorical_colvar_if_binary_byvar.group2var
            Dim str1 As String
            ' Some files put two bindcov lines before the table counts; a non-numeric line here
            ' marks that layout, while a numeric one is the counts line itself.
            Str = fss.ReadLine()
            str1 = ""
            If Not IsNumeric(Str) Then
                'ver 1.27.8.29
                a0.bindcov1 = Str
                a0.bindcov2 = fss.ReadLine()
                str1 = fss.ReadLine()
            Else
                str1 = Str
            End If


            ' The counts line is tables, tab, graphs; "3" tab "2" reads 3 table blocks then 2
            ' graph blocks of three lines each, and a missing graph count means 0.
            vstr = Split(str1, vbTab)
            a0.ntable = vstr(0)
            If UBound(vstr) > 0 Then
                a0.ndtmg = vstr(1)
            Else
                a0.ndtmg = 0
            End If
            'ver 1.15:total number of windows=2*a0.ntable+1 for text, 2*a0.ndtmg for graphs, and  graph output start at 2 instead of 0
            For i = 1 To a0.ntable
                a0.strtbtitle(i) = fss.ReadLine()
                a0.strtbparm(i) = fss.ReadLine()
                a0.strtbvset(i) = fss.ReadLine()
            Next

            For i = 1 To a0.ndtmg
                a0.strtdtitle(i) = fss.ReadLine()
                a0.strtdparm(i) = fss.ReadLine()
                a0.strtdvset(i) = fss.ReadLine()
            Next

            a0.lastdate = fss.ReadLine() 'read .dst date
        End If

        rv = True
100:
        ' Reached both by normal flow and by error jumps; only rv tells them apart.
        If Not rv Then
            MsgBox("Wrong project (.ini) file!")
            a0.a0_refresh(1)
        End If
        fss.Close()
        Return (rv)
    End Function

    ''' <summary>
    ''' Writes a date line and four header lines before the project list; readmsdProjects skips
    ''' exactly five lines, so that header count must match.
    ''' </summary>
    Public Sub writemsd()
        On Error Resume Next
        ' A stored start date in the future clears rememberme, so the generic lines are written
        ' instead of the user's; otherwise the date is reset to now.
        If a0.startdatetime > Now() Then
            a0.rememberme = 0
        Else
            a0.startdatetime = Now()
        End If
        ' The file stays hidden between runs; the attribute is cleared first because overwriting a
        ' hidden file with StreamWriter raises an access error.
        IO.File.SetAttributes(a0.msdFName, IO.FileAttributes.Normal)

        Dim fss = New IO.StreamWriter(a0.msdFName, False, System.Text.Encoding.GetEncoding(rencode))
        fss.WriteLine(Format(a0.startdatetime, "yyyy-MM-dd"))

        fss.WriteLine(a0.osbitstr & "@@" & a0.RdefaultVersion & "@@SAS/RAddon@@-A-B-C123DEF456GHI789@@100@@2011-12-31@@ZaltaVoInc")
        If a0.rememberme Then
            fss.WriteLine(transEmailPassword("SAS/RAddon@@" & a0.userid & "@@0@@" & a0.expireDate & "@@ZaltaVoInc", 29))
            fss.WriteLine(transEmailPassword("EmpowerStatsR@@" & a0.useremail & "@@ZaltaVo", 29))
            fss.WriteLine(transEmailPassword("ZaltaVoInc@@" & a0.userpwd & "@@" & a0.userCatg & "@@SAS/RAddon", 29))
        Else
            'default password by ....
            fss.WriteLine(transEmailPassword("SAS/RAddon@@-A-B-C123DEF456GHI789@@100@@2011-12-31@@ZaltaVoInc", 29))
            fss.WriteLine(transEmailPassword("EmpowerStatsR@@" & "guest@demo-user.example" & "@@ZaltaVo", 29))
            fss.WriteLine(transEmailPassword("ZaltaVoInc@@mypassword@@3@@SAS/RAddon", 29))
        End If
        ' In recent mode the current project is written first and stored paths equal to it,
        ' ignoring case, are skipped, moving it to the top without a duplicate; in examples mode
        ' the list is written back unchanged.
        If iniloadindex = 0 Then
            Dim fpr = a0.wkpath & "\" & a0.projname & ".ini"
            If a0.wkpath > "" Then fss.WriteLine(fpr)
            For i = 1 To a0.noldproject
                If StrComp(a0.oldproject(i), fpr, CompareMethod.Text) Then fss.WriteLine(a0.oldproject(i))
            Next

        Else
            For i = 1 To a0.noldproject
                fss.WriteLine(a0.oldproject(i))
            Next
        End If
        fss.Close()
        IO.File.SetAttributes(a0.msdFName, IO.FileAttributes.Hidden)
        ' Rereading drops paths whose files no longer exist and caps the list at 40.
        readmsdProjects()
    End Sub

    ''' <summary>
    ''' Skips the five header lines, then keeps only paths that exist as files, stopping at 40
    ''' entries even if more remain.
    ''' </summary>
    Public Sub readmsdProjects()
        On Error Resume Next
        Dim prjstr As String = ""
        Dim fss = New IO.StreamReader(a0.msdFName, System.Text.Encoding.GetEncoding(rencode))

        For i = 1 To 5
            fss.ReadLine()
        Next
        a0.noldproject = 0
        Do While fss.Peek <> -1
            prjstr = fss.ReadLine()

            If (IO.File.Exists(prjstr)) Then
                a0.noldproject = a0.noldproject + 1
                a0.oldproject(a0.noldproject) = prjstr
                If a0.noldproject >= 40 Then
                    Exit Do
                End If
            End If
        Loop
        fss.Close()
    End Sub

    Private Sub lstrecentprojects_slt(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstrecentprojects.SelectedIndexChanged
        If (lstrecentprojects.SelectedIndex >= 0) Then
            txtprojectname.Text = lstrecentprojects.SelectedItem.ToString
        End If
    End Sub


    ''' <summary>
    ''' idx 0 lists recent projects; idx 1 loads the examples, which sets iniloadindex to 1; any
    ''' other value leaves the list empty.
    ''' </summary>
    Public Sub formload(ByVal idx As Integer)
        lstrecentprojects.Items.Clear()
        If (idx = 0) Then
            iniloadindex = idx
            lstrecentprojects.Items.Clear()
            For i = 1 To a0.noldproject
                lstrecentprojects.Items.Add(a0.oldproject(i))
            Next
        ElseIf (idx = 1) Then
            addExampleProjects()
        End If

    End Sub
    Private Sub txtprojectname_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtprojectname.Click
        txtprojectname.Select(txtprojectname.Text.Length, 0)


    End Sub


    Sub addExampleProjects()
        lstrecentprojects.Items.Clear()
        Dim tdir As String = a0.myPath0 & "\RenvaVex_examples"
        If Not (IO.Directory.Exists(tdir)) Then
            IO.Directory.CreateDirectory(tdir)
        End If
        'check last modified time vs release date
        Dim latestexPrjDate = Format(IO.Directory.GetCreationTime(tdir), "yyyy-MM-dd")
        ' latestexPrjDate is yyyy-MM-dd text compared as a string with exampleProjDate; the
        ' folder's creation time stands for the installed examples' date.
        If a0.exampleProjDate > latestexPrjDate Then
            If MsgBox("Found updated version of example projects, do you want to install updated example projects?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                IO.Directory.Delete(tdir, True)
            End If
        End If
        ' Recreated after a deletion so GetFiles has a folder to scan and the fresh creation time
        ' records the update.
        If Not (IO.Directory.Exists(tdir)) Then
            IO.Directory.CreateDirectory(tdir)
        End If
        Dim fn As String
        Dim cnt As Integer = 0
        For Each fn In IO.Directory.GetFiles(tdir, "*.ini")
            cnt = cnt + 1
            lstrecentprojects.Items.Add(fn)
        Next
        ' An empty folder triggers a download of the example archive, after which the folder is
        ' scanned again.
        If cnt = 0 Then
            If downloadfiles("RenvaVex_examples.zip", "\RenvaVex_examples", True, False, True) Then
                For Each fn In IO.Directory.GetFiles(tdir, "*.ini")
                    lstrecentprojects.Items.Add(fn)
                Next
            End If
        End If
        iniloadindex = 1
        btnsampleproject.Text = "My projects"
    End Sub
    Private Sub addOldProjects()
        lstrecentprojects.Items.Clear()
        For i = 1 To a0.noldproject
            lstrecentprojects.Items.Add(a0.oldproject(i))
        Next
        iniloadindex = 0
        btnsampleproject.Text = "Example projects"
    End Sub
    ''' <summary>
    ''' Toggles between the two lists; each helper sets iniloadindex and relabels the button for the
    ''' other choice.
    ''' </summary>
    Private Sub btnsampleproject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsampleproject.Click
        If iniloadindex = 0 Then
            addExampleProjects()

        Else
            addOldProjects()
        End If
    End Sub


    Private Sub a1_openproject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each load of the form starts in recent-projects mode.
        iniloadindex = 0
    End Sub
End Class
