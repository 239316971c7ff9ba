''' <summary>
''' A form that recodes one or more selected variables. On load it reads each selected variable's
''' Chr(0)-separated record from the vtxt table and requires that all of them share one
''' tab-separated code list, which fills the old-code and new-code lists and the pop-up menu of
''' candidate codes. The user edits new codes through that menu or by double-click, and the old-code
''' selection follows the new-code selection. Save builds an R recodevar command for each variable,
''' or a tapply group-statistic command when the group checkbox is on. It then appends a record,
''' registers it with MainFrame.varvw and closes the form.
''' </summary>
Public Class var_recode
    ''' <summary>
    ''' Holds the old name shown on the form: the single variable's name, or "*" when several are
    ''' selected.
    ''' </summary>
    Dim vv As String
    ''' <summary>
    ''' Names (field 0) and labels (field 4) of the selected variables, resized in Load to the
    ''' selection count.
    ''' </summary>
    Dim vnm(50) As String, vlbl(50) As String
    ''' <summary>
    ''' Number of selected variables, set in Load from the space-separated index list.
    ''' </summary>
    Dim ntmpv As Object = 0

    Private Sub btnsave_Click(sender As Object, e As EventArgs) Handles btnsave.Click
        Dim nc1 As Integer
        nc1 = lstoldcode.Items.Count
        Dim vname As String, vvcmd As String, cmdn As String, cmdo As String
        Dim newcode(nc1) As String, strnew, oldcode, oneoncode, oneoldcode As String

        ' The first item is handled apart so later items can be joined with separators; both lists
        ' must be non-empty and of equal length.
        oldcode = lstoldcode.Items(0).ToString.Trim
        oneoncode = lstnewcode.Items(0).ToString.Trim
        strnew = oldcode
        oneoldcode = oneoncode
        ' A dot in the new codes means missing and becomes NA.
        If oneoncode = "." Then oneoncode = "NA" : oneoldcode = "NA"
        ' The distinct-code list holds the codes unquoted, as they are compared below.
        newcode(1) = oneoncode
        If Not IsNumeric(oldcode) And oldcode <> "NA" Then
            oldcode = Chr(34) & oldcode & Chr(34)
            strnew = Chr(34) & strnew & Chr(34)
        End If
        If Not IsNumeric(oneoncode) And oneoncode <> "NA" Then
            oneoncode = Chr(34) & oneoncode & Chr(34)
            oneoldcode = Chr(34) & oneoldcode & Chr(34)
        End If
        Dim tmpcode As String
        Dim strcode As String
        Dim found As Integer
        Dim ntmpcode As Integer = 1, i As Integer = 0

        ' Seeds the distinct-code list with the first new code that is not NA or a dot; when all
        ' are, it holds NA.
        While newcode(1) = "NA" And i < nc1 - 1
            i = i + 1
            newcode(1) = lstnewcode.Items(i).ToString.Trim
            If newcode(1) = "." Then newcode(1) = "NA"
        End While

        ' onum1 and onum2 test only items 1 onward, and that decides whether the later items are
        ' quoted. The first item was quoted above by its own test.
        Dim onum1 As Boolean = True, onum2 As Boolean = True
        For i = 1 To nc1 - 1
            tmpcode = lstoldcode.Items(i).ToString.Trim
            If Not IsNumeric(tmpcode) And tmpcode <> "NA" Then onum1 = False
            tmpcode = lstnewcode.Items(i).ToString.Trim
            If Not IsNumeric(tmpcode) And tmpcode <> "NA" And tmpcode <> "." Then onum2 = False
        Next
        ' For example, old codes 1,2,3 with new codes 1,1,. give strnew "1,2,3" and oneoldcode
        ' "1,1,NA", with the single distinct code "1".
        For i = 1 To nc1 - 1

            tmpcode = lstoldcode.Items(i).ToString.Trim
            If onum1 Then
                oldcode = oldcode & " " & tmpcode
                strnew = strnew & "," & tmpcode
            Else
                oldcode = oldcode & " " & Chr(34) & tmpcode & Chr(34)
                strnew = strnew & "," & Chr(34) & tmpcode & Chr(34)
            End If

            tmpcode = lstnewcode.Items(i).ToString.Trim
            If tmpcode = "." Then tmpcode = "NA"
            If onum2 Or tmpcode = "NA" Then
                oneoncode = oneoncode & " " & tmpcode
                oneoldcode = oneoldcode & "," & tmpcode
            Else
                oneoncode = oneoncode & " " & Chr(34) & tmpcode & Chr(34)
                oneoldcode = oneoldcode & "," & Chr(34) & tmpcode & Chr(34)
            End If
            ' Linear search for duplicates over newcode(1..ntmpcode); NA codes are never added, so
            ' the distinct list holds at most nc1 entries.
            If tmpcode <> "NA" Then
                found = 0
                Dim k As Integer = 1
                While found = 0 And k <= ntmpcode
                    If tmpcode <> newcode(k) Then
                        k = k + 1
                    Else
                        found = 1
                    End If
                End While
                If found = 0 Then
                    ntmpcode = ntmpcode + 1
                    newcode(ntmpcode) = tmpcode
                End If
            End If
        Next
        Dim j As Integer
        ' Exchange sort by string comparison, so "10" sorts before "2".
        For i = 1 To ntmpcode - 1
            For j = i + 1 To ntmpcode
                If newcode(j) < newcode(i) Then
                    tmpcode = newcode(i)
                    newcode(i) = newcode(j)
                    newcode(j) = tmpcode
                End If
            Next
        Next

        ' Tabs are removed because tab is the separator between codes in strcode.
        strcode = Replace(newcode(1), Chr(9), "")
        For i = 2 To ntmpcode
            strcode = strcode & Chr(9) & Replace(newcode(i), Chr(9), "")
        Next
        strnew = ",c(" & strnew & ")"
        Dim stat As String = ""
        ' Without group statistics the new codes become the second c() argument of recodevar.
        If chkgrpstat.Checked = False Then
            oneoldcode = ",c(" & oneoldcode & ")"
        Else
            ' In group mode the codes are renumbered 0 to ntmpcode-1; for example, three distinct
            ' codes give "0", "1" and "2" separated by tabs.
            strcode = "0"
            For i = 1 To ntmpcode - 1
                strcode = strcode & Chr(9) & i
            Next
            stat = "median"
            ' Combo index 0 selects median and any later index selects mean.
            If cbxstat.SelectedIndex > 0 Then
                stat = "mean"
            End If
            ' Exactly one analysis variable must be chosen, and this check runs before any record
            ' is added.
            If lstall.SelectedItems.Count <> 1 Then
                MsgBox("Please select a variable")
                Return
            End If
        End If
        Dim tmpname As String = ""
        Dim iv As Object
        ' One new variable is produced for each selected variable.
        For iv = 0 To ntmpv - 1
            cmdo = vnm(iv)
            cmdn = vlbl(iv) & " NEW"
            vname = lblnewname.Text.Trim.ToUpper

            ' With several variables the name shown starts with "*", so that first character is
            ' swapped for each variable's name; for example, "*.NEW" becomes "AGE.NEW".
            If ntmpv > 1 Then
                vname = cmdo & Mid(vname, 2)
            End If
            tmpname = vname
            Dim k As Integer = 0

            ' Appends 1, 2 and so on to the base name until the name is unused.
            While allsubs.IsVNameExist(vname)
                k = k + 1
                vname = tmpname & k
            End While
            a0.nnv = a0.nnv + 1
            If chkgrpstat.Checked = False Then
                vvcmd = vname & "<- recodevar(" & cmdo & strnew & oneoldcode & ")"
            Else
                ' The group means or medians of the chosen variable by each code become the new
                ' values, and the temporary object is then removed.
                vvcmd = "tmp.newcode <- round(tapply(" & lstall.SelectedItem.ToString.ToUpper & "," & cmdo & "," & stat & "),3);"
                vvcmd = vvcmd & vname & "<- recodevar(" & cmdo & strnew & ",tmp.newcode);rm(tmp.newcode)"
            End If
            ' Record fields: name, code count, codes, command, label plus " NEW", codes.
            a0.vtxt(a0.nnv) = vname & Chr(0) & ntmpcode & Chr(0) & strcode & Chr(0) & vvcmd
            a0.vtxt(a0.nnv) = a0.vtxt(a0.nnv) & Chr(0) & cmdn & Chr(0) & strcode


            MainFrame.varvw.addNewVariable(a0.nnv, True)
        Next
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the prompt to the right of the form; the name is upper-cased and kept only if it is
    ''' non-blank, differs from the old name and is unused.
    ''' </summary>
    Private Sub lblnewname_Click(sender As Object, e As EventArgs) Handles lblnewname.Click
        Dim px As Integer, py As Integer
        px = Me.Width + Me.Location.X
        py = Me.Location.Y
        Dim vname As String = InputBox("Enter new name ==> ", "", lblnewname.Text.ToString, px, py).ToUpper.Trim
        If vname <> "" Then
            If vname <> lbloldname.Text.ToString.Trim Then
                If allsubs.IsVNameExist(vname) Then
                    MsgBox("Variable name exist, please rename it!")
                Else
                    lblnewname.Text = vname
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handler for every pop-up menu item; the item's text becomes the new code.
    ''' </summary>
    Private Sub changecode(sender As Object, e As EventArgs)
        Dim cms As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        setNewcode(cms.Text)
    End Sub
    ''' <summary>
    ''' Clears the old-code selection, then selects the same indices as in the new-code list, so the
    ''' two lists stay row-aligned.
    ''' </summary>
    Private Sub matchselected()
        For i As Integer = 0 To lstoldcode.Items.Count - 1
            lstoldcode.SetSelected(i, False)
        Next
        For i As Integer = 0 To lstnewcode.SelectedIndices.Count - 1
            lstoldcode.SetSelected(lstnewcode.SelectedIndices(i), True)
        Next
    End Sub

    ''' <summary>
    ''' Writes tt into every selected new-code row.
    ''' </summary>
    Private Sub setNewcode(tt As String)
        For i As Integer = lstnewcode.SelectedItems.Count - 1 To 0 Step -1
            lstnewcode.Items(lstnewcode.SelectedIndices(i)) = tt
        Next
    End Sub
    Private Sub lstnewcode_rClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lstnewcode.MouseUp
        ' A left click, or a click with nothing selected, only syncs the selection; a right click
        ' with a selection opens the code menu at the cursor.
        If e.Button <> Windows.Forms.MouseButtons.Right Or lstnewcode.SelectedIndex < 0 Then
            matchselected()
            Exit Sub
        End If
        cms.Show(Cursor.Position, ToolStripDropDownDirection.AboveRight)
    End Sub
    Private Sub lstnewcode_dClick(sender As Object, e As EventArgs) Handles lstnewcode.MouseDoubleClick
        Dim code As String
        If lstnewcode.SelectedIndex < 0 Then
            matchselected()
            Exit Sub
        End If
        Dim tmpcode As String = ""
        ' The first selected code is offered as the default answer.
        tmpcode = lstnewcode.Items(lstnewcode.SelectedIndices(0)).ToString
        Dim px As Integer, py As Integer
        px = Me.Width + Me.Location.X
        py = Me.Location.Y
        code = Trim(InputBox("Please enter new code ==> ", "", tmpcode, px, py))
        If code = "" Or code = "." Then
            code = "NA"
        ElseIf IsNumeric(code) Then
            ' A numeric entry is applied to every selected row.
            setNewcode(code)
        End If
        matchselected()
    End Sub


    Private Sub btnexit_Click(sender As Object, e As EventArgs) Handles btnexit.Click
        Me.Close()
    End Sub

    Private Sub var_recode_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With an empty selection-index string the form is left unfilled.
        If Trim(a0.vvidx) = "" Then
            Exit Sub
        End If
        Dim vidx() As String = Split(a0.vvidx, " ")
        ntmpv = UBound(vidx) + 1
        ReDim vnm(UBound(vidx)), vlbl(UBound(vidx))
        Dim sc As String = ""
        For i As Integer = 0 To UBound(vidx)
            Dim vtxt() As String = Split(a0.vtxt(CInt(vidx(i))), Chr(0))
            vnm(i) = vtxt(0)
            vlbl(i) = vtxt(4)
            ' sc keeps the first variable's code list and is cleared if any later variable's list
            ' differs.
            If i = 0 Then
                sc = vtxt(2)
            ElseIf Trim(vtxt(2)) <> sc Then
                sc = ""
            End If
        Next i
        If (ntmpv = 1) Then
            vv = vnm(0)
        Else
            vv = "*"
        End If
        If sc = "" Then
            MsgBox("Original coding not same, please only selct one variable!")
            Me.Close()
        End If
        Dim tmpstr() As String = Split(a0.vtxt(a0.vidx), Chr(0))
        lbloldname.Text = vv
        ' Default new name is the old name plus ".NEW", with a counter appended while that name
        ' already exists.
        Dim nvarnew As String = vv & ".NEW"
        Dim i1 As Integer = 0
        While allsubs.IsVNameExist(nvarnew)
            i1 = i1 + 1
            nvarnew = vv & ".NEW" & i1

        End While
        lblnewname.Text = nvarnew
        lstnewcode.Items.Clear()
        lstoldcode.Items.Clear()
        tmpstr = Split(sc, Chr(9))
        For i As Integer = 0 To UBound(tmpstr)
            lstoldcode.Items.Add(tmpstr(i))
            lstnewcode.Items.Add(tmpstr(i))

        Next
        txtmsg.Text = "Two ways to change code:" & Chr(13) & Chr(10) & "1.Right click the selected code, then select a new code" & Chr(13) & Chr(10) & "2.Double Click the code, then type in new code"
        Dim naval As Boolean = False

        ' The menu offers each existing code, then "0" if none of them is 0, and finally NA.
        For i As Integer = 0 To lstoldcode.Items.Count - 1
            If lstnewcode.Items(i).ToString = "0" Then
                naval = True
            End If
            cms.Items.Add(lstnewcode.Items(i).ToString, Nothing, AddressOf changecode)
        Next
        If naval = False Then
            cms.Items.Add("0", Nothing, AddressOf changecode)
        End If
        cms.Items.Add("NA", Nothing, AddressOf changecode)

        chkgrpstat.Checked = False
        cbxstat.SelectedIndex = 0
        ' The analysis list gets the records whose code count field (field 1, written at save) is
        ' 0.
        For i As Integer = 1 To a0.nnv
            If a0.vtxt(i).Trim > "" Then
                Dim vtmp() As String = Split(a0.vtxt(i), Chr(0))
                If vtmp(1) = 0 Then
                    lstall.Items.Add(vtmp(0))
                End If
            End If
        Next
        Me.SetDesktopLocation(50, 50)

    End Sub


    Private Sub btnaboutme_Click(sender As Object, e As EventArgs) Handles btnaboutme.Click
        allsubs.showHelp(Me.Name.ToString.Trim)
    End Sub

    ''' <summary>
    ''' Group mode locks the manual new-code list and enables the statistic and analysis-variable
    ''' controls.
    ''' </summary>
    Private Sub chkgrpstat_CheckedChanged(sender As Object, e As EventArgs) Handles chkgrpstat.CheckedChanged
        If chkgrpstat.Checked = True Then
            lstnewcode.Enabled = False
            cbxstat.Enabled = True
            lstall.Enabled = True
        Else
            lstnewcode.Enabled = True
            cbxstat.Enabled = False
            lstall.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps the old-code selection aligned with the new-code selection.
    ''' </summary>
    Private Sub lstnewcode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstnewcode.SelectedIndexChanged
        matchselected()
    End Sub
End Class
