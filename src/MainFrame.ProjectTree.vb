' Drives the project tree on the left of the main form and the panels it brings up, and keeps the
' project's .ini file in step with the a0 state. mainframe_getdata builds the tree from a0: node 0
' is the project, node 1 holds data-step entries from child 2 on, and table i sits at node i+1
' with its R code and output file as children. trvw_rClick reads that same layout to pick a
' context menu. Records in a0.strtbtitle and a0.strtdtitle are Chr(0)-separated fields read by
' position. Saving takes two steps: iniChanged calls savetmpini to write _tmp.inm and compares it
' with the .ini, then saveProject1 moves _tmp.inm over the .ini.
Imports System.IO
Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any click sets curNode to the top-level index of the clicked branch and, for a child,
    ''' curNodeChild to the child's index; clicking a top-level node leaves curNodeChild as it was.
    ''' Only a right click then builds a menu, whose entries depend on where the node sits in the
    ''' tree.
    ''' </summary>
    Private Sub trvw_rClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvw.NodeMouseClick
        Dim listMenu As ContextMenuStrip
        Dim newFn As String, zipwrk As String
        Dim projfn As String
        Dim ShortFilename As String, FileExt As String
        Dim curPname As String, i As Integer
        Dim dtlbl As String
        trvw.SelectedNode = e.Node
        If e.Node.Parent Is Nothing Then
            curNode = e.Node.Index
        Else
            curNode = e.Node.Parent.Index
            curNodeChild = e.Node.Index
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            listMenu = New ContextMenuStrip

            curPname = ""
            If e.Node.Parent Is Nothing Then
                ' Root node: browse, update and pack are offered only when the website's
                ' index.html already exists, otherwise a single Create entry.
                If e.Node.Index = 0 Then
                    If File.Exists(a0.wkpath & "\" & a0.projname & "_website\index.html") Then
                        listMenu.Items.Add("Browse " & a0.projname & ".htm", Nothing, AddressOf viewProjectHTM)
                        listMenu.Items.Add("Update " & a0.projname & ".htm", Nothing, AddressOf updateProjectHTM)
                        listMenu.Items.Add("Pack " & a0.projname & "_website.zip", Nothing, AddressOf zipWebsite)
                    Else
                        listMenu.Items.Add("Create " & a0.projname & ".htm", Nothing, AddressOf updateProjectHTM)
                    End If
                    listMenu.Items.Add("Clean project directory", Nothing, AddressOf cleanProject)
                    listMenu.Items.Add("Pack project " & a0.projname & ".zip", Nothing, AddressOf zipProject)
                ElseIf e.Node.Index > 1 Then
                    curPname = " Table/Graph"
                    ' Table nodes start at index 2, so node 3 maps to table 2 in a0.strtbtitle.
                    i = e.Node.Index - 1
                    dtlbl = Split(a0.strtbtitle(i), Chr(0))(2)

                    listMenu.Items.Add("Write R code for the" & curPname, Nothing, AddressOf wrtCode4theTable0)
                    listMenu.Items.Add("Delete the" & curPname, Nothing, AddressOf deleteSelectedTable)
                End If
            ElseIf e.Node.Parent.Index = 1 Then
                ' Child 1 of the data-step branch is the data summary; children from 2 on are
                ' data-step outputs.
                If e.Node.Index = 1 Then
                    If File.Exists(a0.wkpath & "\" & a0.projname & "_datadst.htm") Then
                        listMenu.Items.Add("View " & a0.projname & "_datadst.htm", Nothing, AddressOf viewDataDstHTM)
                        listMenu.Items.Add("Update " & a0.projname & "_datadst.htm", Nothing, AddressOf updateDataDstHTM)
                    Else
                        listMenu.Items.Add("Create " & a0.projname & "_datadst.htm", Nothing, AddressOf updateDataDstHTM)
                    End If
                    listMenu.Items.Add("View " & a0.projname & "_datastep.lst", Nothing, AddressOf createDatastepLST)
                ElseIf e.Node.Index >= 2 Then
                    ShortFilename = e.Node.Text.ToString.Trim
                    newFn = ""
                    ' Lists every file in the datastep folder whose base name equals the node
                    ' text, e.g. "d1.csv" and "d1.txt" for node "d1", each opening through
                    ' viewdatastepOutputFile.
                    For Each stepOutputFile As String In Directory.GetFiles(a0.wkpath & "\datastep", ShortFilename & ".*")
                        newFn = fname2fname(stepOutputFile)
                        listMenu.Items.Add(newFn, Nothing, AddressOf viewdatastepOutputFile)
                    Next
                    listMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                    listMenu.Items.Add("Open R to edit", Nothing, AddressOf editCode2)
                    listMenu.Items.Add("Delete this output", Nothing, AddressOf deleteSelectedDtmg)

                End If
            ElseIf e.Node.Parent.Index > 1 Then
                ' A child of a table node: its base name is both the table's subfolder and the
                ' prefix of its files under a0.wkpath.
                curPname = fname2name(e.Node.Text.ToString.Trim)
                projfn = a0.wkpath & "\" & curPname & "\" & e.Node.Text.ToString.Trim
                ' the R code file
                If e.Node.Index = 0 Then ' the R file/project file
                    ' for R file
                    If e.Node.NextNode Is Nothing Then
                        listMenu.Items.Add("Run R", Nothing, AddressOf runCode)
                    Else
                        listMenu.Items.Add("Re-run R", Nothing, AddressOf runCode)
                    End If
                    If File.Exists(fname2pname(projfn) & ".log") Then
                        listMenu.Items.Add("View Log", Nothing, AddressOf viewCodeLog)
                    End If
                    listMenu.Items.Add("Delete", Nothing, AddressOf deleteCode)
                    listMenu.Items.Add("Open R to edit", Nothing, AddressOf editCode)
                Else
                    zipwrk = ""
                    FileExt = ""
                    newFn = ""
                    ' for zipwrk
                    For Each outputFile As String In Directory.GetFiles(a0.wkpath & "\" & curPname, curPname & "*.*")
                        zipwrk = fname2name(outputFile)
                        FileExt = fname2extension(outputFile).ToString.ToUpper
                        newFn = zipwrk & "." & FileExt.ToLower
                        If FileExt = "SAS" Or FileExt = "R" Then
                        Else
                            listMenu.Items.Add(newFn, Nothing, AddressOf viewOutputFile)
                        End If
                    Next
                End If
            End If
            ' The menu opens at the mouse pointer and drops to the right.
            listMenu.Show(Cursor.Position, ToolStripDropDownDirection.Right)
        End If
    End Sub
    Private Sub expandAll_trvw_Click(sender As Object, e As EventArgs) Handles expandAll_trvw.Click
        ' The button text holds the toggle state and is compared without regard to case.
        If StrComp(expandAll_trvw.Text, "Expand All", vbTextCompare) = 0 Then
            trvw.ExpandAll()
            expandAll_trvw.Text = "Collapse All"
        Else
            trvw.CollapseAll()
            expandAll_trvw.Text = "Expand All"
        End If
    End Sub
    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        ' Keeps the button as wide as the left panel holding the tree.
        expandAll_trvw.Width = SplitContainer1.SplitterDistance
    End Sub

    ''' <summary>
    ''' Reopens the dialog for a table. Field 2 of its title record must be numeric, and field 3
    ''' names the form class created through ObjectFinder.CreateForm. With On Error Resume Next, any
    ''' runtime error moves on to the next statement instead of being raised.
    ''' </summary>
    Public Sub recallTableForm(theTableNumber As Integer)
        On Error Resume Next
        Dim strs() As String, dtlbl As String
        Dim formname As String

        strs = Split(a0.strtbtitle(theTableNumber), Chr(0))
        dtlbl = Trim(strs(2))
        If Not IsNumeric(dtlbl) Then
            Exit Sub
        End If
        formname = Trim(strs(3))
        Dim aForm = ObjectFinder.CreateForm(formname)
        openTableForm(theTableNumber, aForm, dtlbl)
    End Sub
    ''' <summary>
    ''' Works like recallTableForm for a data-step entry, except that field 0, the type, must also
    ''' be numeric before the form is opened.
    ''' </summary>
    Public Sub recallDtmgForm(theDtmgNumber As Integer)
        On Error Resume Next
        Dim strs() As String, dtlbl As String, tabletype As String
        Dim formname As String
        strs = Split(a0.strtdtitle(theDtmgNumber), Chr(0))
        dtlbl = Trim(strs(2))
        tabletype = Trim(strs(0))
        If Not IsNumeric(dtlbl) Or Not IsNumeric(tabletype) Then
            Exit Sub
        End If
        formname = Trim(strs(3))
        Dim aForm = ObjectFinder.CreateForm(formname)
        openTableForm(theDtmgNumber, aForm, dtlbl)
    End Sub

    ''' <summary>
    ''' Rebuilds the right side as SplitContainer2 with project_grp on its left, placing the
    ''' splitter 10 pixels past the group's width, and shows the project description in the status
    ''' bar.
    ''' </summary>
    Public Sub nodeProjectSelected()
        On Error Resume Next
        setproject_grp()
        SplitContainer1.Panel2.Controls.Clear()
        SplitContainer2.Panel1.Controls.Clear()
        SplitContainer2.Panel2.Controls.Clear()
        SplitContainer1.Panel2.Controls.Add(SplitContainer2)
        SplitContainer2.Panel1.Controls.Add(project_grp)
        project_grp.Visible = True
        lblsaved.Visible = False
        SplitContainer2.SplitterDistance = project_grp.Width + 10
        statusMessage.Text = txtprojdesp.Text
    End Sub

    ''' <summary>
    ''' Shows the variable list beside the distribution view. varshow records the mode (0 blank, 1
    ''' selected only, 2 all), so a repeated request for the full list does nothing.
    ''' </summary>
    Public Sub nodeVariablesSelected(showSelectedOnly As Boolean)
        On Error Resume Next
        If showSelectedOnly Then
            ' With nothing selected, the selected-only view would have no rows, so the data
            ' summary node is selected instead.
            If (varvw.sltrows <= 0) Then
                trvw.SelectedNode = trvw.Nodes.Item(1).Nodes.Item(1)
                Exit Sub
            End If
        End If
        If (Not showSelectedOnly) And varshow = 2 Then
            Exit Sub
        End If
        SplitContainer1.Panel2.Controls.Clear()
        SplitContainer2.Panel1.Controls.Clear()
        SplitContainer2.Panel2.Controls.Clear()
        SplitContainer1.Panel2.Controls.Add(SplitContainer2)
        SplitContainer2.Panel1.Controls.Add(varvw)
        SplitContainer2.Panel2.Controls.Add(dstvw)
        view_list.Hide()
        varvw.Columns(0).Width = 40
        varvw.Columns(1).Width = 40
        If showSelectedOnly Then
            varvw.showSltVars()
            varshow = 1
        Else
            varvw.unHideAllVars()
            varshow = 2
        End If
        dstvw.showAllVarDist()
        ' Splits the right side evenly between the variable list and the distributions.
        SplitContainer2.SplitterDistance = Int(SplitContainer2.Width / 2)
        Dim txt1 As String
        txt1 = "Data file: " & txtssdname.Text & ".Rdata" &
                "   #Obs:" & a0.nobs & ", #Variables:" & a0.nv
        ' Variables past a0.nv are new ones; for example, nv 10 and nnv 12 add "#New variables:2".
        If (a0.nnv > a0.nv) Then
            txt1 = txt1 & "  #New variables:" & a0.nnv - a0.nv
        End If
        statusMessage.Text = txt1
        ' The list selection and a0.vvidx are cleared together so both start empty.
        varvw.SelectedIndices.Clear()
        a0.vvidx = ""
    End Sub
    ''' <summary>
    ''' loadIndicator 0 switches to the blank start view and 1 to an opened project; any other value
    ''' changes nothing. openBlank records which view is showing, so each switch only undoes what
    ''' the other one set up.
    ''' </summary>
    Public Sub formload(ByVal loadIndicator As Integer)
        On Error Resume Next
        Dim i As Integer
        Dim wb3wp As String
        Dim usernamepwd As String
        usernamepwd = transEmailPassword(a0.useremail & ">>" & a0.userpwd, 31)
        If (loadIndicator = 0) Then
            'load blank/file
            If (Not openBlank) Then
                ' Hides the tree, disables menus 1 to 4 and fills the right panel with the browser
                ' control.
                Me.SplitContainer1.Visible = True
                Me.SplitContainer2.Visible = False
                trvw.Visible = False
                txtview.Visible = False
                expandAll_trvw.Visible = False
                SplitContainer1.SplitterDistance = 0
                For i = 1 To 4
                    menuObj(i).Enabled = False
                Next
                SplitContainer1.Panel2.Controls.Add(wb)
                wb.Dock = DockStyle.Fill
                ' The ss query value is the transEmailPassword result for the stored email and
                ' password joined by ">>".
                wb3wp = a0.wb3w & "?p=page0&sr=EN&ss=" & usernamepwd
                wb.Navigate(wb3wp)
            End If
            openBlank = True
            varshow = 0
            menuObj(0).DropDownItems(2).Enabled = False 'Import
            menuObj(0).DropDownItems(3).Enabled = False 'Save
            project_save.Enabled = False 'the designer's Save (its items 2 and 3 are a separator and Import .ini)
        ElseIf (loadIndicator = 1) Then
            If (openBlank) Then
                Me.SplitContainer2.Visible = True
                ' Coming from the blank view, the browser is removed and the tree layout is
                ' restored at 150 pixels; otherwise the old project's lists are cleared.
                SplitContainer1.Panel2.Controls.Remove(wb)
                expandAll_trvw.Visible = True
                expandAll_trvw.Width = 150
                SplitContainer1.SplitterDistance = 150
            Else
                varvw.Items.Clear()
                dstvw.Items.Clear()
            End If
            For i = 1 To 4
                menuObj(i).Enabled = True
            Next
            menuObj(0).DropDownItems(2).Enabled = True 'Import
            menuObj(0).DropDownItems(3).Enabled = True 'Save
            project_save.Enabled = True
            ' mainframe_getdata runs before openBlank is cleared and varshow is set to 2 (all
            ' variables).
            mainframe_getdata()
            openBlank = False
            varshow = 2
        End If
    End Sub
    ''' <summary>
    ''' Refills the form from a0: the project text boxes first, then fresh variable and distribution
    ''' views, then the tree. Top-level nodes 0 and 1 and the first two children of node 1 are kept;
    ''' everything after them is removed and rebuilt.
    ''' </summary>
    Public Sub mainframe_getdata()
        Dim strarr() As String, i As Integer
        Dim f1 As String
        trvw.Visible = True
        project_grp.Visible = True
        wb.Visible = True
        txtview.Visible = True

        For i = trvw.Nodes.Count - 1 To 2 Step -1
            trvw.Nodes.Item(i).Remove()
        Next
        For i = trvw.Nodes.Item(1).Nodes.Count - 1 To 2 Step -1
            trvw.Nodes.Item(1).Nodes.Item(i).Remove()
        Next

        txtprojname.Text = a0.projname
        txtwkpath.Text = a0.wkpath
        txtdstname.Text = a0.wkpath & "\" & a0.dstname
        txtssdpath.Text = a0.ssdpath
        txtssdname.Text = a0.ssdname
        txtprojdesp.Text = a0.projdesp
        txtlastdate.Text = a0.lastdate
        txtnobs.Text = a0.nobs
        txtnvar.Text = a0.nv
        trvw.Nodes.Item(0).Text = a0.projname
        On Error Resume Next
        varvw = New viewVariables
        varvw.getAllVariables()
        dstvw = New viewdatadist
        dstvw.showAllVarDist()
        ' clean tvw content
        For i = trvw.Nodes.Count - 1 To 2 Step -1
            trvw.Nodes.Item(i).Remove()
        Next

        f1 = ""
        ' Table i becomes top-level node i+1, since nodes 0 and 1 are fixed, and is named by field
        ' 0; field 1 names both its subfolder and its files.
        For i = 1 To a0.ntable
            strarr = Split(a0.strtbtitle(i), Chr(0))

            trvw.Nodes.Add(strarr(0).Trim)
            f1 = a0.wkpath & "\" & strarr(1) & "\" & strarr(1) & ".R"
            ' If the .R file is missing, the output file added below becomes child 0, the position
            ' trvw_rClick treats as the code file.
            If File.Exists(f1) Then
                trvw.Nodes.Item(i + 1).Nodes.Add(strarr(1) & ".R")
            End If
            Dim added As Integer
            added = 0
            '%3D8 for image
            '-3=11
            '-4=10
            '-123=191
            If strarr(2) = 8 Or strarr(2) = 11 Or strarr(2) = 10 Or strarr(2) = 191 Then
                f1 = a0.wkpath & "\" & strarr(1) & "\" & strarr(1) & ".png"
                If File.Exists(f1) Then
                    trvw.Nodes.Item(i + 1).Nodes.Add(strarr(1) & ".png")
                    added = 1
                End If
            End If
            If added = 0 Then
                f1 = a0.wkpath & "\" & strarr(1) & "\" & strarr(1) & ".htm"
                If File.Exists(f1) Then
                    trvw.Nodes.Item(i + 1).Nodes.Add(strarr(1) & ".htm")
                    added = 1
                ElseIf File.Exists(f1 & "l") Then
                    trvw.Nodes.Item(i + 1).Nodes.Add(strarr(1) & ".html")
                    added = 1
                End If
            End If
            If added = 0 Then
                f1 = a0.wkpath & "\" & strarr(1) & "\" & strarr(1) & ".txt"
                If File.Exists(f1) Then
                    trvw.Nodes.Item(i + 1).Nodes.Add(strarr(1) & ".txt")
                End If
            End If
        Next

        For i = 1 To a0.ndtmg
            ' Data-step entries are appended after the two fixed children, so entry j becomes
            ' child j+1, named by field 1.
            trvw.Nodes.Item(1).Nodes.Add(Split(a0.strtdtitle(i), Chr(0))(1).Trim)
        Next

        ' Ends with only node 1 expanded and its data summary child selected.
        curNode = 1
        project_grp.Visible = False
        trvw.CollapseAll()
        trvw.Nodes.Item(1).Expand()
        trvw.SelectedNode = trvw.Nodes.Item(0)
        trvw.SelectedNode = trvw.Nodes.Item(1).Nodes.Item(1)

    End Sub
    ''' <summary>
    ''' Needs _tmp.inm from savetmpini: the old .ini is deleted, the temp file is moved into its
    ''' place, and then a1_openproject.writemsd is called. Does nothing while there is no working
    ''' path or project name.
    ''' </summary>
    Sub saveProject1(showMsgIndicator As Boolean)
        Dim tmpini As String, prjini As String

        If a0.wkpath = "" Or a0.projname = "" Then
            Exit Sub
        End If
        prjini = a0.wkpath & "\" & a0.projname & ".ini"
        tmpini = a0.wkpath & "\_tmp.inm"
        If File.Exists(prjini) Then File.Delete(prjini)
        File.Move(tmpini, prjini)
        ' write to msd
        a1_openproject.writemsd()
        If (showMsgIndicator) Then
            MsgBox(prjini + " Saved!")
        End If
        trvw.Nodes.Item(0).Text = a0.projname
    End Sub
    ''' <summary>
    ''' Returns False when there is no project or the blank view is showing. A changed project name
    ''' is adopted only if IsValidPName accepts it; otherwise the text box is reset. The current
    ''' state is then written to _tmp.inm and compared with the .ini. Any nonzero result from
    ''' compare2ini counts as changed, so after a rename to a name that has no .ini yet the result
    ''' is True. If the temp file cannot be written, the result is False.
    ''' </summary>
    Function iniChanged() As Boolean
        Dim iniFname As String, tmpFname As String

        If a0.wkpath = "" Or a0.projname = "" Or openBlank Then
            iniChanged = False
            Exit Function
        End If

        If (StrComp(a0.projname, txtprojname.Text.Trim, vbTextCompare) <> 0) Then
            If (Not IsValidPName(txtprojname.Text.ToString)) Then
                txtprojname.Text = a0.projname
            Else
                a0.projname = txtprojname.Text.Trim
            End If
        End If

        iniFname = a0.wkpath & "\" & a0.projname & ".ini"
        tmpFname = a0.wkpath & "\_tmp.inm"
        If (savetmpini()) Then
            If compare2ini(iniFname, tmpFname) = 0 Then
                iniChanged = False
            Else
                iniChanged = True
            End If
        Else
            iniChanged = False
        End If

    End Function
    ''' <summary>
    ''' Reads both files in full. The leading Chr(0) field of the first line is the project name,
    ''' and the names are compared first.
    ''' </summary>
    Function compare2ini(ByVal iniFname1 As String, ByVal iniFname2 As String) As Integer
        Dim TextLine As String
        Dim msg1 As String, msg2 As String, fullmsg1 As String, fullmsg2 As String
        ' 0 no difference
        ' 1 difference
        ' 2 projectname different or files not exist

        If (Not (File.Exists(iniFname1))) Then
            compare2ini = 2
            Exit Function
        End If
        If (Not (File.Exists(iniFname2))) Then
            compare2ini = 2
            Exit Function
        End If

        ' process 1
        Dim objReader = New StreamReader(iniFname1, System.Text.Encoding.GetEncoding(rencode))
        fullmsg1 = objReader.ReadLine()
        msg1 = Split(fullmsg1, Chr(0))(0) ' projectname
        ' Each later line is appended only when another line follows it, so the final line never
        ' takes part. In files written by savetmpini that line holds a0.startdatetime, so two
        ' files that differ only there compare as equal.
        Do While objReader.Peek() <> -1
            TextLine = objReader.ReadLine()
            If (objReader.Peek <> -1) Then 'add new line except last line
                fullmsg1 = fullmsg1 & vbNewLine & TextLine
            End If
        Loop
        objReader.Close()
        ' process2
        Dim objReader2 = New StreamReader(iniFname2, System.Text.Encoding.GetEncoding(rencode))
        fullmsg2 = objReader2.ReadLine()
        msg2 = Split(fullmsg2, Chr(0))(0) ' projectname
        Do While objReader2.Peek() <> -1
            TextLine = objReader2.ReadLine()
            If (objReader2.Peek <> -1) Then 'add new line except last line
                fullmsg2 = fullmsg2 & vbNewLine & TextLine
            End If
        Loop
        objReader2.Close()
        ' Both the name test and the full-text test are case-sensitive.
        If (StrComp(msg1, msg2) <> 0) Then
            compare2ini = 2
        ElseIf (StrComp(fullmsg1, fullmsg2) = 0) Then
            compare2ini = 0
        Else
            compare2ini = 1
        End If
    End Function

    ''' <summary>
    ''' Serializes the project state to _tmp.inm in rencode encoding, overwriting any earlier copy,
    ''' and returns True; any error jumps to L0 and returns False. Each count line comes before the
    ''' lines it counts, so the line order is the format.
    ''' </summary>
    Public Function savetmpini() As Boolean
        On Error GoTo L0
        Dim msd As String
        Dim tmpini As String, ssdfn As String
        Dim i As Integer, txt1 As String
        tmpini = a0.wkpath & "\_tmp.inm"
        ' write to msd
        msd = txtprojname.Text & Chr(0) & txtprojdesp.Text
        ssdfn = a0.ssdpath
        ' The data file path is joined with a backslash when runpcR is set, otherwise with a
        ' forward slash.
        If a0.runpcR Then
            ssdfn = ssdfn & "\" & a0.ssdname
        Else
            ssdfn = ssdfn & "/" & a0.ssdname
        End If
        msd = msd & vbNewLine & a0.wkpath & Chr(0) & ssdfn & Chr(0) & a0.dstname

        msd = msd & vbNewLine & a0.nv
        For i = 1 To a0.nv
            msd = msd & vbNewLine & a0.vtxt(i)
        Next i
        msd = msd & vbNewLine & a0.npopslt & Chr(0) & "TRUE"
        For i = 1 To a0.npopslt
            msd = msd & vbNewLine & a0.popslt(i)
        Next i
        ' New variables are vtxt indexes nv+1 through nnv; with nv 10 and nnv 12, two lines
        ' follow.
        msd = msd & vbNewLine & a0.nv & Chr(0) & a0.nnv & Chr(0) & "TRUE"
        For i = a0.nv + 1 To a0.nnv
            msd = msd & vbNewLine & a0.vtxt(i)
        Next i
        ' the saved selection, read back by openProjectIniFile
        txt1 = a0.sltvars
        msd = msd & vbNewLine & Trim(txt1)

        msd = msd & vbNewLine & a0.yvar & vbNewLine & a0.xvar ' yxcov
        msd = msd & vbNewLine & a0.covf & vbNewLine & a0.covp ' covopt
        msd = msd & vbNewLine & a0.colvar & vbNewLine & a0.byvar
        msd = msd & vbNewLine & a0.geesubj & vbNewLine & a0.geetype ' geesubj geetype

        msd = msd & vbNewLine & a0.bindcov1 & vbNewLine & a0.bindcov2 ' bindcov1 bindcov2

        ' The two counts share one tab-separated line. Each table and each data-step entry then
        ' takes three lines: title, parameters and variable set.
        msd = msd & vbNewLine & a0.ntable & vbTab & a0.ndtmg
        For i = 1 To a0.ntable
            msd = msd & vbNewLine & a0.strtbtitle(i)
            msd = msd & vbNewLine & a0.strtbparm(i)
            msd = msd & vbNewLine & a0.strtbvset(i)
        Next i
        For i = 1 To a0.ndtmg
            msd = msd & vbNewLine & a0.strtdtitle(i)
            msd = msd & vbNewLine & a0.strtdparm(i)
            msd = msd & vbNewLine & a0.strtdvset(i)
        Next i
        ' The start time is always the last line, which compare2ini leaves out.
        msd = msd & vbNewLine & a0.startdatetime
        Dim objWriter = New StreamWriter(tmpini, False, System.Text.Encoding.GetEncoding(rencode))
        objWriter.WriteLine(msd)
        objWriter.Close()
        Return True
L0:
100:
        Return False
    End Function

End Class
