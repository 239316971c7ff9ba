' Builds a form where the user assigns each listed variable a new variable name (column 5) and an
' index value (column 6), or marks it to keep (column 4). On OK the choices become two seven-field
' strings joined with Chr(0), which are then saved. loadform must run first: it fills the list and
' allvarStr, and when editing it restores the stored settings. gettpvars must run before the
' fields tpvar, newvar, newidx and keepvar are read, as btnOK_Click does. Right-clicking a cell
' calls getcolumn and setaction, which write the typed value into every selected row.
Option Explicit On

Public Class d4_mvar2mobs

    ''' <summary>
    ''' A value above zero makes loadform restore saved settings; btnOK_Click passes it to
    ''' MainFrame.wrtCode4theDtmgNumber after a successful save.
    ''' </summary>
    Public thisDtmgNumber As Integer
    Public thisTableIndex As Integer
    '
    Public strtdvset As String
    Public strtdparm As String
    '
    Public sasmacLsbName As String

    '---------------
    Private allvarStr As String


    Private nodeTxt As String

    ''' <summary>
    ''' Space-separated lists rebuilt by gettpvars; tpvar, newvar and newidx hold one entry per
    ''' chosen row, in the same order.
    ''' </summary>
    Private tpvar As String
    Private newvar As String
    Private newidx As String
    Private keepvar As String
    Private curtpobj As Object
    '
    Private sortvname As Boolean = False

    Private Sub me_resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The list only grows to fill the form when more than 452 pixels are free below it;
        ' otherwise it keeps its height.
        Dim thisheight As Integer = Me.Height - Me.lstvars.Location.Y
        If thisheight > 452 Then
            Me.lstvars.Height = thisheight
        End If
        lstvars.Refresh()

    End Sub

    Private Sub d4_mvar2mobs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MainFrame.curFormObj = Me
    End Sub

    ''' <summary>
    ''' Clears and refills the list from entries 1 to a0.nnv. When importDtmgNumber is above zero it
    ''' also restores the text boxes, the check box and columns 4 to 6 from stored Chr(0)-separated
    ''' settings.
    ''' </summary>
    Public Sub loadform(ByVal importDtmgNumber As Integer, ByVal tbname As String, ByVal tbidx As Integer)
        Me.thisTableIndex = tbidx
        Me.sasmacLsbName = tbname
        '
        MainFrame.curFormObj = Me

        Me.thisDtmgNumber = importDtmgNumber

        lstvars.Items.Clear()
        Me.allvarStr = ""

        Dim i As Integer
        Dim xarr() As String
        Dim curvarnum As Integer = 0

        For i = 1 To a0.nnv
            ' Blank entries are skipped, but column 0 keeps the loop counter, so row numbers can
            ' have gaps.
            If Trim(a0.vtxt(i)) > "" Then
                xarr = Split(a0.vtxt(i), Chr(0))
                curvarnum = curvarnum + 1
                Me.allvarStr = Me.allvarStr & "*" & xarr(0) & "*"
                Dim lvi As ListViewItem
                lvi = New ListViewItem(CStr(i))
                lvi.SubItems.Add(xarr(0))    '1
                lvi.SubItems.Add(xarr(4))    '2
                lvi.SubItems.Add(xarr(1))    '3
                ' Columns 4 to 6 start as a single space, so after Trim they read as empty in
                ' gettpvars and chkLvwCols.
                lvi.SubItems.Add(" ")        '4
                lvi.SubItems.Add(" ")        '5
                lvi.SubItems.Add(" ")        '6
                lstvars.Items.Add(lvi)
            End If
        Next


        Me.allvarStr = allvarStr & "*"

        txtoutdata.Text = a0.ssdname & "_tp"
        ' The default index name is applied only when no listed variable already has that name.
        If InStr(1, Me.allvarStr, "*NEW.VIDX*") <= 0 Then
            Me.txtnewvidx.Text = "NEW.VIDX"
        End If
        '----------
        nodeTxt = ""
        chkdelmissing.Checked = True
        If importDtmgNumber > 0 Then
            'for editing or copying a procedure
            On Error Resume Next
            Dim titlearr() As String = Split(a0.strtdtitle(importDtmgNumber), Chr(0))
            Dim tdvset() As String = Split(a0.strtdvset(importDtmgNumber), Chr(0))
            ' Restoring needs exactly seven stored fields; any other count stops here and the
            ' defaults set above stay.
            If UBound(tdvset) <> 6 Then
                Exit Sub
            End If

            Me.txtnewvidx.Text = tdvset(2)

            '
            If tdvset(5) = "F" Then
                Me.chkdelmissing.Checked = False
            Else
                Me.chkdelmissing.Checked = True
            End If

            txtoutdata.Text = tdvset(6)
            nodeTxt = titlearr(1)

            Dim var() As String = Split(tdvset(0), " ")
            Dim newvar() As String = Split(tdvset(1), " ")
            Dim newidx() As String = Split(tdvset(3), " ")
            Dim keepvar() As String = Split(tdvset(4), " ")
            Dim ub As Integer = UBound(var)
            ' The variable, new-name and index lists must have the same number of entries; the
            ' keep list may be any length.
            If ub <> UBound(newvar) Then
                Exit Sub
            End If
            If ub <> UBound(newidx) Then
                Exit Sub
            End If

            Dim xi As Integer = -1
            Dim tstr As String = ""
            For i = 0 To ub
                Dim thevar As String = var(i)

                xi = str2LvwIndex(thevar, Me.lstvars, 1)

                If xi >= 0 Then
                    lstvars.Items(xi).SubItems(4).Text = " "
                    lstvars.Items(xi).SubItems(5).Text = newvar(i)
                    lstvars.Items(xi).SubItems(6).Text = newidx(i)
                Else
                    ' Names not found in column 1 are collected and reported together in one
                    ' message after both loops.
                    tstr = tstr & " " & var(i)
                End If
            Next i

            ub = UBound(keepvar)
            For i = 0 To ub
                Dim thevar As String = keepvar(i)
                xi = str2LvwIndex(thevar, Me.lstvars, 1)
                If xi >= 0 Then
                    ' The keep loop runs second, so a name in both stored lists ends up as keep,
                    ' with its new name and index cleared.
                    lstvars.Items(xi).SubItems(4).Text = "Y"
                    lstvars.Items(xi).SubItems(5).Text = " "
                    lstvars.Items(xi).SubItems(6).Text = " "
                ElseIf thevar.Trim > "" Then
                    tstr = tstr & " " & keepvar(i)
                End If
            Next i

            If tstr > "" Then
                MsgBox("Following variables in keep and transpose list were not exist: " & tstr)
            End If
        End If

    End Sub

    Private Sub txtnewvidx_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtnewvidx.TextChanged
        ' The name is normalized and checked only when the text changes while the box is not
        ' focused, such as when it is set from code. Text the user types is not normalized here.
        ' Setting Text raises this event again, and the blank check ends that second pass when the
        ' name was rejected. The duplicate check ignores case.
        If txtnewvidx.Focused = False And txtnewvidx.Text.Trim <> "" Then
            Dim thename As String = str2varname(txtnewvidx.Text.Trim, 25, "V", True)
            txtnewvidx.Text = thename
            If InStr(1, Me.allvarStr, "*" & thename & "*", CompareMethod.Text) > 0 Then
                MsgBox("Variable exist, please change to another name!")
                txtnewvidx.Text = ""
            End If
        End If
    End Sub

    Private Sub txtoutdata_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtoutdata.TextChanged
        If txtoutdata.Focused = False And txtoutdata.Text.Trim <> "" Then
            ' Same focus rule as the index name box: only text set while the box is unfocused is
            ' normalized.
            txtoutdata.Text = str2ssdname(fname2name(txtoutdata.Text.Trim), "D")
        End If
    End Sub

    Private Sub gettpvars()
        Dim thevar As String = ""
        Dim thenewvar As String = ""
        Dim thenewidx As String = ""
        tpvar = ""
        newvar = ""
        newidx = ""
        keepvar = ""
        For i = 0 To lstvars.Items.Count - 1
            thevar = lstvars.Items(i).SubItems(1).Text.Trim
            thenewvar = lstvars.Items(i).SubItems(5).Text.Trim
            thenewidx = lstvars.Items(i).SubItems(6).Text.Trim
            Dim iskeepvar As String = lstvars.Items(i).SubItems(4).Text.Trim

            ' A row joins the lists when its new name is not blank; its index is added at the same
            ' position even if it is blank.
            If thenewvar > " " Then
                If tpvar = "" Then
                    tpvar = thevar
                    newvar = thenewvar
                    newidx = thenewidx
                Else
                    tpvar = tpvar & " " & thevar
                    newvar = newvar & " " & thenewvar
                    newidx = newidx & " " & thenewidx
                End If
            End If
            If iskeepvar = "Y" Then
                If keepvar = "" Then
                    keepvar = thevar
                Else
                    keepvar = keepvar & " " & thevar
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Validates the inputs, then calls chkLvwCols, then gettpvars, then builds and joins the two
    ''' arrays. Code is written only when saveDtmg returns True.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim outdataname As String = txtoutdata.Text.Trim
        Dim newvidx As String = Me.txtnewvidx.Text.Trim

        If outdataname = "" Then
            MsgBox("Please enter output data file name!")
            Exit Sub
        End If
        If newvidx = "" Then
            MsgBox("Please enter output new index variable name!")
            Exit Sub
        End If

        ' Rows with new names (X,1) and (X,2) give 2 and pass. A row with X but a blank index
        ' gives -1. A single complete row gives 1 and is rejected.
        Dim vncols As Integer = chkLvwCols()
        If vncols = -1 Then
            MsgBox("New varialbes and index variable coding not match!")
            Exit Sub
        ElseIf vncols < 2 Then
            MsgBox("Number of variables to be transposed <2, no need to transpose!")
            Exit Sub
        Else

        End If

        gettpvars()
        Dim tdparm() As String = New String(6) {}
        Dim tdvset() As String = New String(6) {}
        tdparm(0) = "var"
        tdparm(1) = "newvar"
        tdparm(2) = "newvidx"
        tdparm(3) = "vidx"
        tdparm(4) = "keep"
        tdparm(5) = "delmiss"
        tdparm(6) = "outdata"

        tdvset(0) = tpvar
        tdvset(1) = newvar
        tdvset(2) = newvidx
        tdvset(3) = newidx
        tdvset(4) = keepvar
        If chkdelmissing.Checked Then
            tdvset(5) = "T"
        Else
            tdvset(5) = "F"
        End If
        tdvset(6) = outdataname
        Me.strtdvset = Join(tdvset, Chr(0))
        Me.strtdparm = Join(tdparm, Chr(0))


        Dim yesodpa As Boolean = saveDtmg(outdataname)
        If yesodpa Then
            MainFrame.wrtCode4theDtmgNumber(thisDtmgNumber)
        End If

    End Sub

    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Me.Close()
    End Sub

    Private Sub btnaboutme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnaboutme.Click
        showHelp(Me.Name.ToString.Trim)
    End Sub

    Private Sub lstvars_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lstvars.ColumnClick
        ' Column 1 toggles between sorting by name and restoring the order of column 0. Columns 0
        ' and 3 are never sorted.
        If e.Column = 1 Then
            If sortvname = False Then
                SortMyListView(Me.lstvars, 1, False, True, "")
                sortvname = True
            Else
                SortMyListView(Me.lstvars, 0, False, True, "")
                sortvname = False
            End If
        ElseIf e.Column = 2 Then
            SortMyListView(Me.lstvars, 2, False, True, "")
        ElseIf e.Column = 4 Then
            SortMyListView(Me.lstvars, 4, False, True, "")
        ElseIf e.Column = 5 Then
            SortMyListView(Me.lstvars, 5, False, True, "")
        ElseIf e.Column = 6 Then
            SortMyListView(Me.lstvars, 6, False, True, "")
        End If
    End Sub

    ''' <summary>
    ''' Adds column widths from the left and returns the first column whose right edge lies past
    ''' theX. With widths 50, 100 and 80, x=170 gives 2 and x=30 gives 1, because the loop starts at
    ''' column 1. A point past the last column gives -1.
    ''' </summary>
    Private Function getcolumn(ByVal theX As Integer)
        Dim theCol As Integer = -1
        Dim theColWidth As Integer = lstvars.Columns(0).Width
        Dim i As Integer
        For i = 1 To lstvars.Columns.Count - 1
            theColWidth = theColWidth + lstvars.Columns(i).Width
            If theX < theColWidth Then
                theCol = i
                Exit For
            End If
        Next i
        Return theCol
    End Function

    Private Sub lstvars_mouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstvars.MouseUp
        If lstvars.SelectedItems.Count >= 1 Then
            MainFrame.curLstObj = Me.lstvars
            ' Only a right click on a selection opens an edit prompt.
            If e.Button = MouseButtons.Right Then
                Dim tcol = getcolumn(e.X)
                setaction(tcol)
            End If
        End If
    End Sub

    Private Sub lstvars_dClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstvars.MouseDoubleClick
        If lstvars.SelectedItems.Count >= 1 Then
            MainFrame.curLstObj = Me.lstvars
            If e.Button = MouseButtons.Right Then
                Dim tcol = getcolumn(e.X)
                setaction(tcol)
            End If
        End If
    End Sub
    Private Sub setaction(ByVal theCol As Integer)
        On Error Resume Next
        If theCol = 4 Then
            Dim res As MsgBoxResult
            ' Yes sets "Y"; No and Cancel both clear the keep flag.
            res = MsgBox("Do you want to keep the selected variables in output data?", MsgBoxStyle.YesNoCancel, "Keep the variables")
            If res = MsgBoxResult.Yes Then
                setitemvalue("Y", 4)
            Else
                setitemvalue(" ", 4)
            End If
        ElseIf theCol = 5 Then
            ' New names are stored in upper case; clicks in columns other than 4 to 6 do nothing.
            Dim thevalue As String = InputBox("New variable name to which the selected variables be transposed to:", "New variable name", "").ToUpper.Trim
            setitemvalue(thevalue, 5)
        ElseIf theCol = 6 Then
            Dim thevalue As String = InputBox("Enter index variable value for the selected variables:", "Index variable value", "").Trim
            setitemvalue(thevalue, 6)
        End If
    End Sub

    ''' <summary>
    ''' Writes theV into column theC of every selected row, in SelectedItems order.
    ''' </summary>
    Private Sub setitemvalue(ByVal theV As String, ByVal theC As Integer)
        If lstvars.SelectedItems.Count >= 1 Then
            Dim x() As String = Split(theV, ":")
            ' A value like "a:b" with numeric parts, applied to two or more selected rows, writes
            ' a repeating run of numbers instead. With "1:3" over five rows the values are 1, 2,
            ' 3, 1, 2. With one row selected the text is stored as typed.
            If UBound(x) > 0 And IsNumeric(x(0)) AndAlso IsNumeric(x(1)) And lstvars.SelectedItems.Count > 1 Then
                Dim y As Double = CDbl(x(0)) - 1
                For i = 1 To lstvars.SelectedItems.Count
                    If y >= CDbl(x(1)) Then
                        y = CDbl(x(0)) - 1
                    End If
                    y = y + 1
                    lstvars.SelectedItems(i - 1).SubItems(theC).Text = y
                Next
                lstvars.Refresh()
            Else

                For i = 1 To lstvars.SelectedItems.Count
                    lstvars.SelectedItems(i - 1).SubItems(theC).Text = theV
                Next
                lstvars.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts rows where both the new name and the index are filled in, and returns -1 as soon as a
    ''' row has only one of them.
    ''' </summary>
    Public Function chkLvwCols() As Integer
        Dim i As Integer
        Dim itmp As Integer = 0
        For i = 0 To lstvars.Items.Count - 1
            If lstvars.Items(i).SubItems(5).Text.Trim > "" And lstvars.Items(i).SubItems(6).Text.Trim > "" Then
                itmp = itmp + 1
            ElseIf lstvars.Items(i).SubItems(5).Text.Trim > "" Or lstvars.Items(i).SubItems(6).Text.Trim > "" Then
                Return -1
            End If
        Next
        Return itmp
    End Function

End Class
