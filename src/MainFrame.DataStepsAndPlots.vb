Imports System.IO
Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after each page load in wbd and acts only when the URL contains "p=wrtRdtmg", compared
    ''' without regard to case. The page text is split on "##&lt;-&gt;##". Field 1 is a numeric id
    ''' passed on as scid, field 2 is a numeric child index under tree node 1, and field 3 is the
    ''' base name of an existing .R file in the datastep folder. Helper files are written, library
    ''' calls and R code are appended to that .R file, and the step is then selected and run.
    ''' </summary>
    Private Sub wbd_DocumentCompleted(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wbd.DocumentCompleted
        Dim tmp = wbd.Url.ToString
        If InStr(tmp, "p=wrtRdtmg", CompareMethod.Text) > 0 Then
            Dim tmp4 As String = wbd.DocumentText.ToString
            '''''''''''''''  bundleLayout  ''''''''''''''''''''''''
            '1####R code###R package##packages ##R package##1#
            '1#-----------------------------------------------
            '++?>
            '2#++?>
            '1####R code###
            '1#-----------------------------------------------
            '``此处替换为实际R程序代码<<'
            '2#``此处替换为实际R程序代码<<'
            '1#
            '1####Write File###FNAME###文件1###
            '1#----------------------------
            '``文件1内容<<'
            '2#``文件1内容<<'
            '1#
            '1####Write File###FNAME###文件2###
            '1#----------------------------
            '``文件2内容<<'
            '2#``文件2内容<<'
            '++?>
            '3#++?>
            'END++?>
            Dim ret4() As String = Split(tmp4, "##<->##")
            ' Fewer than five "##<->##" fields means the page holds no generated code. On Error
            ' Resume Next lets a page without a "title>" tag still reach the message box.
            If UBound(ret4) < 4 Then
                On Error Resume Next
                ' A URL longer than 2083 characters gets the reduce-variables message. Otherwise
                ' the message is the page title text up to the next "<".
                Dim msg = "" : Dim tmp6 = Len(tmp) : If tmp6 > 2083 Then
                    msg = "Please reduce the number of variables and try again!"
                Else : msg = Split(Split(ret4(0), "title>")(1), "<")(0) & ", please try again!"
                End If
                MsgBox(msg) : Exit Sub
            End If
            If Not IsNumeric(ret4(1)) Then Exit Sub
            Dim scid As String = ret4(1)
            ' At least two "###R code###" markers are required, and ret5(1), the text between the
            ' first two, is the code that gets appended.
            Dim ret5() As String = Split(tmp4, "###R code###")
            If UBound(ret5) < 2 Then Exit Sub
            Dim ret6() As String = Split(tmp4, "###Write File###")
            ' Each piece between successive "###Write File###" markers is one file. The loop bound
            ' leaves out the last piece, so three markers give pieces 1 and 2.
            If UBound(ret6) > 1 Then
                For ckf = 1 To UBound(ret6) - 1
                    Dim ret7() As String = Split(ret6(ckf), "###FNAME###")
                    ' A piece needs exactly one "###FNAME###". The trimmed text before it is the
                    ' file name and the trimmed text after it is the content, which replaces any
                    ' existing file, written with encoding rencode.
                    If UBound(ret7) = 1 Then
                        Dim fname As String = a0.wkpath & "\datastep\" & Trim(ret7(0))
                        ' The file is written only when isInsideFolder accepts the path for both
                        ' the working folder and its datastep subfolder. Other names are skipped.
                        If Not isInsideFolder(a0.wkpath, fname) OrElse Not isInsideFolder(a0.wkpath & "\datastep", fname) Then Continue For
                        Dim newfile As System.IO.StreamWriter
                        newfile = New System.IO.StreamWriter(fname, False, System.Text.Encoding.GetEncoding(rencode))
                        newfile.WriteLine(Trim(ret7(1))) : newfile.Close()
                    End If
                Next
            End If
            ' From here tmp4 is reused as the buffer for the text to append. The package list is
            ' the trimmed text between the first two "##R package##" markers.
            Dim tmp7 As String = ""
            Dim ret8() As String = Split(tmp4, "##R package##")
            tmp4 = ""
            If UBound(ret8) > 1 Then tmp7 = Trim(ret8(1))
            If tmp7 > "" Then
                ' Names are separated by single spaces, and the empty entries left by repeated
                ' spaces are skipped. For example, "a  b" gives two library lines, each preceded
                ' by CRLF.
                ret8 = Split(tmp7, " ")
                For ckf = 0 To UBound(ret8)
                    If Trim(ret8(ckf)) > "" Then
                        tmp4 = tmp4 & vbCrLf & "library(" & ret8(ckf) & ",lib.loc=R.LibLocation)"
                    End If
                Next
            End If
            tmp4 = tmp4 & vbCrLf & ret5(1).Replace(vbLf, vbCrLf)
            ' The .R file must lie inside the datastep folder and must already exist, because the
            ' new text is appended (True) rather than written to a new file.
            Dim fname2 As String = a0.wkpath & "\datastep\" & ret4(3) & ".R"
            If Not isInsideFolder(a0.wkpath & "\datastep", fname2) Then Exit Sub
            If Not System.IO.File.Exists(fname2) Then Exit Sub
            Dim ts2 = New System.IO.StreamWriter(fname2, True, System.Text.Encoding.GetEncoding(rencode))
            ts2.WriteLine(tmp4) : ts2.Close()
            Dim pgm = fname2name(fname2)
            ' Children 0 and 1 of node 1 are the variable views, so did = 1 selects child 2.
            ' Setting SelectedNode raises AfterSelect, which loads that step's form before the
            ' code runs.
            If Not IsNumeric(ret4(2)) Then Exit Sub
            Dim did As Integer = CInt(ret4(2))
            trvw.Nodes(1).Expand()
            trvw.SelectedNode = trvw.Nodes(1).Nodes(did + 1)
            runCode4DTMG(fname2, ret4(3), scid)
        End If
    End Sub

    ''' <summary>
    ''' An existing zip is deleted first so that zip.exe, run from the program folder with "-r
    ''' name.zip .", builds a fresh archive of the working folder. The call blocks until zip exits,
    ''' and only exit code 0 shows the success message.
    ''' </summary>
    Public Sub zipProject()
        If File.Exists(a0.wkpath & "\" & a0.projname & ".zip") Then File.Delete(a0.wkpath & "\" & a0.projname & ".zip")
        Dim whichEditor1 As String = a0.myPath0 & "\zip.exe"
        If Not File.Exists(whichEditor1) Then MsgBox("zip.exe not found!") : Exit Sub
        Dim psiOpt1 As ProcessStartInfo = New ProcessStartInfo
        psiOpt1.FileName = whichEditor1
        psiOpt1.WorkingDirectory = a0.wkpath
        psiOpt1.Arguments = " -r " & a0.projname & ".zip ."
        Dim proc1 As Process = Process.Start(psiOpt1)
        proc1.WaitForExit()
        Dim status As Integer = proc1.ExitCode
        proc1.Close()
        If status = 0 Then MsgBox(a0.wkpath & "\" & a0.projname & ".zip created!")
    End Sub

    Public Sub trvw_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trvw.ItemDrag
        ' The dragged TreeNode is carried as the drag data and read back in trvw_DragDrop.
        Me.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
    Public Sub trvw_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles trvw.DragEnter
        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Reorders table nodes, which are root nodes at index 2 or higher. The three parallel a0
    ''' arrays (title, parameters, variable set) are shifted first, then the tree node is re-created
    ''' at the drop position with its children's texts.
    ''' </summary>
    Public Sub trvw_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles trvw.DragDrop
        ' Both the current selection and the dragged node must be root nodes, so child nodes never
        ' move.
        If trvw.SelectedNode Is Nothing Then Exit Sub
        If Not trvw.SelectedNode.Parent Is Nothing Then Exit Sub
        Dim selectedNode As TreeNode = e.Data.GetData("System.Windows.Forms.TreeNode")
        If selectedNode.Parent IsNot Nothing Then Exit Sub
        ' actual tree movement (remove and insert node)
        Dim selnodeID As Integer = 0 : Dim pnodeID As Integer = 0 : Dim selnodeIDt As Integer = 0 : Dim selnodeIDf As Integer = 0
        selnodeID = selectedNode.Index
        ' The drop coordinates are in screen space and must be converted to client space before
        ' GetNodeAt.
        Dim mousePosition As Point = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))
        Dim targetNode As TreeNode = CType(sender, TreeView).GetNodeAt(mousePosition)
        If targetNode Is Nothing Then Exit Sub
        pnodeID = targetNode.Index
        If targetNode.Parent IsNot Nothing Then Exit Sub
        selnodeIDt = pnodeID : selnodeIDf = selnodeID
        If selnodeIDt = selnodeIDf Then Exit Sub
        ' Nodes 0 (project) and 1 (data) stay fixed, and neither can be a source or a target.
        If pnodeID < 2 Or selnodeID < 2 Then Exit Sub
        ' Root node n corresponds to array entry n-1, so the dragged entry is saved before the
        ' shift overwrites it.
        Dim tbn As String = a0.strtbtitle(selnodeID - 1)
        Dim tbv As String = a0.strtbvset(selnodeID - 1)
        Dim tbr As String = a0.strtbparm(selnodeID - 1)
        ' Moving up, for example from node 5 to node 3, copies entry 3 into 4 and entry 2 into 3,
        ' and then the saved entry goes into 2.
        If pnodeID < selnodeID Then
            For ckf = selnodeID - 1 To pnodeID Step -1
                a0.strtbtitle(ckf) = a0.strtbtitle(ckf - 1)
                a0.strtbparm(ckf) = a0.strtbparm(ckf - 1)
                a0.strtbvset(ckf) = a0.strtbvset(ckf - 1)
            Next
        Else
            ' Moving down, for example from node 3 to node 5, copies entry 3 into 2 and entry 4
            ' into 3, and then the saved entry goes into 4.
            For ckf = selnodeID - 1 To pnodeID - 2
                a0.strtbtitle(ckf) = a0.strtbtitle(ckf + 1)
                a0.strtbparm(ckf) = a0.strtbparm(ckf + 1)
                a0.strtbvset(ckf) = a0.strtbvset(ckf + 1)
            Next
        End If
        a0.strtbtitle(pnodeID - 1) = tbn
        a0.strtbparm(pnodeID - 1) = tbr
        a0.strtbvset(pnodeID - 1) = tbv
        ' When moving down, the source is still in place, so the new node goes after the target.
        ' From 3 to 5 it is inserted at 6 and becomes 5 once node 3 is removed.
        If pnodeID > selnodeID Then pnodeID = pnodeID + 1
        If pnodeID >= trvw.Nodes.Count Then
            trvw.Nodes.Add(trvw.Nodes(selnodeID).Text)
        Else
            'Insert the node in the selected node
            trvw.Nodes.Insert(pnodeID, trvw.Nodes(selnodeID).Text)
        End If
        ' When moving up, the insertion pushes the source one index further down. From 5 to 3 the
        ' source is then at 6.
        If pnodeID < selnodeID Then selnodeID = selnodeID + 1
        ' Only the child texts are copied to the new node. The originals are removed backwards so
        ' the remaining indices stay valid.
        If trvw.Nodes(selnodeID).Nodes.Count > 0 Then
            For ckf = 0 To trvw.Nodes(selnodeID).Nodes.Count - 1
                trvw.Nodes(pnodeID).Nodes.Add(trvw.Nodes(selnodeID).Nodes(ckf).Text)
            Next
            For ckf = trvw.Nodes(selnodeID).Nodes.Count - 1 To 0 Step -1
                trvw.Nodes(selnodeID).Nodes.RemoveAt(ckf)
            Next
        End If
        'Remove the drop node
        trvw.Nodes.RemoveAt(selnodeID)
        ' Selection goes to the target's original index, clamped to the last node.
        If selnodeIDt >= trvw.Nodes.Count Then selnodeIDt = trvw.Nodes.Count - 1
        trvw.SelectedNode = trvw.Nodes(selnodeIDt)
    End Sub

    Private Sub save2group1_Click(sender As Object, e As System.EventArgs) Handles save2group1.Click
        ' grp1 takes the page's "selected" text. grp1upd = 1 stops updatePlot from reading group 1
        ' back from the page for this update.
        grp1 = wb.Document.GetElementById("selected").InnerText
        grp1upd = 1
        Dim answer As Integer = MsgBox("Update the plot ==>", MsgBoxStyle.YesNo)
        If answer = MsgBoxResult.Yes Then updatePlot()
        Exit Sub
    End Sub

    Private Sub save2group2_Click(sender As Object, e As System.EventArgs) Handles save2group2.Click
        ' The same as group 1, but for grp2 and grp2upd.
        grp2 = wb.Document.GetElementById("selected").InnerText
        grp2upd = 1
        Dim answer As Integer = MsgBox("Update the plot ==>", MsgBoxStyle.YesNo)
        If answer = MsgBoxResult.Yes Then updatePlot()
        Exit Sub
    End Sub

    Private Sub cleargroup1_Click(sender As Object, e As System.EventArgs) Handles cleargroup1.Click
        ' An empty group writes c() into the R code, so no points are marked for it.
        grp1 = ""
        grp1upd = 1
        Dim answer As Integer = MsgBox("Update the plot ==>", MsgBoxStyle.YesNo)
        If answer = MsgBoxResult.Yes Then updatePlot()
        Exit Sub
    End Sub

    Private Sub cleargroup2_Click(sender As Object, e As System.EventArgs) Handles cleargroup2.Click
        grp2 = ""
        grp2upd = 1
        Dim answer As Integer = MsgBox("Update the plot ==>", MsgBoxStyle.YesNo)
        If answer = MsgBoxResult.Yes Then updatePlot()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Rewrites the block between the first two "######SELECT.POINTS######" markers in
    ''' wkpath\name\name.R, where name is the base name of wb's URL. The new block marks group 1 ids
    ''' as 1 and group 2 ids as 2, then R is rerun and the plot redrawn. Errors are ignored.
    ''' </summary>
    Private Sub updatePlot()
        On Error Resume Next
        ' A group not just set by a button is reread from the page's "group1" or "group2" element.
        ' If only group 2 holds ids, they move to group 1.
        If grp1upd = 0 Then grp1 = wb.Document.GetElementById("group1").InnerText
        If grp2upd = 0 Then grp2 = wb.Document.GetElementById("group2").InnerText
        If grp1 = "" And grp2 > "" Then grp1 = grp2 : grp2 = ""
        ' The flags are reset so that the next update reads the page again unless a button sets a
        ' group first.
        grp1upd = 0 : grp2upd = 0 : Dim tmp = wb.Url.ToString
        Dim scid = fname2name(tmp)
        Dim fname2 As String = a0.wkpath & "\" & scid & "\" & scid & ".R"
        If Not System.IO.File.Exists(fname2) Then Exit Sub
        Dim sr2 = New IO.StreamReader(fname2, System.Text.Encoding.GetEncoding(rencode))
        Dim rcode2 = sr2.ReadToEnd() : sr2.Close()
        Dim tmps = Split(rcode2, "######SELECT.POINTS######")
        If UBound(tmps) < 2 Then Exit Sub
        Dim newfile As System.IO.StreamWriter
        newfile = New System.IO.StreamWriter(fname2, False, System.Text.Encoding.GetEncoding(rencode))
        newfile.WriteLine(tmps(0))
        newfile.WriteLine("######SELECT.POINTS######") : newfile.WriteLine(" ")
        newfile.WriteLine("slt.0<-rep(0,length(tmp.id))")
        ' The group text goes verbatim inside c(), so it must be a comma-separated R value list.
        ' Group 2 is assigned last, so an id in both groups ends up as 2.
        newfile.WriteLine("tmp.grp1<-c(" & grp1 & ")")
        newfile.WriteLine("tmp.grp2<-c(" & grp2 & ")")
        newfile.WriteLine("slt.0[match(tmp.grp1,tmp.id)]<-1")
        newfile.WriteLine("slt.0[match(tmp.grp2,tmp.id)]<-2")
        newfile.WriteLine(" ") : newfile.WriteLine("######SELECT.POINTS######")
        newfile.WriteLine(tmps(2)) : newfile.Close()
        runRprogram(fname2, False, "")
        ' With psmooth 0, switchPlot(0) rewrites the .html and refreshes. Otherwise the page is
        ' only refreshed.
        If psmooth = 0 Then
            switchPlot(0)
        Else
            wb.Refresh()
        End If
    End Sub
    Private Sub comparegroups_Click(sender As Object, e As System.EventArgs) Handles comparegroups.Click
        updatePlot()
    End Sub

    Private Sub plotresd_Click(sender As Object, e As System.EventArgs) Handles plotresd.Click
        switchPlot(0)
    End Sub

    Private Sub plotpred_Click(sender As Object, e As System.EventArgs) Handles plotpred.Click
        switchPlot(1)
    End Sub
    ''' <summary>
    ''' Stores p in psmooth and replaces the line between the first two "//SWITCH" markers of
    ''' wkpath\name\name.html with a script assignment choosing r (p = 0) or v (p = 1), then reloads
    ''' wb. Any other p leaves the block empty.
    ''' </summary>
    Private Sub switchPlot(ByVal p As Integer)
        On Error Resume Next : psmooth = p
        Dim tmp = wb.Url.ToString
        Dim scid = fname2name(tmp)
        Dim fname2 As String = a0.wkpath & "\" & scid & "\" & scid & ".html"
        If Not System.IO.File.Exists(fname2) Then Exit Sub
        Dim sr2 = New IO.StreamReader(fname2, System.Text.Encoding.GetEncoding(rencode))
        Dim rcode2 = sr2.ReadToEnd() : sr2.Close()
        Dim tmps = Split(rcode2, "//SWITCH")
        If UBound(tmps) < 2 Then Exit Sub
        Dim newfile As System.IO.StreamWriter
        newfile = New System.IO.StreamWriter(fname2, False, System.Text.Encoding.GetEncoding(rencode))
        newfile.WriteLine(tmps(0))
        newfile.WriteLine("//SWITCH")
        If psmooth = 0 Then newfile.WriteLine("var y = r; var psmooth = 0;")
        If psmooth = 1 Then newfile.WriteLine("var y = v; var psmooth = 1;")
        newfile.WriteLine("//SWITCH")
        newfile.WriteLine(tmps(2)) : newfile.Close()
        wb.Refresh()
    End Sub

    ''' <summary>
    ''' Sets the project panel captions from the project name. The view and zip website buttons are
    ''' enabled only when the _website\index.html file exists, the data page view only when
    ''' _datadst.htm exists, and the caption reads Upload when nprojhost &gt; 0.
    ''' </summary>
    Private Sub setproject_grp()
        btnviewProjHtml.Text = "View project website: " & a0.projname & ".htm"
        btnviewDatadstHtml.Text = "View data webpage: " & a0.projname & "_datadst.htm"
        btnviewDatastepLst.Text = "View new variable log: " & a0.projname & "_datastep.lst"
        If a0.nprojhost > 0 Then
            btnzipProjHtml.Text = "Zip/Upload project website: " & a0.projname & ".htm"
        Else
            btnzipProjHtml.Text = "Zip project website: " & a0.projname & ".htm"
        End If
        If File.Exists(a0.wkpath & "\" & a0.projname & "_website\index.html") Then
            btncreateProjHtml.Text = "Update project website: " & a0.projname & ".htm"
            btnviewProjHtml.Enabled = True : btnzipProjHtml.Enabled = True
        Else
            btncreateProjHtml.Text = "Create project website: " & a0.projname & ".htm"
            btnviewProjHtml.Enabled = False : btnzipProjHtml.Enabled = False
        End If
        btnzipProjPath.Text = "Zip project files: " & a0.projname & ".zip"
        If File.Exists(a0.wkpath & "\" & a0.projname & "_datadst.htm") Then
            btncreateDatadstHtml.Text = "Update data webpage: " & a0.projname & "_datadst.htm"
            btnviewDatadstHtml.Enabled = True
        Else
            btncreateDatadstHtml.Text = "Create data webpage: " & a0.projname & "_datadst.htm"
            btnviewDatadstHtml.Enabled = False
        End If
        ' The new-variable log is enabled only when new variables exist, for example nv = 10 and
        ' nnv = 13.
        If a0.nnv > a0.nv Then btnviewDatastepLst.Enabled = True : Exit Sub
        btnviewDatastepLst.Enabled = False : Exit Sub
    End Sub

    Private Sub btncreateProjHtml_Click(sender As System.Object, e As System.EventArgs) Handles btncreateProjHtml.Click
        updateProjectHTM()
    End Sub

    Private Sub btnviewProjHtml_Click(sender As System.Object, e As System.EventArgs) Handles btnviewProjHtml.Click
        viewProjectHTM()
    End Sub

    Private Sub btnzipProjHtml_Click(sender As System.Object, e As System.EventArgs) Handles btnzipProjHtml.Click
        zipWebsite()
    End Sub

    Private Sub btncreateDatadstHtml_Click(sender As System.Object, e As System.EventArgs) Handles btncreateDatadstHtml.Click
        updateDataDstHTM()
    End Sub

    Private Sub btnviewDatadstHtml_Click(sender As System.Object, e As System.EventArgs) Handles btnviewDatadstHtml.Click
        viewDataDstHTM()
    End Sub

    Private Sub btnviewDatastepLst_Click(sender As System.Object, e As System.EventArgs) Handles btnviewDatastepLst.Click
        createDatastepLST()
    End Sub

    Private Sub btnzipProjPath_Click(sender As System.Object, e As System.EventArgs) Handles btnzipProjPath.Click
        zipProject()
    End Sub

    Private Sub wb_DocumentTitleChanged(sender As System.Object, e As System.EventArgs) Handles wb.DocumentTitleChanged
        ' These names follow act2menuItemName's "kind_target_method" form, so "S_Me_newproject"
        ' calls Me.newproject.
        If Trim(wb.DocumentTitle.ToString) = "createNew" Then act2menuItemName("S_Me_newproject") ' changes to create new project instead
        If Trim(wb.DocumentTitle.ToString) = "openProject" Then act2menuItemName("S_Me_openproject")
    End Sub
End Class
