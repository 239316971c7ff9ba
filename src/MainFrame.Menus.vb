' Sets up the main window: it sizes it, rebuilds the top menus from a packed configuration string,
' dispatches menu clicks by a prefix in each item's name, and shows project, variable, table or
' output-file views as tree nodes are selected. showMenu gives each generated item the
' menuItemClick handler, which passes the item's Name to act2menuItemName, so a Name encodes both
' the action kind and its target. trvw_AfterSelect records curNode and curNodeChild, which the
' resize handler reads to redraw an image. The closing handler cancels the close, offers to save
' and sends a logout request.
Option Explicit On

Imports System.Text
Imports System.Web
Imports System.IO

Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

    ' @@
    ' @@

    ''' <summary>
    ''' Each direct subfolder of sDir is checked for EXCEL.EXE, and a folder without one is searched
    ''' recursively. The first match stores the full path in excelExe and ends the search.
    ''' </summary>
    Public Sub getExcelEXE(sDir As String)
        ' find first excel file
        Dim f As String
        Dim f2 As String
        Dim found As Boolean
        found = False
        ' startExe keeps the value on entry so that, after a recursive call, a changed excelExe
        ' shows that a deeper level found a match and this level stops too.
        Dim startExe As String = excelExe
        If IO.Directory.Exists(sDir) Then
            Dim di() As String = IO.Directory.GetDirectories(sDir)
            For Each f In di
                Dim ff2() As String = IO.Directory.GetFiles(f, "EXCEL.EXE")
                For Each f2 In ff2
                    found = True
                    excelExe = f2
                    Exit Sub
                Next
                ' found is set only just before Exit Sub, so here it is always False and every
                ' subfolder without a direct match is searched.
                If Not found Then getExcelEXE(f)
                If excelExe <> startExe Then Exit Sub
            Next
        End If
    End Sub
    Private Sub MainFrame_rsize(sender As Object, e As EventArgs) Handles Me.Resize
        '' Promblem solved on resize webbrowser
        If curNode > 1 And curNodeChild = 1 Then
            Dim tt As String = trvw.Nodes(curNode).Nodes(1).Text.ToString
            Dim dirsub = fname2name(tt)
            Dim ftrim = fname2extension(tt).ToString.ToUpper
            If (ftrim = "PNG" Or ftrim = "GIF") And InStr(wb.DocumentText.ToString, tt, CompareMethod.Text) > 0 Then
                Dim fn As String = a0.wkpath + "\" & dirsub & "\" & tt
                showPNG2wb(fn)
            End If
        End If
    End Sub

    Private Sub MainFrame_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lastActDiaglogue = False
        Me.Text = a0.headline(0)          ' Front headline
        ' Appends a new-version notice to the title when empowerDate is later than myVerDate.
        If (a0.empowerDate > a0.myVerDate) Then
            Me.Text = Me.Text + "  （新版本已发布）"
        End If
        ' Following is make MainFrame height and width be 0.9 of screen size
        Me.Width = CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.9)           'set it to 90% of screen size
        Me.Height = CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.9)         'set it to 90% of screen size
        ' The 90% size is raised to 1050 by 750 only when the work area is at least that big: a
        ' 1100-pixel-wide area gives 990, raised to 1050, while a 1000-pixel one keeps 900.
        If Me.Width < 1050 And Screen.PrimaryScreen.WorkingArea.Width >= 1050 Then Me.Width = 1050
        If Me.Height < 750 And Screen.PrimaryScreen.WorkingArea.Height >= 750 Then Me.Height = 750

        openBlank = False
        ' @@@@@@@@@@@@@@
        menuObj(0) = menuProject
        menuObj(1) = menuData
        menuObj(2) = menuVariable
        menuObj(3) = menuAnalyze
        menuObj(4) = menuStatistics
        menuObj(5) = menuTools
        menuObj(6) = menuHelp
        menuObj(7) = menuMyAccount
        If a0.addMenu > "" Then showMenu()
        ' @@
        If a0.addForm > "" Then
            frmSet = Split(a0.addForm, "#####:#####")
        End If

        ' The search runs only when no Excel path is set, and excelExe stays unchanged if nothing
        ' is found under the Microsoft Office folder.
        If excelExe = "" Then
            getExcelEXE(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).ToString + "\Microsoft Office")
        End If

    End Sub
    ''' <summary>
    ''' Top-level entries are separated by "#####:#####", at most eight are used, and an empty entry
    ''' leaves that menu as designed. Within an entry ';' separates items and ':' separates fields.
    ''' The first item's second field becomes the menu caption. Each later item is name:text,
    ''' optionally followed by name:text pairs for a nested submenu, and a name of "~" makes a
    ''' separator.
    ''' </summary>
    Sub showMenu()
        Dim iSubMenu As Integer = 0
        Dim mType As String = ""
        Dim ss() As String = Split(Trim(a0.addMenu), "#####:#####")
        Dim sss() As String
        For k As Integer = 0 To Math.Min(UBound(ss), 7)
            If Trim(ss(k)) > "" Then
                menuObj(k).DropDownItems.Clear()                  ' remove original items
                sss = Split(Trim(ss(k)), ";")                 ' first empowerItems that belongs to same top level
                menuObj(k).Text = Split(sss(0), ":")(1)       ' menu(k+1) item text field (first one and first item)
                For j As Integer = 1 To UBound(sss)
                    Dim ssss() As String = Split(sss(j), ":")
                    If ssss(0) = "~" Then                         '  sub-menu separator
                        Dim menuitemi = New ToolStripSeparator
                        menuObj(k).DropDownItems.Add(menuitemi)
                    Else
                        Dim menuitemi = New ToolStripMenuItem
                        menuitemi.Text = ssss(1)
                        ' The Name is what menuItemClick later dispatches on.
                        menuitemi.Name = Trim(ssss(0))             ' key : actname_table
                        menuObj(k).DropDownItems.Add(menuitemi)
                        AddHandler menuitemi.Click, AddressOf menuItemClick
                        ' The part of the name before the first '_' is its kind. X items are
                        ' always disabled, and T items are disabled when empowerUcode compares as
                        ' a string no greater than "00000".
                        mType = Split(ssss(0), "_")(0).ToUpper.Trim
                        If mType = "X" Or (mType = "T" And a0.empowerUcode <= "00000") Then menuitemi.Enabled = False
                        If UBound(ssss) > 1 Then
                            For L As Integer = 2 To UBound(ssss) Step 2
                                If ssss(L) = "~" Then            ' sub-menu within sub-menu separator
                                    Dim HInmitemi = New ToolStripSeparator
                                    menuitemi.DropDownItems.Add(HInmitemi)
                                Else
                                    menuitemi.DropDownItems.Add(ssss(L + 1), Nothing, AddressOf menuItemClick)
                                    ' Nested pairs start at field 2, so L = 2 gives index 0 and L
                                    ' = 4 gives index 1. The new item is looked up again by this
                                    ' index to set its name.
                                    iSubMenu = CInt(L / 2 - 1)
                                    menuitemi.DropDownItems(iSubMenu).Name = ssss(L)
                                    mType = Split(ssss(L), "_")(0).ToUpper.Trim
                                    If mType = "X" Or (mType = "T" And a0.empowerUcode <= "00000") Then menuitemi.DropDownItems(iSubMenu).Enabled = False
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    Private Sub menuItemClick(sender As Object, e As System.EventArgs)
        Dim sName As String = CType(sender, ToolStripMenuItem).Name.ToString.Trim
        act2menuItemName(sName)
    End Sub
    ''' <summary>
    ''' Dispatches on the first '_'-separated part of the name, and names without '_' are ignored.
    ''' After On Error Resume Next, a failing statement is skipped and the following ones still run.
    ''' </summary>
    Sub act2menuItemName(itemName As String)
        Dim sss() As String = Split(itemName, "_")
        If UBound(sss) < 1 Then Exit Sub
        On Error Resume Next
        Dim tblform As String = ""         ' table form
        Dim frm
        Dim sitem As String = sss(0).ToUpper.Trim
        If InStr("USWO", sitem, CompareMethod.Text) < 0 Then Exit Sub
        Select Case sitem
            Case "U"
                ' Each U action steps the window title to the next headline, wrapping to the first
                ' after the last.
                curHeadline += 1
                If curHeadline > UBound(a0.headline) Then
                    curHeadline = 0
                End If
                Me.Text = a0.headline(curHeadline)
                Me.Refresh()
                Dim recnoToBrwse As Integer
                If IsNumeric(sss(1)) Then
                    recnoToBrwse = CInt(sss(1))
                    ' The form name is everything from the third part on, so underscores inside it
                    ' survive: "U_3_frmSales_Q1" gives record 3 and form "frmSales_Q1".
                    tblform = Trim(Mid(itemName, InStr(itemName, "_" + sss(2), CompareMethod.Binary) + 1))
                    frm = ObjectFinder.CreateForm(tblform)
                    openTableByIndex(recnoToBrwse, frm)
                Else
                    ' Without a record number the form name starts at the second part, so "U_frmX"
                    ' opens frmX and brings it to the front.
                    tblform = Trim(Mid(itemName, InStr(itemName, "_" + sss(1), CompareMethod.Binary) + 1))
                    frm = ObjectFinder.CreateForm(tblform)
                    frm.show()
                    frm.focus()
                End If
            Case "S"
                ' The second part names the target object and the rest names a method:
                ' "S_varvw_refresh" calls refresh on varvw, and other targets do nothing.
                tblform = Trim(Mid(itemName, InStr(itemName, "_" + sss(2), CompareMethod.Binary) + 1))
                If sss(1) = "Me" Then
                    CallByName(Me, tblform, CallType.Method)
                End If
                If sss(1) = "varvw" Then
                    CallByName(varvw, tblform, CallType.Method)
                End If
                If sss(1) = "a0" Then
                    CallByName(a0, tblform, CallType.Method)
                End If
            Case "W"
                ' The ss token is built by transEmailPassword from the user's email, password and
                ' session id, and sss(1) becomes the p parameter. W opens the page in the webshow
                ' window, while D hands the same URL to the system's default handler.
                Dim ss2 As String = transEmailPassword(a0.useremail + ">>" + a0.userpwd + ">>" + ssid, 31)
                Dim openurl As String = a0.wb3w + "?p=" + sss(1) + "&sr=EN&ss=" + ss2
                webshow.Show()
                webshow.Focus()
                webshow.WebBrowser1.Navigate(openurl)
            Case "D"
                Dim ss2 As String = transEmailPassword(a0.useremail + ">>" + a0.userpwd + ">>" + ssid, 31)
                Dim openurl As String = a0.wb3w + "?p=" + sss(1) + "&sr=EN&ss=" + ss2
                Process.Start(openurl)
            Case "O"
                aboutme.ShowDialog()
        End Select
    End Sub

    Private Sub MainFrame_closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Every path through this handler leaves the close cancelled. It only prompts and starts
        ' the logout request.
        e.Cancel = True
        Dim DialogRes As MsgBoxResult
        ' The prompt appears only when openBlank is False and iniChanged reports a change. No
        ' skips saving but still logs out, and Cancel returns before the logout request.
        If Not openBlank And iniChanged() Then
            DialogRes = MsgBox("Do you want to save project？", MsgBoxStyle.YesNoCancel)
            If DialogRes = MsgBoxResult.Yes Then
                saveProject1(False)
            End If
            If DialogRes = MsgBoxResult.Cancel Then Exit Sub
        End If
        ' @@ logout last project
        Dim logoutURL As String = a0.wb3w + "?p=logout&dd=" + transEmailPassword(ssid, 31) + "&tbl=" + a0.tabl
        a0.wblogin.Navigate(logoutURL)
        ' @@
    End Sub
    Private Sub trvw_dClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvw.NodeMouseDoubleClick
        ' Clicking the already selected node does not raise AfterSelect, so a double-click on a
        ' top node while the text view shows re-runs the selection to reload its view.
        If txtview.Visible And e.Node.Parent Is Nothing Then
            trvwSelect(e.Node)
        End If
    End Sub

    Private Sub trvw_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trvw.AfterSelect
        menuGraph.Visible = False
        If e.Node Is Nothing Then Exit Sub
        If e.Node.Parent Is Nothing Then
            curNode = e.Node.Index
            ' curNodeChild is -1 for a top node, so the resize redraw never applies to it.
            curNodeChild = -1
        Else
            curNode = e.Node.Parent.Index
            curNodeChild = e.Node.Index
        End If
        ' The Variable menu is enabled for node 1 and every child of it.
        If curNode = 1 Then
            menuVariable.Enabled = True
        Else
            menuVariable.Enabled = False
        End If
        ' Errors while loading the view are ignored, leaving whatever was already set.
        On Error Resume Next
        trvwSelect(e.Node)                    ' select file
    End Sub
    Private Sub trvwSelect(ByRef tt As TreeNode)
        If tt Is Nothing Then Exit Sub
        If tt.Parent Is Nothing Then     ' top level
            Select Case tt.Index
                Case 0
                    nodeProjectSelected()
                    varshow = 0
                Case 1
                    ' Selecting node 1 moves the selection to its child 1, which raises
                    ' AfterSelect again and calls nodeVariablesSelected(False).
                    trvw.SelectedNode = trvw.Nodes(1).Nodes(1)
                Case Else
                    ' Top nodes from index 2 map to table forms one lower, e.g. node 3 recalls
                    ' form 2.
                    Dim datstpIndx = tt.Index - 1
                    recallTableForm(datstpIndx)
                    varshow = 0
            End Select
        Else
            Dim parInd = tt.Parent.Index
            If parInd = 1 Then           ' is datastep page
                If tt.Index = 0 Then nodeVariablesSelected(True)
                If tt.Index = 1 Then nodeVariablesSelected(False)
                If tt.Index >= 2 Then
                    ' Children of node 1 from index 2 map to data-step forms one lower, e.g. child
                    ' 2 recalls form 1.
                    Dim datstpIndx = tt.Index - 1
                    recallDtmgForm(datstpIndx)
                    varshow = 0
                End If
            Else
                ' Children of other top nodes are output files stored at wkpath\<fname2name of the
                ' text>\<text>. The right panel is cleared so only the new viewer remains.
                SplitContainer1.Panel2.Controls.Clear()
                Dim tmpver = fname2name(tt.Text).trim        '  temp dir
                Dim ftemp As String = a0.wkpath + "\" & tmpver & "\" & tt.Text
                If tt.Index = 0 Then
                    SplitContainer1.Panel2.Controls.Add(txtview)
                    txtview.Dock = DockStyle.Fill
                    If IO.File.Exists(ftemp) Then           ' log files
                        ' Child 0 is read as text, in the rencode encoding, into txtview.
                        Dim objReader As New System.IO.StreamReader(ftemp, System.Text.Encoding.GetEncoding(rencode))
                        txtview.Text = objReader.ReadToEnd()
                        objReader.Close()
                    Else
                        txtview.Text = "File not found"
                    End If
                Else
                    ' The panel is already cleared, so a missing file leaves it empty after the
                    ' message.
                    If Not IO.File.Exists(ftemp) Then
                        MsgBox("File not found")
                        Exit Sub
                    End If
                    SplitContainer1.Panel2.Controls.Add(wb)
                    wb.Dock = DockStyle.Fill
                    wb.Navigate(ftemp)
                    ' The graph menu appears only when fname2extension returns exactly "html".
                    ' AfterSelect hid it first.
                    If fname2extension(ftemp) = "html" Then menuGraph.Visible = True
                End If
                statusMessage.Text = ftemp
                varshow = 0
            End If
        End If
    End Sub
End Class
