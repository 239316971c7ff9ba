''' <summary>
''' Collects the setup for one of four statistics modes (REG, PFL, AOV, CHG) and saves it as a job.
''' The user fills three lists whose rows pair up by index: lstcovf holds the Y or first variables,
''' lstxvar the X or second variables, and lsttime one time, test or group value per row. A checked
''' list, sltnv, offers output variable names. Checking a mode box runs setoptions, which sets
''' labels, the prefix and combo defaults, and then calls initialnewvar to rebuild sltnv. sltnvpref
''' records the prefix that the sltnv names currently carry, so txtvpref_TextChanged and
''' getCheckedNewVar can swap it for the prefix now in the box. loadform restores a saved job from
''' null-separated fields. btnOK_Click validates through chkform and writes eight fields back in the
''' same order.
''' </summary>
Public Class d8_varstat

    ''' <summary>
    ''' Job number given to loadform; only a value above zero makes loadform restore saved fields,
    ''' and the number goes to MainFrame.wrtCode4theDtmgNumber after a successful save.
    ''' </summary>
    Public thisDtmgNumber As Integer
    Public thisTableIndex As Integer
    ''' <summary>
    ''' Filled by btnOK_Click with eight values joined by vbNullChar, in the order yvar, xvar, time,
    ''' vpref, chkStat, cbxtime, vkeep, outdata; loadform reads that same field order from
    ''' a0.strtdvset.
    ''' </summary>
    Public strtdvset As String
    ''' <summary>
    ''' Names of the eight fields in strtdvset, in the same order and joined the same way.
    ''' </summary>
    Public strtdparm As String
    Public sasmacLsbName As String
    ''' <summary>
    ''' Height of sltnv at load time, so btnsltnv_Click can switch between this height and the
    ''' expanded height of 500.
    ''' </summary>
    Private sltnvHt As Integer
    ' The prefix with its dot, or "" for none, that the names in sltnv were built with.
    Private sltnvpref As String = ""
    Private sortvname As Boolean = False

    ''' <summary>
    ''' Each list grows by the amount the form height exceeds 708. A form 808 high gives lists 529
    ''' high, and a form shorter than 708 makes them shorter than 429.
    ''' </summary>
    Private Sub me_sizeChange(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        Dim hhght As Integer = Me.Height - 708
        lstcovf.Height = 429 + hhght
        lstxvar.Height = 429 + hhght
        lsttime.Height = 429 + hhght
    End Sub

    ''' <summary>
    ''' Registers this form as MainFrame.curFormObj and saves the checked list's starting height
    ''' before any expansion.
    ''' </summary>
    Private Sub me_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        MainFrame.curFormObj = Me
        sltnvHt = sltnv.Height
    End Sub

    ''' <summary>
    ''' Restores a saved job. Fields come from a0.strtdvset split on vbNullChar: 0 Y names, 1 X
    ''' names, 2 space-separated time values, 3 prefix, 4 mode code, 5 combo text, 6 checked output
    ''' names.
    ''' </summary>
    Public Sub loadform(importDtmgNumber As Integer, tbname As String, tbidx As Integer)
        Dim ss() As String, aa() As String
        Dim vv As Object
        Dim i As Integer

        thisTableIndex = tbidx
        sasmacLsbName = tbname
        MainFrame.curFormObj = Me

        thisDtmgNumber = importDtmgNumber
        If importDtmgNumber > 0 Then
            ' From here, a statement that raises an error is skipped and the next one runs, so a
            ' bad field does not stop the restore.
            On Error Resume Next
            ss = Split(a0.strtdtitle(importDtmgNumber), vbNullChar)
            aa = Split(a0.strtdvset(importDtmgNumber), vbNullChar)
            ' At least seven fields, indexes 0 to 6, are needed; with fewer, the form is left as
            ' it is.
            If UBound(aa) < 6 Then
                Return
            End If

            If Trim(aa(0)) > "" Then
                ' The list goes to varname2ListviewItem through an Object variable and is assigned
                ' back afterwards; the other list helpers on this form are called the same way.
                vv = lstcovf
                varname2ListviewItem(aa(0), vv)
                lstcovf = vv
            End If
            If Trim(aa(1)) > "" Then
                vv = lstxvar
                varname2ListviewItem(aa(1), vv)
                lstxvar = vv
            End If
            If Trim(aa(2)) > "" Then
                ' Each space-separated value becomes one row, so "1 2 3" gives three rows in the
                ' time list.
                ss = Split(aa(2), " ")
                For i = 0 To UBound(ss)
                    Dim lvit As New ListViewItem(ss(i))
                    lsttime.Items.Add(lvit)
                Next
            End If
            cbxtime.Items.Clear()
            ' Checking a radio button raises CheckedChanged, and setoptions then resets the
            ' prefix, combo items, heading and output list to the mode defaults. For that reason
            ' the saved prefix and heading are written after this block, and the output list is
            ' rebuilt again before the saved checks are restored.
            If aa(4) = "REG" Then
                chkreg.Checked = True
            ElseIf aa(4) = "PFL" Then
                chkprofile.Checked = True
            ElseIf aa(4) = "AOV" Then
                chkanova.Checked = True
            ElseIf aa(4) = "CHG" Then
                chkpair.Checked = True
            End If
            txtvpref.Text = aa(3)
            cbxtime.Text = aa(5)
            lsttime.Columns(0).Text = aa(5)
            ' Rebuilds the output names with the restored prefix and time values, and only then
            ' applies the saved checks, because checking the mode box above already built a list
            ' under the mode defaults.
            initialnewvar()
            setNewVarChecked(aa(6))
        End If
    End Sub

    ''' <summary>
    ''' Applies the checked mode. It first disables the X list, combo and time list, then each
    ''' branch enables what that mode uses: REG and PFL use all three, AOV uses combo and time but
    ''' not X, and CHG uses X but not the time list. With no box checked, all four stay disabled and
    ''' the combo stays empty. Unchecking the other boxes can raise their CheckedChanged and run
    ''' this method again. Setting txtvpref.Text raises txtvpref_TextChanged before initialnewvar
    ''' rebuilds the output list, so the list always ends with this mode's defaults.
    ''' </summary>
    Public Sub setoptions()
        cbxtime.Items.Clear()
        lblxvar.Enabled = False
        lstxvar.Enabled = False
        cbxtime.Enabled = False
        lsttime.Enabled = False
        If chkreg.Checked = True Then
            chkanova.Checked = False
            chkprofile.Checked = False
            chkpair.Checked = False
            lblxvar.Enabled = True
            lstxvar.Enabled = True
            cbxtime.Enabled = True
            lsttime.Enabled = True
            cbxtime.Items.Add("Time")
            cbxtime.Text = "Time"
            lsttime.Columns(0).Text = "Time"
            lblxvar.Text = "Independent (X)"
            lblcovf.Text = "Dependent (Y)"
            txtvpref.Text = "REG"
            initialnewvar()
        ElseIf chkanova.Checked = True Then
            chkreg.Checked = False
            chkprofile.Checked = False
            chkpair.Checked = False
            cbxtime.Enabled = True
            lsttime.Enabled = True
            cbxtime.Items.Add("Group")
            cbxtime.Text = "Group"
            lsttime.Columns(0).Text = "Group"
            lblcovf.Text = "Variable"
            txtvpref.Text = "AOV"
            initialnewvar()
        ElseIf chkprofile.Checked = True Then
            chkanova.Checked = False
            chkreg.Checked = False
            chkpair.Checked = False
            lblxvar.Enabled = True
            lstxvar.Enabled = True
            cbxtime.Enabled = True
            lsttime.Enabled = True
            cbxtime.Items.Add("Time")
            ' In PFL mode the combo offers a second choice, and initialnewvar and chkform treat
            ' any text other than "Time" as repeated tests.
            cbxtime.Items.Add("Test")
            cbxtime.Text = "Time"
            lsttime.Columns(0).Text = "Time"
            lblxvar.Text = "Group II"
            lblcovf.Text = "Group I"
            txtvpref.Text = "PFL"
            initialnewvar()
        ElseIf chkpair.Checked = True Then
            chkreg.Checked = False
            chkprofile.Checked = False
            chkanova.Checked = False
            lblxvar.Enabled = True
            lstxvar.Enabled = True
            cbxtime.Items.Add("Group")
            cbxtime.Text = "Group"
            lsttime.Columns(0).Text = "Group"
            lblcovf.Text = "Baseline"
            lblxvar.Text = "Follow Up"
            txtvpref.Text = "CHG"
            initialnewvar()
        End If

    End Sub

    ''' <summary>
    ''' Sets both labels to regular. Callers then bold one label, so the bold label marks the list
    ''' that MainFrame.curLstObj points to.
    ''' </summary>
    Public Sub unboldlabel()
        lblxvar.Font = New Font(lblxvar.Font, FontStyle.Regular)
        lblcovf.Font = New Font(lblcovf.Font, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Makes the Y list the current list, bolds its label, and on a right click opens the shared
    ''' context menu for it. Every lstcovf handler does nothing while the list is hidden.
    ''' </summary>
    Private Sub lstcovf_mouseup(sender As Object, e As MouseEventArgs) Handles lstcovf.MouseUp
        If lstcovf.Visible = False Then
            Return
        End If
        MainFrame.curLstObj = lstcovf
        If lblcovf.Font.Bold = False Then
            unboldlabel()
            lblcovf.Font = New Font(lblcovf.Font, FontStyle.Bold)
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim vv As Object = lstcovf
            showListviewContextMenu(vv)
            lstcovf = vv
        End If
    End Sub

    ''' <summary>
    ''' A double click on the Y list runs showTableListViewTheVarCode.
    ''' </summary>
    Private Sub lstcovf_dClick(sender As Object, e As MouseEventArgs) Handles lstcovf.MouseDoubleClick
        If lstcovf.Visible = False Then
            Return
        End If
        showTableListViewTheVarCode()
    End Sub

    ''' <summary>
    ''' Sets MainFrame.dragVarToTable to -1 and then starts a move drag that carries the selected
    ''' items.
    ''' </summary>
    Private Sub lstcovf_drag(sender As Object, e As System.EventArgs) Handles lstcovf.ItemDrag
        If lstcovf.Visible = False Then
            Return
        End If
        MainFrame.dragVarToTable = -1
        DoDragDrop(lstcovf.SelectedItems, DragDropEffects.Move)
    End Sub

    Private Sub lstcovf_dragenter(sender As Object, e As DragEventArgs) Handles lstcovf.DragEnter
        If lstcovf.Visible = False Then
            Return
        End If
        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' The drop point arrives in screen coordinates and is converted to list coordinates to find
    ''' the row under it. That row is Nothing when the drop lands below the last row, and it goes to
    ''' dragDropTableListView together with the target list.
    ''' </summary>
    Private Sub lstcovf_DragDrop(sender As Object, e As DragEventArgs) Handles lstcovf.DragDrop
        If lstcovf.Visible = False Then
            Return
        End If

        MainFrame.curLstObj = lstcovf
        Dim p As Point
        Dim ff As ListViewItem
        p = lstcovf.PointToClient(New Point(e.X, e.Y))
        ff = lstcovf.GetItemAt(p.X, p.Y)

        Dim vv As Object = lstcovf
        Dim ff1 As Object = ff
        dragDropTableListView(vv, ff1)
        ff = ff1
        lstcovf = vv

        If lblcovf.Font.Bold = False Then
            unboldlabel()
            lblcovf.Font = New Font(lblcovf.Font, FontStyle.Bold)
        End If
    End Sub

    ''' <summary>
    ''' On focus, only the Y label is bold and the Y list becomes MainFrame.curLstObj.
    ''' </summary>
    Private Sub lstcovf_gotfocus(sender As Object, e As System.EventArgs) Handles lstcovf.GotFocus
        If lstcovf.Visible = False Then
            Return
        End If
        unboldlabel()
        lblcovf.Font = New Font(lblcovf.Font, FontStyle.Bold)
        MainFrame.curLstObj = lstcovf
    End Sub

    ''' <summary>
    ''' Mirrors a Y selection onto the X and time rows with the same index, because rows pair up by
    ''' position. Selecting Y rows 1 and 3 selects rows 1 and 3 in the other lists where those rows
    ''' exist. Both lists are then scrolled to the same top row. Nothing happens when no mode is
    ''' checked or nothing is selected.
    ''' </summary>
    Private Sub lstcovf_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstcovf.SelectedIndexChanged
        Dim tmpx, i As Integer
        If chkanova.Checked = False And chkreg.Checked = False And chkprofile.Checked = False And chkpair.Checked = False Then
            Return
        End If

        If lstcovf.SelectedItems.Count = 0 Then
            Return
        End If

        If lstxvar.SelectedItems.Count > 0 Then
            ' Deselects from the end, because each deselected item leaves SelectedItems and moves
            ' the later indexes down.
            For i = lstxvar.SelectedItems.Count - 1 To 0 Step -1
                lstxvar.SelectedItems(i).Selected = False
            Next
        End If

        If lsttime.SelectedItems.Count > 0 Then
            For i = lsttime.SelectedItems.Count - 1 To 0 Step -1
                lsttime.SelectedItems(i).Selected = False
            Next
        End If

        For i = 0 To lstcovf.SelectedItems.Count - 1
            tmpx = lstcovf.SelectedItems(i).Index

            If lstxvar.Items.Count > tmpx Then
                lstxvar.Items(tmpx).Selected = True
            End If
            If lsttime.Items.Count > tmpx Then
                lsttime.Items(tmpx).Selected = True
            End If

        Next

        ' Aligns scrolling: if the Y list shows row 10 at the top, the other lists also start at
        ' row 10 when they have that many rows.
        tmpx = lstcovf.TopItem.Index
        If lstxvar.Items.Count > tmpx Then
            lstxvar.TopItem = lstxvar.Items(tmpx)
        End If
        If lsttime.Items.Count > tmpx Then
            lsttime.TopItem = lsttime.Items(tmpx)
        End If
    End Sub


    ''' <summary>
    ''' Same handling as the Y list, for the X list: it becomes the current list, its label is
    ''' bolded, and a right click opens the context menu.
    ''' </summary>
    Private Sub lstxvar_mouseup(sender As Object, e As MouseEventArgs) Handles lstxvar.MouseUp
        If lstxvar.Visible = False Then
            Return
        End If
        MainFrame.curLstObj = lstxvar
        If lblxvar.Font.Bold = False Then
            unboldlabel()
            lblxvar.Font = New Font(lblxvar.Font, FontStyle.Bold)
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim vv As Object = lstxvar
            showListviewContextMenu(vv)
            lstxvar = vv
        End If
    End Sub

    Private Sub lstxvar_dClick(sender As Object, e As MouseEventArgs) Handles lstxvar.MouseDoubleClick
        If lstxvar.Visible = False Then
            Return
        End If
        showTableListViewTheVarCode()
    End Sub

    ''' <summary>
    ''' Starts a move drag of the selected X items after setting MainFrame.dragVarToTable to -1.
    ''' </summary>
    Private Sub lstxvar_drag(sender As Object, e As System.EventArgs) Handles lstxvar.ItemDrag
        If lstxvar.Visible = False Then
            Return
        End If
        MainFrame.dragVarToTable = -1
        DoDragDrop(lstxvar.SelectedItems, DragDropEffects.Move)
    End Sub

    Private Sub lstxvar_dragenter(sender As Object, e As DragEventArgs) Handles lstxvar.DragEnter
        If lstxvar.Visible = False Then
            Return
        End If
        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Finds the X row under the drop point, which is Nothing below the last row, and hands the
    ''' drop to dragDropTableListView, then bolds the X label.
    ''' </summary>
    Private Sub lstxvar_DragDrop(sender As Object, e As DragEventArgs) Handles lstxvar.DragDrop
        If lstxvar.Visible = False Then
            Return
        End If
        MainFrame.curLstObj = lstxvar
        Dim p As Point
        Dim ff As ListViewItem
        p = lstxvar.PointToClient(New Point(e.X, e.Y))
        ff = lstxvar.GetItemAt(p.X, p.Y)

        Dim vv As Object = lstxvar
        Dim ff1 As Object = ff
        dragDropTableListView(vv, ff1)
        ff = ff1
        lstxvar = vv

        If lblxvar.Font.Bold = False Then
            unboldlabel()
            lblxvar.Font = New Font(lblxvar.Font, FontStyle.Bold)
        End If
    End Sub

    Private Sub lstxvar_gotfocus(sender As Object, e As System.EventArgs) Handles lstxvar.GotFocus
        If lstxvar.Visible = False Then
            Return
        End If
        unboldlabel()
        lblxvar.Font = New Font(lblxvar.Font, FontStyle.Bold)
        MainFrame.curLstObj = lstxvar
    End Sub


    Private Sub lbladdtime_Click(sender As System.Object, e As System.EventArgs) Handles lbladdtime.Click
        addtime()
    End Sub

    ''' <summary>
    ''' A double click edits only when exactly one row is selected; the context menu's Edit can
    ''' change several rows at once.
    ''' </summary>
    Private Sub lsttime_dbclick(sender As System.Object, e As System.EventArgs) Handles lsttime.DoubleClick
        If lsttime.SelectedItems.Count <> 1 Then
            Return
        End If
        changeTime()
    End Sub

    ''' <summary>
    ''' The menu is built again on every right click. Edit and Delete appear only when rows are
    ''' selected. The parameterless addtime, changeTime and removeTime are used as click handlers
    ''' through VB relaxed delegate conversion.
    ''' </summary>
    Private Sub lsttime_mouseRclick(sender As Object, e As MouseEventArgs) Handles lsttime.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim listviewContextMenu As New System.Windows.Forms.ContextMenuStrip()
            listviewContextMenu.Items.Add("Add", Nothing, New EventHandler(AddressOf addtime))
            If lsttime.SelectedItems.Count >= 1 Then
                listviewContextMenu.Items.Add("Edit", Nothing, New EventHandler(AddressOf changeTime))
                listviewContextMenu.Items.Add("Delete", Nothing, New EventHandler(AddressOf removeTime))
            End If
            listviewContextMenu.Show(Cursor.Position, System.Windows.Forms.ToolStripDropDownDirection.Right)
        End If
    End Sub

    ''' <summary>
    ''' Parses time values typed by the user. It adds nothing if the time list already has as many
    ''' rows as the Y list, but that count is checked only once, so one entry can add more rows than
    ''' the Y list has.
    ''' </summary>
    Private Sub addtime()
        If lsttime.Items.Count >= lstcovf.Items.Count Then
            Return
        End If
        On Error Resume Next
        Dim aa As String = Trim(InputBox("Please enter X (eg: 1 or 1:5 or 1,2,3,4,5 or 1:3 *4, or 1,2,3 *4) ==>"))
        Dim tmpx, tmpy, tmpb As Integer
        tmpx = 0
        tmpy = 0
        tmpb = 1
        Dim repeattimes As Integer = 1
        Dim ss() As String
        ' "1:3 *2" splits into "1:3 " and "2", giving repeattimes 2 and the rows 1,1,2,2,3,3. With
        ' more than one "*", the repeat count stays 1 and only the text before the first "*" is
        ' used.
        ss = Split(aa, "*")
        If UBound(ss) = 1 Then      'has '*' repeat
            If IsNumeric(ss(1)) Then
                repeattimes = ss(1)
            End If
        End If
        ' Pieces are separated by commas, and each piece is a single value or a from:to range; a
        ' piece that is not numeric is skipped. "1,4" adds 1 and 4.
        Dim cc() = Split(ss(0), ",")
        For i = 0 To UBound(cc)
            Dim dd() = Split(cc(i), ":")
            If Not IsNumeric(dd(0)) Then Continue For
            tmpx = dd(0)
            If UBound(dd) > 0 AndAlso IsNumeric(dd(1)) Then
                tmpy = dd(1)
            Else
                tmpy = tmpx
            End If

            tmpb = 1
            ' A range written high to low counts down, so "5:3" adds 5, 4, 3.
            If tmpx > tmpy Then
                tmpb = -1
            End If
            For j = tmpx To tmpy Step tmpb
                For k = 1 To repeattimes
                    Dim lvit As New ListViewItem(j)
                    lsttime.Items.Add(lvit)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets every selected row to the entered value. Empty input is accepted and blanks those rows;
    ''' any other text that is not numeric is rejected.
    ''' </summary>
    Private Sub changeTime()
        Dim aa As String = Trim(InputBox("Please enter X ==>"))

        If IsNumeric(aa) = False And aa > "" Then
            MsgBox("Must be numeric!")
            Return
        End If

        For j = 0 To lsttime.SelectedItems.Count - 1
            lsttime.SelectedItems(j).SubItems(0).Text = aa
        Next
    End Sub

    ''' <summary>
    ''' Removes from the end, because each removal shrinks SelectedItems.
    ''' </summary>
    Private Sub removeTime()
        If lsttime.SelectedItems.Count = 0 Then
            Return
        End If

        For j = lsttime.SelectedItems.Count - 1 To 0 Step -1
            lsttime.SelectedItems(j).Remove()
        Next

    End Sub


    ''' <summary>
    ''' Checks that the lists fit the checked mode and returns False after showing a message when
    ''' they don't. It can also change the lists: REG can clear the time and X lists, and AOV clears
    ''' the X list. All modes need at least two Y rows.
    ''' </summary>
    Function chkform() As Boolean
        Dim i As Integer

        chkform = False

        If lstcovf.Items.Count < 2 Then
            MsgBox("Please select variables!")
            Return False
        End If

        i = 1
        If chkreg.Checked = True Then
            If lstcovf.Items.Count < 3 Then
                MsgBox("Not enough data points for regression!")
                Return False
            End If
            ' REG takes X from either the time values or the X variables, and the time values take
            ' priority. A list whose count differs from the Y count is cleared, so if the time
            ' list survives, X is cleared.
            If lsttime.Items.Count <> lstcovf.Items.Count Then      'for linear regression
                lsttime.Items.Clear()
            End If
            If lstxvar.Items.Count <> lstcovf.Items.Count Then      'for linear regression
                lstxvar.Items.Clear()
            End If
            If lsttime.Items.Count > 0 Then      'for linear regression
                lstxvar.Items.Clear()
                Dim ss As String
                Dim tmpss() As String
                Dim tmpsort As Object
                ss = joinListViewVarValue(lsttime, 0, " ", " ")
                ' Values are compared as strings. The count goes up wherever a value differs from
                ' the one before it, starting at 1, so when SortArray leaves equal values side by
                ' side, i is the number of distinct values. "1 1 2" gives 2 and fails the REG
                ' check.
                tmpss = Split(Trim(ss), " ")
                tmpsort = tmpss
                SortArray(tmpsort, True)
                tmpss = tmpsort
                i = 1
                For j = 1 To UBound(tmpss)
                    If tmpss(j) <> tmpss(j - 1) Then
                        i = i + 1
                    End If
                Next
                ss = Join(tmpss, " ")
                If i < 3 Then
                    MsgBox("Not enough data points for regression!")
                    Return False
                End If
            ElseIf lstxvar.Items.Count = 0 Then
                MsgBox("Variable Y not match with X!")
                Return False
            End If

        ElseIf chkprofile.Checked = True Then
            ' PFL needs the two variable lists and the time list to have the same number of rows,
            ' one per time or test point.
            If lstxvar.Items.Count <> lstcovf.Items.Count Then
                MsgBox("Two group not match!")
                Return False
            End If
            If lstxvar.Items.Count <> lsttime.Items.Count Then
                MsgBox("Number of variables not match with time/tests!")
                Return False
            End If
            Dim ss As String
            Dim tmpss() As String
            Dim tmpsort As Object
            ss = joinListViewVarValue(lsttime, 0, " ", " ")
            tmpss = Split(Trim(ss), " ")
            tmpsort = tmpss
            SortArray(tmpsort, True)
            tmpss = tmpsort
            i = 1
            ' sameObs is the length of the current run of equal values. repeatedObs takes the
            ' first run's length, and sameRepeat turns False when a later run, the last one
            ' included, differs from it. Example: "1 1 2 2 3 3" gives i = 3 and repeatedObs = 2.
            Dim sameObs As Integer = 1
            Dim repeatedObs As Integer = 0
            Dim sameRepeat As Boolean = True
            For j = 1 To UBound(tmpss)
                If tmpss(j) <> tmpss(j - 1) Then
                    If repeatedObs = 0 Then
                        repeatedObs = sameObs
                    ElseIf repeatedObs <> sameObs Then
                        sameRepeat = False
                    End If
                    sameObs = 1
                    i = i + 1
                Else
                    sameObs = sameObs + 1
                End If
            Next
            ' The final run is compared as well. "1 1 2" sets repeatedObs to 2 and ends with a run
            ' of 1, so sameRepeat becomes False.
            If repeatedObs <> sameObs Then sameRepeat = False
            If i = 1 Then
                MsgBox("Must have multiple time/test points!")
                Return False
            ElseIf sameRepeat = False And cbxtime.Text <> "Time" Then
                MsgBox("Must have same number of repeats for each time/test point!")
                Return False
            ElseIf repeatedObs <= 1 And cbxtime.Text <> "Time" Then
                If MsgBox("No repeatment, change to time points！", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    cbxtime.Text = "Time"
                Else
                    Return False
                End If
            End If

        ElseIf chkanova.Checked = True Then
            ' AOV needs one group value per Y row; the X list is cleared because this mode does
            ' not use it.
            If lsttime.Items.Count <> lstcovf.Items.Count Then
                MsgBox("Variable Y not match with X!")
                Return False
            End If
            lstxvar.Items.Clear()
            Dim ss As String
            Dim tmpss() As String
            Dim tmpsort As Object
            ss = joinListViewVarValue(lsttime, 0, " ", " ")
            tmpss = Split(Trim(ss), " ")
            tmpsort = tmpss
            SortArray(tmpsort, True)
            tmpss = tmpsort
            i = 1
            Dim sameObs As Integer = 1
            ' repeatedObs starts at 10 as a ceiling and keeps the smallest run length, the last
            ' run included. Example: "1 1 2 2 2 3 3" gives 2.
            Dim repeatedObs As Integer = 10
            For j = 1 To UBound(tmpss)
                If tmpss(j) <> tmpss(j - 1) Then
                    If sameObs < repeatedObs Then repeatedObs = sameObs
                    sameObs = 1
                    i = i + 1
                Else
                    sameObs = sameObs + 1
                End If
            Next
            If sameObs < repeatedObs Then repeatedObs = sameObs
            If repeatedObs < 2 Then
                MsgBox("Each group must have >=2 observations!")
                Return False
            End If
        ElseIf chkpair.Checked = True Then
            ' CHG pairs each Y variable with the X variable in the same row, so the counts must
            ' match.
            If lstcovf.Items.Count <> lstxvar.Items.Count Then
                MsgBox("pre- post variables not match!")
                Return False
            End If
        End If

        Return True
    End Function


    ''' <summary>
    ''' Saves the job only when chkform passes and at least one output name is checked.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        If chkform() = False Then
            Return
        End If
        If sltnv.CheckedItems.Count = 0 Then
            MsgBox("Please select output variables!")
            Return
        End If

        Dim tmpx As String

        ' An empty prefix falls back to VSTAT for the output data name only; the vpref field keeps
        ' the prefix exactly as typed. The prefix "reg" gives an output name ending in "_REG".
        tmpx = txtvpref.Text.ToUpper.Trim
        If tmpx = "" Then
            tmpx = "VSTAT"
        End If

        Dim strtmpdtss As String = a0.ssdname + "_" + tmpx
        Dim varwrten(7) As String
        Dim strparm(7) As String

        varwrten(0) = "yvar"
        strparm(0) = joinListViewVarName(lstcovf, 1, " ").Trim

        varwrten(1) = "xvar"
        strparm(1) = joinListViewVarName(lstxvar, 1, " ").Trim

        varwrten(2) = "time"
        strparm(2) = ""
        ' Time values are trimmed and joined with single spaces, the same form loadform splits on.
        For j = 0 To lsttime.Items.Count - 1
            strparm(2) = strparm(2) + " " + lsttime.Items(j).SubItems(0).Text.Trim
        Next
        strparm(2) = Trim(strparm(2))

        varwrten(3) = "vpref"
        strparm(3) = txtvpref.Text.ToUpper.Trim

        varwrten(4) = "chkStat"
        If chkreg.Checked = True Then
            strparm(4) = "REG"
        ElseIf chkprofile.Checked = True Then
            strparm(4) = "PFL"
        ElseIf chkanova.Checked = True Then
            strparm(4) = "AOV"
        ElseIf chkpair.Checked = True Then
            strparm(4) = "CHG"
        End If

        varwrten(5) = "cbxtime"
        strparm(5) = cbxtime.Text

        varwrten(6) = "vkeep"
        strparm(6) = ""
        ' The checked output names, in upper case and separated by spaces, become the vkeep field
        ' that loadform passes to setNewVarChecked.
        For j = 0 To sltnv.CheckedItems.Count - 1
            strparm(6) = strparm(6) + " " + sltnv.CheckedItems(j).ToString.ToUpper.Trim
        Next
        strparm(6) = Trim(strparm(6))

        varwrten(7) = "outdata"
        strparm(7) = strtmpdtss
        ' Both joined strings are set before saveDtmg runs, and MainFrame.wrtCode4theDtmgNumber is
        ' called only when saveDtmg returns True.
        strtdvset = Join(strparm, vbNullChar)
        strtdparm = Join(varwrten, vbNullChar)

        If saveDtmg(strtmpdtss) = True Then
            MainFrame.wrtCode4theDtmgNumber(thisDtmgNumber)
        End If
    End Sub

    Private Sub btncancel_Click(sender As System.Object, e As System.EventArgs) Handles btncancel.Click
        Me.Close()
    End Sub

    Private Sub btnaboutme_Click(sender As System.Object, e As System.EventArgs) Handles btnaboutme.Click
        ' Opens help using this form's name.
        showHelp(Me.Name.ToString.Trim)
    End Sub


    ''' <summary>
    ''' Toggles the output list. When it is expanded, a click only shrinks it back. Otherwise the
    ''' form is validated, the names are rebuilt with the checks carried over, and the list is
    ''' expanded when it holds more than five names.
    ''' </summary>
    Private Sub btnsltnv_Click(sender As System.Object, e As System.EventArgs) Handles btnsltnv.Click
        If sltnv.Height > sltnvHt Then
            sltnv.Height = sltnvHt
            Return
        End If
        If chkform() = False Then
            Return
        End If
        Dim ss As String
        ' Checks are read before initialnewvar clears the list. getCheckedNewVar already rewrites
        ' them to the current prefix, so they match the rebuilt names. If nothing was checked,
        ' setNewVarChecked changes nothing and the defaults stay.
        ss = getCheckedNewVar()
        initialnewvar()
        setNewVarChecked(ss)
        If sltnv.Items.Count > 5 Then
            sltnv.Height = 500
        End If
    End Sub

    ''' <summary>
    ''' Renames the output names when the prefix changes and keeps each check by position. With
    ''' sltnvpref "REG." and the box changed to "abc", " REG.SLOPE" becomes " ABC.SLOPE" and
    ''' sltnvpref becomes "ABC.".
    ''' </summary>
    Private Sub txtvpref_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtvpref.TextChanged
        If sltnv.Items.Count <= 0 Then
            Return
        End If
        Dim ss As String = ""
        Dim ckss As String = ""
        ' Output names are the prefix, a dot, then a suffix, or the suffix alone without a prefix.
        Dim tmpx As String = sltnvpref
        Dim tmpy As String = txtvpref.Text.ToUpper.Trim
        If tmpy > "" Then tmpy = tmpy + "."
        For i = 0 To sltnv.Items.Count - 1
            ss = ss + " " + sltnv.Items(i).ToString
            ' Check states are stored as "1" or "0" in item order, so they can be applied again by
            ' index after the list is refilled.
            If sltnv.GetItemCheckState(i) Then
                ckss = ckss + " 1"
            Else
                ckss = ckss + " 0"
            End If
        Next
        If tmpx <> tmpy Then
            ' The space in front ties each match to the start of a name in the space-joined
            ' string.
            ss = Replace(ss, " " + tmpx, " " + tmpy)
            sltnvpref = tmpy
            sltnv.Items.Clear()
            Dim svntm() = Split(Trim(ss), " ")
            Dim svnck() = Split(Trim(ckss), " ")
            For i = 0 To UBound(svntm)
                sltnv.Items.Add(svntm(i))
                If svnck(i) = 1 Then
                    sltnv.SetItemChecked(i, True)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the checked names joined by spaces, with the prefix they were built with replaced by
    ''' the current prefix. With a checked "REG.SLOPE" and the box set to "abc", the result is
    ''' "ABC.SLOPE".
    ''' </summary>
    Function getCheckedNewVar() As String
        getCheckedNewVar = ""
        If sltnv.Items.Count > 0 Then
            For i = 0 To sltnv.Items.Count - 1
                If sltnv.GetItemCheckState(i) Then
                    getCheckedNewVar = getCheckedNewVar + " " + sltnv.Items(i).ToString
                End If
            Next
        End If

        If getCheckedNewVar > "" Then
            Dim tmpx As String = sltnvpref
            Dim tmpy As String = txtvpref.Text.ToUpper.Trim
            If tmpy > "" Then tmpy = tmpy + "."
            If tmpx <> tmpy Then
                getCheckedNewVar = Replace(getCheckedNewVar, " " + tmpx, " " + tmpy)
            End If
        End If

        getCheckedNewVar = Trim(getCheckedNewVar)
    End Function

    ''' <summary>
    ''' Checks each item whose name appears as a whole space-separated word in the list, ignoring
    ''' case, and unchecks the rest. The surrounding spaces keep "AOV.P" from matching inside a
    ''' longer name. An empty list leaves all checks as they are.
    ''' </summary>
    Sub setNewVarChecked(tmpss As String)
        If Trim(tmpss) <> "" Then
            For i = 0 To sltnv.Items.Count - 1
                If InStr(" " + tmpss + " ", " " + sltnv.Items(i).ToString.Trim + " ", CompareMethod.Text) > 0 Then
                    sltnv.SetItemChecked(i, True)
                Else
                    sltnv.SetItemChecked(i, False)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Refills sltnv with the default output names for the checked mode and records the prefix in
    ''' sltnvpref. i is the number of distinct time or group values, counted the same way chkform
    ''' counts them. An empty time list splits into a single empty value, so i is 1.
    ''' </summary>
    Sub initialnewvar()
        Dim tmppv, ss() As String
        Dim tmpsort As Object
        Dim i, j As Integer

        tmppv = txtvpref.Text.Trim.ToUpper
        If tmppv > "" Then
            tmppv = tmppv + "."
        End If
        sltnvpref = tmppv

        sltnv.Items.Clear()
        ss = Split(Trim(joinListViewVarValue(lsttime, 0, " ", " ")), " ")

        tmpsort = ss
        SortArray(tmpsort, True)
        ss = tmpsort

        i = 1
        For j = 1 To UBound(ss)
            If ss(j) <> ss(j - 1) Then
                i = i + 1
            End If
        Next

        If chkreg.Checked = True Then
            ' REG offers three names, and only SLOPE is checked by default.
            sltnv.Items.Add(tmppv + "SLOPE")
            sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
            sltnv.Items.Add(tmppv + "SE")
            sltnv.Items.Add(tmppv + "P")
        ElseIf chkanova.Checked = True Then
            sltnv.Items.Add(tmppv + "BMS")
            sltnv.Items.Add(tmppv + "WMS")
            sltnv.Items.Add(tmppv + "P")
            sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
            ' Each group gets N, MEAN and SD, with MEAN checked. Each pair k > j then gets four
            ' DIFF names, with PADJ checked. With i = 3 the pairs are 2.1, 3.1 and 3.2, so the
            ' list holds 3 + 9 + 12 = 24 names.
            For j = 1 To i
                sltnv.Items.Add(tmppv + "N." & j)
                sltnv.Items.Add(tmppv + "MEAN." & j)
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                sltnv.Items.Add(tmppv + "SD." & j)
            Next
            For j = 1 To (i - 1)
                For k = j + 1 To i
                    sltnv.Items.Add(tmppv + "DIFF." & k & "." & j)
                    sltnv.Items.Add(tmppv + "DIFF.LOW." & k & "." & j)
                    sltnv.Items.Add(tmppv + "DIFF.UPP." & k & "." & j)
                    sltnv.Items.Add(tmppv + "DIFF.PADJ." & k & "." & j)
                    sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                Next
            Next
        ElseIf chkpair.Checked = True Then
            ' Names come from the second column of each Y row. All PCHG names come first and are
            ' checked, then all DIFF names, then all RATIO names.
            For j = 0 To lstcovf.Items.Count - 1
                sltnv.Items.Add(tmppv + lstcovf.Items(j).SubItems(1).Text.Trim + ".PCHG")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
            Next
            For j = 0 To lstcovf.Items.Count - 1
                sltnv.Items.Add(tmppv + lstcovf.Items(j).SubItems(1).Text.Trim + ".DIFF")
            Next
            For j = 0 To lstcovf.Items.Count - 1
                sltnv.Items.Add(tmppv + lstcovf.Items(j).SubItems(1).Text.Trim + ".RATIO")
            Next
        ElseIf chkprofile.Checked = True Then
            ' Index 0 is "Time", the first item setoptions adds in PFL mode, and it gives slope
            ' names for each group and for their difference. Any other choice gives means, SDs and
            ' a t-test p value for each point, followed by four overall p values.
            If cbxtime.SelectedIndex = 0 Then
                sltnv.Items.Add(tmppv + "SLOPE.1")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                sltnv.Items.Add(tmppv + "SE.1")
                sltnv.Items.Add(tmppv + "P.1")
                sltnv.Items.Add(tmppv + "SLOPE.2")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                sltnv.Items.Add(tmppv + "SE.2")
                sltnv.Items.Add(tmppv + "P.2")
                sltnv.Items.Add(tmppv + "SLOPE.DIFF")
                sltnv.Items.Add(tmppv + "SLOPE.DIFF.SE")
                sltnv.Items.Add(tmppv + "SLOPE.DIFF.P")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
            Else
                For j = 1 To i
                    sltnv.Items.Add(tmppv + "MEAN1." & j)
                    sltnv.Items.Add(tmppv + "SD1." & j)
                    sltnv.Items.Add(tmppv + "MEAN2." & j)
                    sltnv.Items.Add(tmppv + "SD2." & j)
                    sltnv.Items.Add(tmppv + "TTEST.P." & j)
                    sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                Next
                sltnv.Items.Add(tmppv + "EQUAL.P")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                sltnv.Items.Add(tmppv + "PARALLEL.P")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                sltnv.Items.Add(tmppv + "COINCIDE.P")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
                sltnv.Items.Add(tmppv + "FLAT.P")
                sltnv.SetItemChecked(sltnv.Items.Count - 1, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps the time list's column heading equal to the combo text; an error while doing so is
    ''' skipped.
    ''' </summary>
    Private Sub cbxtime_TextChanged(sender As System.Object, e As System.EventArgs) Handles cbxtime.TextChanged
        On Error Resume Next
        lsttime.Columns(0).Text = cbxtime.Text
    End Sub

    ''' <summary>
    ''' Each mode box runs setoptions when it is checked and also when it is unchecked.
    ''' </summary>
    Private Sub chkreg_CheckedChanged(sender As Object, e As EventArgs) Handles chkreg.CheckedChanged
        setoptions()
    End Sub

    Private Sub chkprofile_CheckedChanged(sender As Object, e As EventArgs) Handles chkprofile.CheckedChanged
        setoptions()
    End Sub

    Private Sub chkanova_CheckedChanged(sender As Object, e As EventArgs) Handles chkanova.CheckedChanged
        setoptions()
    End Sub

    Private Sub chkpair_CheckedChanged(sender As Object, e As EventArgs) Handles chkpair.CheckedChanged
        setoptions()
    End Sub
End Class
