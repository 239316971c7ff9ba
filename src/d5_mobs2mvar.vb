''' <summary>
''' A Windows form that collects the settings for one transpose step and stores them as seven
''' parallel Chr(0)-joined strings: parameter names in strtdparm and values in strtdvset, at indices
''' 0 to 6 (id, var, visit, suffix, keep, keepvst, outdata). loadform fills the four list views, the
''' output name, the suffix choice and the keep text by splitting a stored string with that same
''' index layout, and btnOK_Click rebuilds it from the controls, then calls saveDtmg and
''' MainFrame.wrtCode4theDtmgNumber. Each list view has the same mouse, drag and focus handlers:
''' they make that list MainFrame.curLstObj and bold its label after unboldlabel clears all four.
''' setkeepvisit turns the values of the single visit variable into "name = value" choices in
''' cbxkeep.
''' </summary>
Public Class d5_mobs2mvar
    ''' <summary>
    ''' strtdvset and strtdparm are written only by btnOK_Click; the other three public fields are
    ''' set by loadform from its arguments.
    ''' </summary>
    Public thisDtmgNumber As Integer, thisTableIndex As Integer, strtdvset As String, strtdparm As String, sasmacLsbName As String
    ''' <summary>
    ''' Second Chr(0) field of the stored title for a positive number, or empty when loadform gets
    ''' 0.
    ''' </summary>
    Dim nodeTxt As String

    Private Sub me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' loadform sets curFormObj as well, so the form is current whichever of the two runs
        ' first.
        MainFrame.curFormObj = Me
    End Sub

    ''' <summary>
    ''' Every call first clears the four lists, sets the default output name and picks suffix index
    ''' 0. A number of 0 stops there and a negative one also keeps only the defaults. A positive
    ''' number restores the saved settings on top of the defaults.
    ''' </summary>
    Sub loadform(ByVal importDtmgNumber As Integer, ByVal tbname As String, ByVal tbidx As Integer)
        thisTableIndex = tbidx
        sasmacLsbName = tbname
        MainFrame.curFormObj = Me

        Dim strtitlewords() As String, strtdwords() As String
        Dim tmp As String

        thisDtmgNumber = importDtmgNumber
        lstxvar.Items.Clear()
        lstcovf.Items.Clear()
        lstcovp.Items.Clear()
        lstadj1.Items.Clear()
        txtoutdata.Text = (a0.ssdname) & "_tp"
        cbxnewname.SelectedIndex = 0

        If importDtmgNumber = 0 Then
            nodeTxt = ""
        ElseIf importDtmgNumber > 0 Then
            ' From here on, a statement that fails is skipped. For example, a stored string with
            ' fewer than seven fields leaves the controls that need the missing fields at their
            ' defaults.
            On Error Resume Next
            strtitlewords = Split(a0.strtdtitle(importDtmgNumber), Chr(0))
            strtdwords = Split(a0.strtdvset(importDtmgNumber), Chr(0))

            ' Field indices match the layout that btnOK_Click writes: 6 outdata, 4 keep, 1 var, 0
            ' id, 2 visit, 3 suffix, 5 keepvst.
            txtoutdata.Text = strtdwords(6)
            nodeTxt = strtitlewords(1)

            tmp = strtdwords(4)                         ' string of x-var-names to transpose
            varname2ListviewItem(tmp, lstxvar)
            tmp = strtdwords(1)                         ' string  for var names for transpose
            varname2ListviewItem(tmp, lstcovf)
            tmp = strtdwords(0)                         ' string  for id of the variable
            varname2ListviewItem(tmp, lstcovp)

            tmp = strtdwords(2)                         ' string  for time variable
            varname2ListviewItem(tmp, lstadj1)

            ' The suffix is restored only when the stored value is 0 or 1; any other number keeps
            ' index 0.
            If CDbl(strtdwords(3)) = 0 Or CDbl(strtdwords(3)) = 1 Then
                cbxnewname.SelectedIndex = CInt(strtdwords(3))
            End If

            ' Must run after lstadj1 is filled, because it reads that list's first item. It
            ' rebuilds cbxkeep's items before the saved keep text below overwrites the selection.
            setkeepvisit()

            ' Any non-blank value counts. Stored fields "visit" and "2" give the text "visit=2",
            ' which btnOK_Click splits back to "2".
            If strtdwords(5).Trim() > "" Then
                cbxkeep.Text = strtdwords(2) & "=" & strtdwords(5)
            End If

        End If
    End Sub

    Private Sub txtoutdata_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtoutdata.TextChanged
        ' Normalised only while the box has no focus, so text set by loadform is rewritten but the
        ' user's typing is not changed mid-edit.
        If Not txtoutdata.Focused Then


            ' The name goes through fname2name first, then through str2ssdname with "D".
            txtoutdata.Text = str2ssdname(fname2name(txtoutdata.Text.Trim()), "D")
        End If
    End Sub

    ''' <summary>
    ''' Checks run in this order and stop at the first failure: at least one variable in lstcovf, a
    ''' non-blank output name, then at least one visit variable. Only the first item of lstadj1 is
    ''' stored.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim outdd As String

        If lstcovf.Items.Count < 1 Then
            MsgBox("No variables to transpose!")
            Exit Sub
        End If

        outdd = txtoutdata.Text.Trim

        If outdd = "" Then
            MsgBox("Please enter output file name!")
            Exit Sub
        End If

        If lstadj1.Items.Count < 1 Then
            MsgBox("No variable for visit!")
            Exit Sub
        End If

        Dim coviList As String, mappingList As String, vtmp() As String
        Dim strtdvsetX(), strtdparamX() As String

        ' Both lists join the text of column 1 with spaces; only the var list is trimmed.
        coviList = Trim(joinListViewVarName(lstcovf, 1, " "))
        mappingList = joinListViewVarName(lstxvar, 1, " ")

        ReDim strtdparamX(6)
        ReDim strtdvsetX(6)
        strtdparamX(0) = "id" : strtdvsetX(0) = joinListViewVarName(lstcovp, 1, " ").Trim
        strtdparamX(1) = "var" : strtdvsetX(1) = coviList
        strtdparamX(2) = "visit" : strtdvsetX(2) = lstadj1.Items(0).SubItems(1).Text.Trim
        ' The index is stored as the text "0" or "1", which loadform reads back through CDbl.
        strtdparamX(3) = "suffix" : strtdvsetX(3) = cbxnewname.SelectedIndex
        strtdparamX(4) = "keep" : strtdvsetX(4) = mappingList
        strtdparamX(5) = "keepvst" : strtdvsetX(5) = "" : vtmp = Split(cbxkeep.Text, "=")
        ' With exactly one "=" in the text, only the part after it is stored, trimmed, so "visit = 2"
        ' stores "2". With no "=", the whole text is stored.
        If UBound(vtmp) = 1 Then strtdvsetX(5) = Trim(vtmp(1)) Else strtdvsetX(5) = vtmp(0)
        strtdparamX(6) = "outdata" : strtdvsetX(6) = outdd

        ' Chr(0) is the field separator, so a value that contains Chr(0) would shift every later
        ' field when loadform splits it.
        strtdvset = Join(strtdvsetX, Chr(0))
        strtdparm = Join(strtdparamX, Chr(0))

        ' Code is written only when saveDtmg returns True. The number passed is the one loadform
        ' received, so it is 0 when the form was opened with 0.
        If (saveDtmg(outdd)) Then
            MainFrame.wrtCode4theDtmgNumber(thisDtmgNumber)
        End If
    End Sub

    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Me.Close()

    End Sub

    Private Sub cbxkeep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxkeep.Click
        setkeepvisit()
    End Sub

    ''' <summary>
    ''' Acts only when exactly one visit variable is listed; with none or several, cbxkeep is left
    ''' as it is. Column 0 of that item holds an integer index used with a0.vtxt. The third Chr(0)
    ''' field of that entry is split on tabs. For example, values "1", "2" and "3" for variable
    ''' visit give the items "visit = 1", "visit = 2" and "visit = 3".
    ''' </summary>
    Sub setkeepvisit()

        If lstadj1.Items.Count = 1 Then


            Dim vid As String, unique() As String, uvarname As String
            vid = lstadj1.Items(0).SubItems(0).Text
            unique = Split(Split(a0.vtxt(CInt(vid)), Chr(0))(2), Chr(9))
            ' When there are no values, the combobox keeps its previous items and text.
            If (UBound(unique) > 0 Or Trim(unique(0)) <> "") Then
                uvarname = lstadj1.Items(0).SubItems(1).Text.Trim()
                Dim dy As Integer
                cbxkeep.Items.Clear()
                For dy = 0 To UBound(unique)
                    cbxkeep.Items.Add(uvarname & " = " & unique(dy).Trim())
                Next
                ' Selecting the first value replaces any earlier text, which is why loadform
                ' writes the saved keep text only after calling this.
                cbxkeep.SelectedIndex = 0
            End If
        End If
    End Sub



    Private Sub btnaboutme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnaboutme.Click
        ' Help is looked up by this form's Name.
        showHelp(Me.Name.ToString.Trim)
    End Sub

    ''' <summary>
    ''' MouseUp records this list as current and bolds its label only if it is not bold yet. A right
    ''' button release also opens the shared context menu for this list.
    ''' </summary>
    Private Sub lstxvar_mouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstxvar.MouseUp
        MainFrame.curLstObj = lstxvar

        If Not lblxvar.Font.Bold Then
            unboldlabel()
            lblxvar.Font = New Font(lblxvar.Font, FontStyle.Bold)
        End If

        If e.Button = MouseButtons.Right Then
            showListviewContextMenu(lstxvar)
        End If
    End Sub


    Private Sub lstxvar_dClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstxvar.MouseDoubleClick
        showTableListViewTheVarCode()
    End Sub

    Private Sub lstxvar_drag(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstxvar.ItemDrag
        ' dragVarToTable is set to -1 before each drag starts, and every drag moves the selected
        ' items.
        MainFrame.dragVarToTable = -1
        DoDragDrop(lstxvar.SelectedItems, DragDropEffects.Move)
    End Sub

    Private Sub lstxvar_dragenter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstxvar.DragEnter
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub lstxvar_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstxvar.DragDrop
        MainFrame.curLstObj = lstxvar
        Dim p As Point
        ' Drop coordinates arrive in screen space and must be made client-relative before
        ' hit-testing. dname is Nothing when the drop lands on empty space.
        p = lstxvar.PointToClient(New Point(e.X, e.Y))
        Dim dname As ListViewItem
        dname = lstxvar.GetItemAt(p.X, p.Y)
        dragDropTableListView(lstxvar, dname)

        If Not lblxvar.Font.Bold Then
            unboldlabel()
            lblxvar.Font = New Font(lblxvar.Font, FontStyle.Bold)
        End If


    End Sub

    Private Sub lstxvar_gotfocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstxvar.GotFocus
        ' Focus bolds the label every time, unlike MouseUp, which checks first.
        unboldlabel()
        lblxvar.Font = New Font(lblxvar.Font, FontStyle.Bold)
        MainFrame.curLstObj = lstxvar
    End Sub
    '=========================================================
    '=========================================================

    Private Sub lstcovf_mouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstcovf.MouseUp
        ' The lstcovf, lstcovp and lstadj1 handlers repeat the lstxvar pattern, each with its own
        ' list and label.
        MainFrame.curLstObj = lstcovf

        If Not lblcovf.Font.Bold Then
            unboldlabel()
            lblcovf.Font = New Font(lblcovf.Font, FontStyle.Bold)
        End If
        If e.Button = MouseButtons.Right Then

            showListviewContextMenu(lstcovf)
        End If
    End Sub

    Private Sub lstcovf_dClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstcovf.MouseDoubleClick
        showTableListViewTheVarCode()
    End Sub

    Private Sub lstcovf_drag(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstcovf.ItemDrag
        MainFrame.dragVarToTable = -1
        DoDragDrop(lstcovf.SelectedItems, DragDropEffects.Move)
    End Sub

    Private Sub lstcovf_dragenter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstcovf.DragEnter
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub lstcovf_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstcovf.DragDrop
        MainFrame.curLstObj = lstcovf
        Dim p As Point
        p = lstcovf.PointToClient(New Point(e.X, e.Y))

        Dim dname As ListViewItem
        dname = lstcovf.GetItemAt(p.X, p.Y)

        dragDropTableListView(lstcovf, dname)

        If Not lblcovf.Font.Bold Then
            unboldlabel()
            lblcovf.Font = New Font(lblcovf.Font, FontStyle.Bold)
        End If
    End Sub

    Private Sub lstcovf_gotfocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstcovf.GotFocus
        unboldlabel()
        lblcovf.Font = New Font(lblcovf.Font, FontStyle.Bold)
        MainFrame.curLstObj = lstcovf
    End Sub
    '=========================================================
    '=========================================================
    Private Sub lstcovp_mouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstcovp.MouseUp
        MainFrame.curLstObj = lstcovp

        If Not lblcovp.Font.Bold Then
            unboldlabel()
            lblcovp.Font = New Font(lblcovp.Font, FontStyle.Bold)
        End If
        If e.Button = MouseButtons.Right Then

            showListviewContextMenu(lstcovp)
        End If
    End Sub

    Private Sub lstcovp_dClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstcovp.MouseDoubleClick
        showTableListViewTheVarCode()
    End Sub

    Private Sub lstcovp_drag(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstcovp.ItemDrag
        MainFrame.dragVarToTable = -1
        DoDragDrop(lstcovp.SelectedItems, DragDropEffects.Move)
    End Sub

    Private Sub lstcovp_dragenter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstcovp.DragEnter
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub lstcovp_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstcovp.DragDrop
        MainFrame.curLstObj = lstcovp
        Dim p As Point
        p = lstcovp.PointToClient(New Point(e.X, e.Y))
        Dim dname As ListViewItem
        dname = lstcovp.GetItemAt(p.X, p.Y)
        dragDropTableListView(lstcovp, dname)

        If Not lblcovp.Font.Bold Then
            unboldlabel()
            lblcovp.Font = New Font(lblcovp.Font, FontStyle.Bold)
        End If
    End Sub

    Private Sub lstcovp_gotfocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstcovp.GotFocus
        unboldlabel()
        lblcovp.Font = New Font(lblcovp.Font, FontStyle.Bold)
        MainFrame.curLstObj = lstcovp
    End Sub
    '=========================================================
    '=========================================================
    Private Sub lstadj1_mouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstadj1.MouseUp
        MainFrame.curLstObj = lstadj1

        If Not lbladj1.Font.Bold Then
            unboldlabel()
            lbladj1.Font = New Font(lbladj1.Font, FontStyle.Bold)
        End If
        If e.Button = MouseButtons.Right Then

            showListviewContextMenu(lstadj1)
        End If
    End Sub

    Private Sub lstadj1_dClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstadj1.MouseDoubleClick
        showTableListViewTheVarCode()
    End Sub

    Private Sub lstadj1_drag(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstadj1.ItemDrag
        MainFrame.dragVarToTable = -1
        DoDragDrop(lstadj1.SelectedItems, DragDropEffects.Move)
    End Sub

    Private Sub lstadj1_dragenter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstadj1.DragEnter
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub lstadj1_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstadj1.DragDrop
        MainFrame.curLstObj = lstadj1
        Dim p As Point
        p = lstadj1.PointToClient(New Point(e.X, e.Y))
        Dim dname As ListViewItem
        dname = lstadj1.GetItemAt(p.X, p.Y)

        dragDropTableListView(lstadj1, dname)

        If Not lbladj1.Font.Bold Then
            unboldlabel()
            lbladj1.Font = New Font(lbladj1.Font, FontStyle.Bold)
        End If
    End Sub

    Private Sub lstadj1_gotfocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstadj1.GotFocus
        unboldlabel()
        lbladj1.Font = New Font(lbladj1.Font, FontStyle.Bold)
        MainFrame.curLstObj = lstadj1
    End Sub
    '=============================================================
    '=============================================================
    Public Sub unboldlabel()
        ' Each label gets a new regular Font. Resetting all four means at most one label is bold
        ' once the caller bolds its own.
        lblxvar.Font = New Font(lblxvar.Font, FontStyle.Regular)
        lblcovf.Font = New Font(lblcovf.Font, FontStyle.Regular)
        lblcovp.Font = New Font(lblcovp.Font, FontStyle.Regular)
        lbladj1.Font = New Font(lbladj1.Font, FontStyle.Regular)
    End Sub

End Class
