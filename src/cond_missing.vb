''' <summary>
''' Builds a filter expression from up to four variable slots and shows it in txtcond. Each slot
''' becomes is.na(NAME) or !is.na(NAME), with optional bracket boxes on either side, and slots are
''' joined by &amp; or |. Load fills lstvars from a0.vtxt. Picking a list item enables the button
''' for the next empty slot, and that button copies the variable name into its slot, which in turn
''' enables the slot's options. getCondExpression checks the input and builds the text, and only a
''' successful build sets condOK, which the OK handler checks before closing.
''' </summary>
Public Class cond_missing
    ' False when getCondExpression stopped at a failed check; OK then keeps the dialog open.
    Private condOK As Boolean
    ''' <summary>
    ''' Rebuilds the expression from the current controls, so txtcond always matches what is on
    ''' screen when OK closes the dialog.
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        getCondExpression()
        If Not condOK Then Exit Sub
        ' Setting DialogResult before Close makes ShowDialog return OK to the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Validates in a fixed order (bracket balance, then slots filled without gaps, then a
    ''' connector before each later slot), showing a message and returning at the first failure.
    ''' Then it concatenates the slots left to right.
    ''' </summary>
    Private Sub getCondExpression()
        ' nlb and nrb hold the total opening and closing brackets over all slots.
        Dim nlb As Integer = 0
        Dim nrb As Integer = 0
        condOK = False
        ' "((" counts 2 and any other text counts 0. For example, cbxvar1 "((" with cbxvar2s ")"
        ' and cbxvar3s ")" gives 2 against 2, which passes. Only the totals are compared, not
        ' where the brackets sit.
        If cbxvar1.Text = "(" Then nlb += 1
        If cbxvar1.Text = "((" Then nlb += 2
        If cbxvar2.Text = "(" Then nlb += 1
        If cbxvar2.Text = "((" Then nlb += 2
        If cbxvar3.Text = "(" Then nlb += 1
        If cbxvar3.Text = "((" Then nlb += 2
        If cbxvar4.Text = "(" Then nlb += 1
        If cbxvar4.Text = "((" Then nlb += 2
        If cbxvar1s.Text = ")" Then nrb += 1
        If cbxvar1s.Text = "))" Then nrb += 2
        If cbxvar2s.Text = ")" Then nrb += 1
        If cbxvar2s.Text = "))" Then nrb += 2
        If cbxvar3s.Text = ")" Then nrb += 1
        If cbxvar3s.Text = "))" Then nrb += 2
        If cbxvar4s.Text = ")" Then nrb += 1
        If cbxvar4s.Text = "))" Then nrb += 2
        If nlb <> nrb Then
            MsgBox("""("" should be matched with "")""!")
            Exit Sub
        End If

        ' Trim > "" is a non-empty test. A later slot is rejected unless the slot before it is
        ' filled, so slot 4 needs 3, 3 needs 2 and 2 needs 1.
        If txtvar4.Text.Trim > "" And txtvar3.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtvar3.Text.Trim > "" And txtvar2.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtvar2.Text.Trim > "" And txtvar1.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If

        ' Connector n (chkandn or chkorn) joins slot n to slot n+1, so each filled slot from 2 on
        ' needs the connector before it.
        If txtvar2.Text.Trim > "" And (Not chkand1.Checked) And (Not chkor1.Checked) Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtvar3.Text.Trim > "" And (Not chkand2.Checked) And (Not chkor2.Checked) Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtvar4.Text.Trim > "" And (Not chkand3.Checked) And (Not chkor3.Checked) Then
            MsgBox("Input error!")
            Exit Sub
        End If

        ' Reached only after every check above has passed.
        Dim conds As String = ""
        Dim cond1 As String = ""
        Dim cond2 As String = ""
        Dim cond3 As String = ""
        Dim cond4 As String = ""
        If txtvar1.Text.Trim > "" Then
            ' The name is uppercased. If neither box is checked, cond1 stays empty and only the
            ' brackets are kept. Example: "age" with chknmiss1 and cbxvar1 "(" gives
            ' "(!is.na(AGE)".
            If chknmiss1.Checked Then cond1 = "!is.na(" & txtvar1.Text.Trim.ToUpper & ")"
            If chkmiss1.Checked Then cond1 = "is.na(" & txtvar1.Text.Trim.ToUpper & ")"
            cond1 = cbxvar1.Text.Trim & cond1 & cbxvar1s.Text.Trim
            conds = cond1
        End If
        If txtvar2.Text.Trim > "" Then
            If chknmiss2.Checked Then cond2 = "!is.na(" & txtvar2.Text.Trim.ToUpper & ")"
            If chkmiss2.Checked Then cond2 = "is.na(" & txtvar2.Text.Trim.ToUpper & ")"
            cond2 = cbxvar2.Text.Trim & cond2 & cbxvar2s.Text.Trim
            ' Example: slot 1 "age" not-missing, then OR, then slot 2 "sex" missing gives
            ' "!is.na(AGE) | is.na(SEX)".
            If chkand1.Checked Then conds = conds & " & " & cond2
            If chkor1.Checked Then conds = conds & " | " & cond2
        End If
        If txtvar3.Text.Trim > "" Then
            If chknmiss3.Checked Then cond3 = "!is.na(" & txtvar3.Text.Trim.ToUpper & ")"
            If chkmiss3.Checked Then cond3 = "is.na(" & txtvar3.Text.Trim.ToUpper & ")"
            cond3 = cbxvar3.Text.Trim & cond3 & cbxvar3s.Text.Trim
            If chkand2.Checked Then conds = conds & " & " & cond3
            If chkor2.Checked Then conds = conds & " | " & cond3
        End If
        If txtvar4.Text.Trim > "" Then
            If chknmiss4.Checked Then cond4 = "!is.na(" & txtvar4.Text.Trim.ToUpper & ")"
            If chkmiss4.Checked Then cond4 = "is.na(" & txtvar4.Text.Trim.ToUpper & ")"
            cond4 = cbxvar4.Text.Trim & cond4 & cbxvar4s.Text.Trim
            If chkand3.Checked Then conds = conds & " & " & cond4
            If chkor3.Checked Then conds = conds & " | " & cond4
        End If
        ' txtcond is written only on success. A failed build leaves the earlier text in place.
        txtcond.Text = conds
        txtcond.Refresh()
        ' Set last, so condOK is True only when every check passed and txtcond was updated.
        condOK = True

    End Sub
    ''' <summary>
    ''' Clears txtcond before closing, so a Cancel leaves no expression in the box.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        txtcond.Text = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists variables 1..n, with n taken from a0.nnv, or from a0.nv when the current form's
    ''' thisTableIndex is 1. Each non-blank vtxt entry is split on vbNullChar. Field 0 goes to the
    ''' name column, field 4 to the label column and field 1 to the type column, while column 0
    ''' holds the index j.
    ''' </summary>
    Private Sub cond_missing_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        lstvars.Items.Clear()
        Dim n As Integer = a0.nnv
        If MainFrame.curFormObj.thisTableIndex = 1 Then n = a0.nv
        For j = 1 To n
            If Trim(a0.vtxt(j)) > "" Then
                Dim t() As String = Split(a0.vtxt(j), vbNullChar)
                Dim itm As New ListViewItem(CStr(j)) 'varid in the first column
                itm.SubItems.Add(t(0)) 'varname
                itm.SubItems.Add(t(4)) 'varlabel
                itm.SubItems.Add(t(1)) 'vartype
                lstvars.Items.Add(itm)
            End If
        Next
        ' Reset so the first click on the name column sorts by name.
        sortvname = False

        ' With no starting expression, every slot control starts disabled. The user must pick a
        ' variable from the list to unlock them.
        If txtcond.Text = "" Then 'no conditions
            btnvar1.Enabled = False
            chknmiss1.Enabled = False
            chkmiss1.Enabled = False
            txtvar1.Enabled = False

            btnvar2.Enabled = False
            chknmiss2.Enabled = False
            chkmiss2.Enabled = False
            txtvar2.Enabled = False

            btnvar3.Enabled = False
            chknmiss3.Enabled = False
            chkmiss3.Enabled = False
            txtvar3.Enabled = False

            btnvar4.Enabled = False
            chknmiss4.Enabled = False
            chkmiss4.Enabled = False
            txtvar4.Enabled = False

            chkand1.Enabled = False
            chkand2.Enabled = False
            chkand3.Enabled = False
            chkor1.Enabled = False
            chkor2.Enabled = False
            chkor3.Enabled = False

            cbxvar1.Enabled = False
            cbxvar1s.Enabled = False
            cbxvar2.Enabled = False
            cbxvar2s.Enabled = False
            cbxvar3.Enabled = False
            cbxvar3s.Enabled = False
            cbxvar4.Enabled = False
            cbxvar4s.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' True while lstvars is sorted by name. The next name-column click then sorts back by column
    ''' 0.
    ''' </summary>
    Private sortvname As Boolean
    ''' <summary>
    ''' Only a click on column 1 toggles the sort; clicks on other columns do nothing.
    ''' </summary>
    Private Sub lstvars_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles lstvars.ColumnClick
        If e.Column = 1 Then
            If Not sortvname Then
                SortMyListView(lstvars, 1, False, True, "")
                sortvname = True
            Else
                SortMyListView(lstvars, 0, False, True, "")
                sortvname = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks from slot 3 downward, so the button enabled is the one after the last filled slot.
    ''' Example: slots 1 and 2 filled enables btnvar3, and no slot filled enables btnvar1.
    ''' </summary>
    Private Sub lstvars_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstvars.SelectedIndexChanged
        If lstvars.SelectedItems.Count > 0 Then
            If txtvar3.Text.Trim > "" Then
                btnvar4.Enabled = True
            ElseIf txtvar2.Text.Trim > "" Then
                btnvar3.Enabled = True
            ElseIf txtvar1.Text.Trim > "" Then
                btnvar2.Enabled = True
            Else
                btnvar1.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the selected item's name column into slot 1. It defaults to not-missing only when
    ''' neither box is set, so an earlier choice is kept.
    ''' </summary>
    Private Sub btnvar1_Click(sender As System.Object, e As System.EventArgs) Handles btnvar1.Click
        If lstvars.SelectedItems.Count < 1 Then Exit Sub
        txtvar1.Enabled = True
        txtvar1.Text = lstvars.SelectedItems(0).SubItems(1).Text
        If (Not chknmiss1.Checked) And (Not chkmiss1.Checked) Then
            chknmiss1.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Everything is disabled first and re-enabled only for a non-blank name, so clearing the box
    ''' also locks its options.
    ''' </summary>
    Private Sub txtvar1_TextChanged(sender As Object, e As EventArgs) Handles txtvar1.TextChanged
        chknmiss1.Enabled = False
        chkmiss1.Enabled = False
        cbxvar1.Enabled = False
        cbxvar1s.Enabled = False
        chkand1.Enabled = False
        chkor1.Enabled = False
        If txtvar1.Text.Trim > "" Then
            chknmiss1.Enabled = True
            chkmiss1.Enabled = True
            cbxvar1.Enabled = True
            cbxvar1s.Enabled = True
            chkand1.Enabled = True
            chkor1.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' The pair is mutually exclusive. Unchecking one does not check the other, so both can end up
    ''' unchecked.
    ''' </summary>
    Private Sub chknmiss1_CheckedChanged(sender As Object, e As EventArgs) Handles chknmiss1.CheckedChanged
        If chknmiss1.Checked Then
            chkmiss1.Checked = False
        End If
    End Sub
    Private Sub chkmiss1_CheckedChanged(sender As Object, e As EventArgs) Handles chkmiss1.CheckedChanged
        If chkmiss1.Checked Then
            chknmiss1.Checked = False
        End If
    End Sub

    Private Sub btnvar2_Click(sender As System.Object, e As System.EventArgs) Handles btnvar2.Click
        If lstvars.SelectedItems.Count < 1 Then Exit Sub
        txtvar2.Enabled = True
        txtvar2.Text = lstvars.SelectedItems(0).SubItems(1).Text
        If (Not chknmiss2.Checked) And (Not chkmiss2.Checked) Then
            chknmiss2.Checked = True
        End If
    End Sub
    Private Sub txtvar2_TextChanged(sender As Object, e As EventArgs) Handles txtvar2.TextChanged
        chknmiss2.Enabled = False
        chkmiss2.Enabled = False
        cbxvar2.Enabled = False
        cbxvar2s.Enabled = False
        chkand2.Enabled = False
        chkor2.Enabled = False
        If txtvar2.Text.Trim > "" Then
            chknmiss2.Enabled = True
            chkmiss2.Enabled = True
            cbxvar2.Enabled = True
            cbxvar2s.Enabled = True
            chkand2.Enabled = True
            chkor2.Enabled = True
        End If
    End Sub
    Private Sub chknmiss2_CheckedChanged(sender As Object, e As EventArgs) Handles chknmiss2.CheckedChanged
        If chknmiss2.Checked Then
            chkmiss2.Checked = False
        End If
    End Sub
    Private Sub chkmiss2_CheckedChanged(sender As Object, e As EventArgs) Handles chkmiss2.CheckedChanged
        If chkmiss2.Checked Then
            chknmiss2.Checked = False
        End If
    End Sub
    Private Sub btnvar3_Click(sender As System.Object, e As System.EventArgs) Handles btnvar3.Click
        If lstvars.SelectedItems.Count < 1 Then Exit Sub
        txtvar3.Enabled = True
        txtvar3.Text = lstvars.SelectedItems(0).SubItems(1).Text
        If (Not chknmiss3.Checked) And (Not chkmiss3.Checked) Then
            chknmiss3.Checked = True
        End If
    End Sub
    Private Sub txtvar3_TextChanged(sender As Object, e As EventArgs) Handles txtvar3.TextChanged
        chknmiss3.Enabled = False
        chkmiss3.Enabled = False
        cbxvar3.Enabled = False
        cbxvar3s.Enabled = False
        chkand3.Enabled = False
        chkor3.Enabled = False
        If txtvar3.Text.Trim > "" Then
            chknmiss3.Enabled = True
            chkmiss3.Enabled = True
            cbxvar3.Enabled = True
            cbxvar3s.Enabled = True
            chkand3.Enabled = True
            chkor3.Enabled = True
        End If
    End Sub
    Private Sub chknmiss3_CheckedChanged(sender As Object, e As EventArgs) Handles chknmiss3.CheckedChanged
        If chknmiss3.Checked Then
            chkmiss3.Checked = False
        End If
    End Sub
    Private Sub chkmiss3_CheckedChanged(sender As Object, e As EventArgs) Handles chkmiss3.CheckedChanged
        If chkmiss3.Checked Then
            chknmiss3.Checked = False
        End If
    End Sub
    Private Sub btnvar4_Click(sender As System.Object, e As System.EventArgs) Handles btnvar4.Click
        If lstvars.SelectedItems.Count < 1 Then Exit Sub
        txtvar4.Enabled = True
        txtvar4.Text = lstvars.SelectedItems(0).SubItems(1).Text
        If (Not chknmiss4.Checked) And (Not chkmiss4.Checked) Then
            chknmiss4.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Slot 4 has no following connector, so only its missing boxes and brackets are toggled.
    ''' </summary>
    Private Sub txtvar4_TextChanged(sender As Object, e As EventArgs) Handles txtvar4.TextChanged
        chknmiss4.Enabled = False
        chkmiss4.Enabled = False
        cbxvar4.Enabled = False
        cbxvar4s.Enabled = False
        If txtvar4.Text.Trim > "" Then
            chknmiss4.Enabled = True
            chkmiss4.Enabled = True
            cbxvar4.Enabled = True
            cbxvar4s.Enabled = True
        End If
    End Sub
    Private Sub chknmiss4_CheckedChanged(sender As Object, e As EventArgs) Handles chknmiss4.CheckedChanged
        If chknmiss4.Checked Then
            chkmiss4.Checked = False
        End If
    End Sub
    Private Sub chkmiss4_CheckedChanged(sender As Object, e As EventArgs) Handles chkmiss4.CheckedChanged
        If chkmiss4.Checked Then
            chknmiss4.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' btnvar2 is enabled on both check and uncheck, because any change of connector 1 marks slot 2
    ''' as reachable.
    ''' </summary>
    Private Sub chkand1_CheckedChanged(sender As Object, e As EventArgs) Handles chkand1.CheckedChanged
        If chkand1.Checked Then
            chkor1.Checked = False
        End If
        btnvar2.Enabled = True
    End Sub
    Private Sub chkor1_CheckedChanged(sender As Object, e As EventArgs) Handles chkor1.CheckedChanged
        If chkor1.Checked Then
            chkand1.Checked = False
        End If
        btnvar2.Enabled = True
    End Sub
    ''' <summary>
    ''' When connector 1 is OR, connector 2 is AND and slots 1 and 2 have no opening bracket, slots
    ''' 1–2 are wrapped so the result reads (A | B) &amp; C. One "(" and one ")" are added, which
    ''' keeps the bracket totals equal.
    ''' </summary>
    Private Sub chkand2_CheckedChanged(sender As Object, e As EventArgs) Handles chkand2.CheckedChanged
        If chkand2.Checked Then
            chkor2.Checked = False
        End If
        btnvar3.Enabled = True
        If chkor1.Checked And cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" Then
            cbxvar1.Text = "("
            cbxvar2s.Text = ")"
        End If
    End Sub
    ''' <summary>
    ''' This mirrors the AND handler: AND then OR with no opening brackets becomes (A &amp; B) | C.
    ''' </summary>
    Private Sub chkor2_CheckedChanged(sender As Object, e As EventArgs) Handles chkor2.CheckedChanged
        If chkor2.Checked Then
            chkand2.Checked = False
        End If
        btnvar3.Enabled = True
        If chkand1.Checked And cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" Then
            cbxvar1.Text = "("
            cbxvar2s.Text = ")"
        End If
    End Sub
    ''' <summary>
    ''' After two ORs and a final AND with no opening brackets, slots 1–3 are wrapped to give (A | B
    ''' | C) &amp; D.
    ''' </summary>
    Private Sub chkand3_CheckedChanged(sender As Object, e As EventArgs) Handles chkand3.CheckedChanged
        If chkand3.Checked Then
            chkor3.Checked = False
        End If
        btnvar4.Enabled = True
        If chkor1.Checked And chkor2.Checked And cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" And cbxvar3.Text.Trim = "" Then
            cbxvar1.Text = "("
            cbxvar3s.Text = ")"
        End If
    End Sub
    ''' <summary>
    ''' After two ANDs and a final OR with no opening brackets, this gives (A &amp; B &amp; C) | D.
    ''' </summary>
    Private Sub chkor3_CheckedChanged(sender As Object, e As EventArgs) Handles chkor3.CheckedChanged
        If chkor3.Checked Then
            chkand3.Checked = False
        End If
        btnvar4.Enabled = True
        If chkand1.Checked And chkand2.Checked And cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" And cbxvar3.Text.Trim = "" Then
            cbxvar1.Text = "("
            cbxvar3s.Text = ")"
        End If
    End Sub
    ''' <summary>
    ''' Clearing each txtvar fires its TextChanged handler, which disables that slot's options. The
    ''' missing and connector check states are not reset.
    ''' </summary>
    Private Sub btnrefresh_Click(sender As Object, e As EventArgs) Handles btnrefresh.Click
        txtcond.Text = ""
        txtvar1.Text = ""
        txtvar2.Text = ""
        txtvar3.Text = ""
        txtvar4.Text = ""

        cbxvar1.Text = ""
        cbxvar1s.Text = ""

        cbxvar2.Text = ""
        cbxvar2s.Text = ""

        cbxvar3.Text = ""
        cbxvar3s.Text = ""

        cbxvar4.Text = ""
        cbxvar4s.Text = ""

    End Sub
    ''' <summary>
    ''' Previews the expression in txtcond without closing, with the same checks and messages as OK.
    ''' </summary>
    Private Sub lblcondexpr_Click(sender As Object, e As EventArgs) Handles lblcondexpr.Click
        getCondExpression()
    End Sub
End Class
