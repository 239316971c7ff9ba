' Builds a text condition of up to four comparisons, chosen from a list of variables, for the
' caller to read from txtcond. Load fills lstvars and disables the slot controls. Selecting a row
' enables the button for the next slot. Each slot button first fills that slot's left name and
' then its right operand. The TextChanged and checkbox handlers enable the next controls, keep
' and/or exclusive, and add parentheses for some mixes. getCondExpression checks the input, joins
' the slots with " & " or " | " into txtcond and sets condOK, which OK reads to decide whether to
' close.
Option Strict Off
Option Explicit On
Public Class cond_compare
    ''' <summary>
    ''' Flips on each click of the name column: False means the next click sorts by name (column 1),
    ''' True means it sorts back by the index column (0); Load resets it to False.
    ''' </summary>
    Private sortvname As Boolean
    ' False when getCondExpression stopped at a failed check; OK then keeps the dialog open.
    Private condOK As Boolean
    ''' <summary>
    ''' getCondExpression has already shown any error message, so a failed check just returns and
    ''' leaves the dialog open with the user's input.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        getCondExpression()
        If Not condOK Then Exit Sub

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order (parentheses, then empty fields, then connectors), and the
    ''' first failure exits with condOK False and txtcond untouched; only a full pass writes
    ''' txtcond.
    ''' </summary>
    Private Sub getCondExpression()
        ' Only the exact texts "(", "((", ")" and "))" count, each worth 1 or 2. For example, "(("
        ' on slot 1 with ")" on slots 2 and 3 gives 2 against 2 and passes; any other text counts
        ' as zero.
        Dim LeftIfs As Integer = 0
        Dim RightIfs As Integer = 0
        ' This is set before any check so that every early Exit Sub leaves it False.
        condOK = False


        '1) check matching "(" and ")"

        If (cbxvar1.Text = "(") Then
            LeftIfs = LeftIfs + 1
        End If
        If (cbxvar1.Text = "((") Then
            LeftIfs = LeftIfs + 2
        End If
        If (cbxvar2.Text = "(") Then
            LeftIfs = LeftIfs + 1
        End If
        If (cbxvar2.Text = "((") Then
            LeftIfs = LeftIfs + 2
        End If
        If (cbxvar3.Text = "(") Then
            LeftIfs = LeftIfs + 1
        End If
        If (cbxvar3.Text = "((") Then
            LeftIfs = LeftIfs + 2
        End If
        If (cbxvar4.Text = "(") Then
            LeftIfs = LeftIfs + 1
        End If
        If (cbxvar4.Text = "((") Then
            LeftIfs = LeftIfs + 2
        End If


        If (cbxvar1s.Text = ")") Then
            RightIfs = RightIfs + 1
        End If
        If (cbxvar1s.Text = "))") Then
            RightIfs = RightIfs + 2
        End If
        If (cbxvar2s.Text = ")") Then
            RightIfs = RightIfs + 1
        End If
        If (cbxvar2s.Text = "))") Then
            RightIfs = RightIfs + 2
        End If
        If (cbxvar3s.Text = ")") Then
            RightIfs = RightIfs + 1
        End If
        If (cbxvar3s.Text = "))") Then
            RightIfs = RightIfs + 2
        End If
        If (cbxvar4s.Text = ")") Then
            RightIfs = RightIfs + 1
        End If
        If (cbxvar4s.Text = "))") Then
            RightIfs = RightIfs + 2
        End If

        ' Only the totals are compared, so where each parenthesis is placed is not checked here.
        If (LeftIfs <> RightIfs) Then
            MsgBox("""("" should be matched with "")""!")
            Exit Sub
        End If

        '''2) check empty variable name====================================================
        If (txtvar4.Text.Trim > "" And txtvar3.Text.Trim = "") Then
            ' The chain first requires the slots to be filled from slot 1 upward with no gap. It
            ' then requires each filled slot to have a right operand and a comparison operator;
            ' only the first failing case gives a message.
            MsgBox("Input error!")
            Exit Sub
        ElseIf (txtvar3.Text.Trim > "" And txtvar2.Text.Trim = "") Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf (txtvar2.Text.Trim > "" And txtvar1.Text.Trim = "") Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf (txtvar1.Text.Trim > "" And txtvar1s.Text.Trim = "") Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf txtvar1.Text.Trim > "" And cbxc1.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf txtvar2.Text.Trim > "" And txtvar2s.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf txtvar2.Text.Trim > "" And cbxc2.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf txtvar3.Text.Trim > "" And txtvar3s.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf txtvar3.Text.Trim > "" And cbxc3.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf txtvar4.Text.Trim > "" And txtvar4s.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf txtvar4.Text.Trim > "" And cbxc4.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If

        '3) matching and/or==============================
        If (txtvar2.Text.Trim > "" And chkand1.Checked = False And chkor1.Checked = False) Then
            ' Slot N+1 in use needs connector N (chkandN or chkorN) to be ticked. Because the
            ' handlers keep each pair exclusive, exactly one of them is then appended below.
            MsgBox("Input error!")
            Exit Sub
        ElseIf (txtvar3.Text.Trim > "" And chkand2.Checked = False And chkor2.Checked = False) Then
            MsgBox("Input error!")
            Exit Sub
        ElseIf (txtvar4.Text.Trim > "" And chkand3.Checked = False And chkor3.Checked = False) Then
            MsgBox("Input error!")
            Exit Sub
        End If

        ' condline collects the result; condline1 to condline4 hold each slot's text before it is
        ' joined.
        Dim condline As String = ""
        Dim condline1 As String = ""
        Dim condline2 As String = ""
        Dim condline3 As String = ""
        Dim condline4 As String = ""

        If (txtvar1.Text.Trim > "") Then
            ' The name and right operand are trimmed and upper-cased, but the operator text from
            ' cbxc1 is used as typed. Example: "(", "age", ">", "30", "" gives "(AGE>30".
            Dim tvar1 As String = txtvar1.Text.Trim.ToUpper
            Dim tvar1s As String = txtvar1s.Text.Trim.ToUpper
            condline1 = cbxvar1.Text.Trim + tvar1 + cbxc1.Text + tvar1s + cbxvar1s.Text.Trim
            condline = condline1
        End If


        If (txtvar2.Text.Trim > "") Then
            Dim tvar2 As String = txtvar2.Text.Trim.ToUpper
            Dim tvar2s As String = txtvar2s.Text.Trim.ToUpper
            condline2 = cbxvar2.Text.Trim + tvar2 + cbxc2.Text + tvar2s + cbxvar2s.Text.Trim
            ' If neither box is ticked, slot 2 would be left out, but the connector check above
            ' has already stopped that case.
            If (chkand1.Checked = True) Then
                condline = condline + " & " + condline2
            End If
            If (chkor1.Checked = True) Then
                condline = condline + " | " + condline2
            End If
        End If

        If (txtvar3.Text.Trim > "") Then
            Dim tvar3 As String = txtvar3.Text.Trim.ToUpper
            Dim tvar3s As String = txtvar3s.Text.Trim.ToUpper
            condline3 = cbxvar3.Text.Trim + tvar3 + cbxc3.Text + tvar3s + cbxvar3s.Text.Trim
            If (chkand2.Checked = True) Then
                condline = condline + " & " + condline3
            End If
            If (chkor2.Checked = True) Then
                condline = condline + " | " + condline3
            End If
        End If

        If (txtvar4.Text.Trim > "") Then
            Dim tvar4 As String = txtvar4.Text.Trim.ToUpper
            Dim tvar4s As String = txtvar4s.Text.Trim.ToUpper
            condline4 = cbxvar4.Text.Trim + tvar4 + cbxc4.Text + tvar4s + cbxvar4s.Text.Trim
            If (chkand3.Checked = True) Then
                condline = condline + " & " + condline4
            End If
            If (chkor3.Checked = True) Then
                condline = condline + " | " + condline4
            End If
        End If
        ' Refreshing shows the text at once, which matters when this runs as a preview from the
        ' label click.
        Me.txtcond.Text = condline
        Me.txtcond.Refresh()
        condOK = True
    End Sub

    ''' <summary>
    ''' txtcond is cleared so a caller that reads it after Cancel gets an empty condition.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        txtcond.Text = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cond_compare_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lstvars.Items.Clear()


        ' The default count is a0.nnv, and a0.nv is used instead when the current form's
        ' thisTableIndex is 1; entries run from index 1 to that count.
        Dim n1 As Integer = a0.nnv
        If MainFrame.curFormObj.thisTableIndex = 1 Then
            n1 = a0.nv
        End If

        For i As Integer = 1 To n1
            ' Blank entries are skipped, so the index column can have gaps. Each non-blank entry
            ' is split on Chr(0) and must have at least five fields, since fields 0, 4 and 1 fill
            ' the name, label and type columns.
            If Trim(a0.vtxt(i)) > "" Then
                Dim itms() As String = Split(a0.vtxt(i), Chr(0))
                ' The first column holds the entry's index as text; sorting on column 0 restores
                ' this order.
                Dim x1 As New ListViewItem(CStr(i))
                x1.SubItems.Add(itms(0)) 'Var.Name
                x1.SubItems.Add(itms(4)) 'Label
                x1.SubItems.Add(itms(1)) 'Type

                lstvars.Items.Add(x1)
            End If
        Next

        sortvname = False

        ' Only an empty incoming txtcond disables the slot controls. They come back on through the
        ' btnvarN clicks and the TextChanged handlers; the btnvarN buttons themselves are not
        ' changed here.
        If Me.txtcond.Text = "" Then
            cbxc1.Enabled = False
            cbxvar1.Enabled = False
            cbxvar1s.Enabled = False
            chkand1.Enabled = False
            chkor1.Enabled = False

            cbxc2.Enabled = False
            cbxvar2.Enabled = False
            cbxvar2s.Enabled = False
            chkand2.Enabled = False
            chkor2.Enabled = False

            cbxc3.Enabled = False
            cbxvar3.Enabled = False
            cbxvar3s.Enabled = False
            chkand3.Enabled = False
            chkor3.Enabled = False

            cbxc4.Enabled = False
            cbxvar4.Enabled = False
            cbxvar4s.Enabled = False

            txtvar1.Enabled = False
            txtvar1s.Enabled = False
            txtvar2.Enabled = False
            txtvar2s.Enabled = False
            txtvar3.Enabled = False
            txtvar3s.Enabled = False
            txtvar4.Enabled = False
            txtvar4s.Enabled = False

        End If
    End Sub

    Private Sub lstvars_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstvars.ColumnClick
        ' Clicks on other columns are ignored.
        If e.Column = 1 Then
            If Not sortvname Then
                Call SortMyListView(lstvars, 1, False, True, "")
                sortvname = True
            Else
                Call SortMyListView(lstvars, 0, False, True, "")
                sortvname = False
            End If
        End If
    End Sub


    Private Sub lstvars_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstvars.SelectedIndexChanged
        ' The slot is picked from the last right operand that is filled. For example, with
        ' txtvar1s and txtvar2s filled, btnvar3 is enabled. Buttons are only ever enabled here,
        ' never disabled.
        If lstvars.SelectedItems.Count > 0 Then
            If txtvar3s.Text.Trim > "" Then
                btnvar4.Enabled = True
            ElseIf txtvar2s.Text.Trim > "" Then
                btnvar3.Enabled = True
            ElseIf txtvar1s.Text.Trim > "" Then
                btnvar2.Enabled = True
            Else
                btnvar1.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnvar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnvar1.Click
        If lstvars.SelectedItems.Count >= 1 Then
            txtvar1.Enabled = True
            txtvar1s.Enabled = True

            ' Column 1 is the variable name. The first click fills the left name; every later
            ' click fills or overwrites the right operand, so a comparison can be between two
            ' variables.
            If txtvar1.Text.Trim = "" Then
                txtvar1.Text = lstvars.SelectedItems(0).SubItems(1).Text
            Else
                txtvar1s.Text = lstvars.SelectedItems(0).SubItems(1).Text
            End If
        End If
    End Sub

    Private Sub txtvar1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtvar1.TextChanged
        ' A blank name disables slot 1's parenthesis, operator and connector controls but keeps
        ' their text, which getCondExpression still reads.
        If txtvar1.Text.Trim > "" Then
            cbxc1.Enabled = True
            cbxvar1.Enabled = True
            cbxvar1s.Enabled = True
            chkand1.Enabled = True
            chkor1.Enabled = True
        Else
            cbxc1.Enabled = False
            cbxvar1.Enabled = False
            cbxvar1s.Enabled = False
            chkand1.Enabled = False
            chkor1.Enabled = False
        End If
    End Sub

    Private Sub btnvar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnvar2.Click
        If lstvars.SelectedItems.Count >= 1 Then
            txtvar2.Enabled = True
            txtvar2s.Enabled = True
            ' Same fill order as slot 1: the left name first, then the right operand.
            If txtvar2.Text.Trim = "" Then
                txtvar2.Text = lstvars.SelectedItems(0).SubItems(1).Text
            Else
                txtvar2s.Text = lstvars.SelectedItems(0).SubItems(1).Text
            End If
        End If
    End Sub

    Private Sub txtvar2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtvar2.TextChanged
        If txtvar2.Text.Trim > "" Then
            cbxc2.Enabled = True
            cbxvar2.Enabled = True
            cbxvar2s.Enabled = True
            chkand2.Enabled = True
            chkor2.Enabled = True
        Else
            cbxc2.Enabled = False
            cbxvar2.Enabled = False
            cbxvar2s.Enabled = False
            chkand2.Enabled = False
            chkor2.Enabled = False
        End If
    End Sub

    Private Sub btnvar3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnvar3.Click
        If lstvars.SelectedItems.Count >= 1 Then
            txtvar3.Enabled = True
            txtvar3s.Enabled = True
            ' Same fill order as slot 1: the left name first, then the right operand.
            If txtvar3.Text.Trim = "" Then
                txtvar3.Text = lstvars.SelectedItems(0).SubItems(1).Text
            Else
                txtvar3s.Text = lstvars.SelectedItems(0).SubItems(1).Text
            End If
        End If
    End Sub

    Private Sub txtvar3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtvar3.TextChanged
        If txtvar3.Text.Trim > "" Then
            cbxc3.Enabled = True
            cbxvar3.Enabled = True
            cbxvar3s.Enabled = True
            chkand3.Enabled = True
            chkor3.Enabled = True
        Else
            cbxc3.Enabled = False
            cbxvar3.Enabled = False
            cbxvar3s.Enabled = False
            chkand3.Enabled = False
            chkor3.Enabled = False
        End If
    End Sub

    Private Sub btnvar4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnvar4.Click
        If lstvars.SelectedItems.Count >= 1 Then
            txtvar4.Enabled = True
            txtvar4s.Enabled = True
            ' Same fill order as slot 1: the left name first, then the right operand.
            If txtvar4.Text.Trim = "" Then
                txtvar4.Text = lstvars.SelectedItems(0).SubItems(1).Text
            Else
                txtvar4s.Text = lstvars.SelectedItems(0).SubItems(1).Text
            End If
        End If
    End Sub

    Private Sub txtvar4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtvar4.TextChanged
        ' Slot 4 is last, so it has no and/or boxes to enable.
        If txtvar4.Text.Trim > "" Then
            cbxc4.Enabled = True
            cbxvar4.Enabled = True
            cbxvar4s.Enabled = True
        Else
            cbxc4.Enabled = False
            cbxvar4.Enabled = False
            cbxvar4s.Enabled = False
        End If
    End Sub


    Private Sub chkand1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkand1.CheckedChanged
        ' This keeps the pair exclusive. Unticking leaves both clear, which getCondExpression
        ' rejects once slot 2 is used. btnvar2 is enabled on any change.
        If chkand1.Checked = True Then
            chkor1.Checked = False
        End If
        btnvar2.Enabled = True
    End Sub


    Private Sub chkor1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkor1.CheckedChanged
        If chkor1.Checked = True Then
            chkand1.Checked = False
        End If
        btnvar2.Enabled = True
    End Sub

    Private Sub chkand2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkand2.CheckedChanged
        If chkand2.Checked = True Then
            chkor2.Checked = False
        End If
        btnvar3.Enabled = True
        ' With slot 1 joined by OR and slot 2 by AND, slots 1–2 are wrapped as "(A | B) & C". This
        ' only happens when both opening boxes are empty, so a parenthesis the user typed is never
        ' overwritten; it also runs when chkand2 is unticked.
        If chkor1.Checked = True Then
            If (cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "") Then
                cbxvar1.Text = "("
                cbxvar2s.Text = ")"
            End If
        End If

    End Sub

    Private Sub chkor2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkor2.CheckedChanged
        If chkor2.Checked = True Then
            chkand2.Checked = False
        End If
        btnvar3.Enabled = True
        ' This is the mirror case, "(A & B) | C", under the same empty-box condition.
        If chkand1.Checked = True Then
            If (cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "") Then
                cbxvar1.Text = "("
                cbxvar2s.Text = ")"
            End If
        End If
    End Sub

    Private Sub chkand3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkand3.CheckedChanged
        If chkand3.Checked = True Then
            chkor3.Checked = False
        End If
        btnvar4.Enabled = True
        ' With slots 1 and 2 joined by OR and slot 3 by AND, slots 1–3 are wrapped in parentheses,
        ' but only if all three opening boxes are empty.
        If chkor1.Checked = True And chkor2.Checked = True Then
            If (cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" And cbxvar3.Text.Trim = "") Then
                cbxvar1.Text = "("
                cbxvar3s.Text = ")"
            End If
        End If
    End Sub

    Private Sub chkor3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkor3.CheckedChanged
        If chkor3.Checked = True Then
            chkand3.Checked = False
        End If
        btnvar4.Enabled = True
        ' This is the mirror case: two ANDs followed by an OR wrap slots 1–3.
        If chkand1.Checked = True And chkand2.Checked = True Then
            If (cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" And cbxvar3.Text.Trim = "") Then
                cbxvar1.Text = "("
                cbxvar3s.Text = ")"
            End If
        End If
    End Sub

    Private Sub btnrefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnrefresh.Click
        ' Clearing the names fires the TextChanged handlers, which disable each slot's controls.
        ' The operators (cbxcN) and the and/or boxes keep their values.
        txtcond.Text = ""
        txtvar1.Text = ""
        txtvar2.Text = ""
        txtvar3.Text = ""
        txtvar4.Text = ""
        txtvar1s.Text = ""
        txtvar2s.Text = ""
        txtvar3s.Text = ""
        txtvar4s.Text = ""

        cbxvar1.Text = ""
        cbxvar1s.Text = ""
        cbxvar2.Text = ""
        cbxvar2s.Text = ""
        cbxvar3.Text = ""
        cbxvar3s.Text = ""
        cbxvar4.Text = ""
        cbxvar4s.Text = ""
    End Sub

    Private Sub lblcondexpr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblcondexpr.Click
        ' This builds and shows the expression without closing. condOK is still set, but only the
        ' OK handler reads it.
        getCondExpression()
    End Sub
End Class
