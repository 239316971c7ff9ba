''' <summary>
''' Dialog that lets the user pick up to four variables from a list and build one filter expression
''' from them in txtcond. Each row takes a variable, one or two comparisons joined by AND or OR,
''' optional opening and closing parentheses, and a join check box linking it to the previous row.
''' Picking a list item enables the next free row's button, which copies the item text into that
''' row's text box; that box's TextChanged handler then enables the rest of the row.
''' getCondExpression validates the rows and writes the expression. OK closes with DialogResult.OK
''' only when condOK ends True, and clicking lblcondexpr runs the same build as a preview.
''' </summary>
Public Class cond_range

    ''' <summary>
    ''' Flipped by each click on list column 1 so that successive clicks alternate between the two
    ''' SortMyListView calls; Load resets it to False.
    ''' </summary>
    Dim sortvname As Boolean
    ' False when getCondExpression stopped at a failed check; OK then keeps the dialog open.
    Dim condOK As Boolean

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        ' Builds and validates the expression first; a failed check has already shown a message
        ' box, so the dialog simply stays open.
        getCondExpression()
        If Not condOK Then Exit Sub
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates the four rows and, if every check passes, writes the combined expression into
    ''' txtcond and sets condOK True. A failed check shows a message and returns with condOK still
    ''' False and txtcond unchanged. Rows are built in order 1 to 4 and appended left to right, so
    ''' the joiners and parentheses the user picks are the only grouping in the result.
    ''' </summary>
    Private Sub getCondExpression()
        Dim nn1 As Integer = 0
        Dim nn2 As Integer = 0
        condOK = False
        ' Counts opening parentheses in the four leading combo boxes: "(" adds 1, "((" adds 2, and
        ' any other text adds 0. The closing combo boxes are counted the same way below.
        If cbxvar1.Text = "(" Then nn1 = nn1 + 1
        If cbxvar1.Text = "((" Then nn1 = nn1 + 2
        If cbxvar2.Text = "(" Then nn1 = nn1 + 1
        If cbxvar2.Text = "((" Then nn1 = nn1 + 2
        If cbxvar3.Text = "(" Then nn1 = nn1 + 1
        If cbxvar3.Text = "((" Then nn1 = nn1 + 2
        If cbxvar4.Text = "(" Then nn1 = nn1 + 1
        If cbxvar4.Text = "((" Then nn1 = nn1 + 2

        If cbxvar1s.Text = ")" Then nn2 = nn2 + 1
        If cbxvar1s.Text = "))" Then nn2 = nn2 + 2
        If cbxvar2s.Text = ")" Then nn2 = nn2 + 1
        If cbxvar2s.Text = "))" Then nn2 = nn2 + 2
        If cbxvar3s.Text = ")" Then nn2 = nn2 + 1
        If cbxvar3s.Text = "))" Then nn2 = nn2 + 2
        If cbxvar4s.Text = ")" Then nn2 = nn2 + 1
        If cbxvar4s.Text = "))" Then nn2 = nn2 + 2

        ' Only the totals are compared, not their positions. Example: cbxvar1 "((" with cbxvar2s
        ' ")" gives 2 against 1 and is rejected; "(" on row 1 with ")" on row 3 gives 1 against 1
        ' and passes.
        If nn1 <> nn2 Then
            MsgBox("""("" should be matched with "")""!")
            Exit Sub
        End If


        ' These three checks force rows to be filled in order: row 4 needs row 3, row 3 needs row
        ' 2, and row 2 needs row 1.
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
        ' Per row: a chosen variable needs a first value, a second value needs a first value, a
        ' first value needs its operator combo, and a second value needs both its connector combo
        ' and its operator combo.
        If txtvar1.Text.Trim > "" And txtc11.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc12.Text.Trim > "" And txtc11.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc11.Text.Trim > "" And cbxc11.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc12.Text.Trim > "" And (cbxc13.Text.Trim = "" Or cbxc12.Text.Trim = "") Then
            MsgBox("Input error!")
            Exit Sub
        End If

        If txtvar2.Text.Trim > "" And txtc21.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc22.Text.Trim > "" And txtc21.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc21.Text.Trim > "" And cbxc21.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc22.Text.Trim > "" And (cbxc23.Text.Trim = "" Or cbxc22.Text.Trim = "") Then
            MsgBox("Input error!")
            Exit Sub
        End If

        If txtvar3.Text.Trim > "" And txtc31.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc32.Text.Trim > "" And txtc31.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc31.Text.Trim > "" And cbxc31.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc32.Text.Trim > "" And (cbxc33.Text.Trim = "" Or cbxc32.Text.Trim = "") Then
            MsgBox("Input error!")
            Exit Sub
        End If

        If txtvar4.Text.Trim > "" And txtc41.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc42.Text.Trim > "" And txtc41.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc41.Text.Trim > "" And cbxc41.Text.Trim = "" Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtc42.Text.Trim > "" And (cbxc43.Text.Trim = "" Or cbxc42.Text.Trim = "") Then
            MsgBox("Input error!")
            Exit Sub
        End If

        ' Each row after the first must say how it joins the expression so far: row 2 uses
        ' chkand1/chkor1, row 3 uses chkand2/chkor2, and row 4 uses chkand3/chkor3.
        If txtvar2.Text.Trim > "" And chkand1.Checked = False And chkor1.Checked = False Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtvar3.Text.Trim > "" And chkand2.Checked = False And chkor2.Checked = False Then
            MsgBox("Input error!")
            Exit Sub
        End If
        If txtvar4.Text.Trim > "" And chkand3.Checked = False And chkor3.Checked = False Then
            MsgBox("Input error!")
            Exit Sub
        End If

        '---------------------
        Dim v1 As String = ""

        Dim vv1 As String = ""
        Dim vv2 As String = ""
        Dim vv3 As String = ""
        Dim vv4 As String = ""

        If txtvar1.Text.Trim > "" Then
            ' The variable name is trimmed and upper-cased, while the operator and value text are
            ' used exactly as typed. Example: variable age, operator ">", value 18 gives AGE>18.
            Dim vvv1 As String = txtvar1.Text.Trim.ToUpper
            vv1 = vvv1 & cbxc11.Text & txtc11.Text
            If txtc12.Text.Trim > "" Then
                ' The connector combo is compared case-insensitively. AND becomes " & " and OR
                ' becomes " | ", and the second comparison repeats the variable name, e.g. AGE>18
                ' & AGE<65.
                If cbxc12.Text.Trim.ToUpper = "AND" Then vv1 = vv1 & " & "
                If cbxc12.Text.Trim.ToUpper = "OR" Then vv1 = vv1 & " | "
                vv1 = vv1 & vvv1 & cbxc13.Text & txtc12.Text
            End If

            ' With chkexcludena checked, rows where the variable is missing fail the test:
            ' (!is.na(AGE) & (AGE>18)). Unchecked, missing rows are kept: (is.na(AGE) | (AGE>18)).
            If chkexcludena.Checked Then
                vv1 = "(!is.na(" & vvv1 & ") & (" & vv1 & "))"

            Else
                vv1 = "(is.na(" & vvv1 & ") | (" & vv1 & "))"
            End If

            ' The user's parentheses go outside the NA wrapper, so they group whole rows rather
            ' than single comparisons.
            vv1 = cbxvar1.Text.Trim & vv1 & cbxvar1s.Text.Trim
            ' Row 1 starts the expression; each later row is appended to v1 with its joiner.
            v1 = vv1

        End If

        If txtvar2.Text.Trim > "" Then
            Dim vvv2 As String = txtvar2.Text.Trim.ToUpper
            vv2 = vvv2 & cbxc21.Text & txtc21.Text
            If txtc22.Text.Trim > "" Then
                If cbxc22.Text.Trim.ToUpper = "AND" Then vv2 = vv2 & " & "
                If cbxc22.Text.Trim.ToUpper = "OR" Then vv2 = vv2 & " | "
                vv2 = vv2 & vvv2 & cbxc23.Text & txtc22.Text
            End If

            If chkexcludena.Checked Then
                vv2 = "(!is.na(" & vvv2 & ") & (" & vv2 & "))"

            Else
                vv2 = "(is.na(" & vvv2 & ") | (" & vv2 & "))"
            End If

            vv2 = cbxvar2.Text.Trim & vv2 & cbxvar2s.Text.Trim

            ' Validation guarantees that one of the two boxes is checked, and the CheckedChanged
            ' handlers keep them from both being checked.
            If chkand1.Checked Then v1 = v1 & " & " & vv2
            If chkor1.Checked Then v1 = v1 & " | " & vv2

        End If

        If txtvar3.Text.Trim > "" Then
            Dim vvv3 As String = txtvar3.Text.Trim.ToUpper
            vv3 = vvv3 & cbxc31.Text & txtc31.Text
            If txtc32.Text.Trim > "" Then
                If cbxc32.Text.Trim.ToUpper = "AND" Then vv3 = vv3 & " & "
                If cbxc32.Text.Trim.ToUpper = "OR" Then vv3 = vv3 & " | "
                vv3 = vv3 & vvv3 & cbxc33.Text & txtc32.Text
            End If

            If chkexcludena.Checked Then
                vv3 = "(!is.na(" & vvv3 & ") & (" & vv3 & "))"

            Else
                vv3 = "(is.na(" & vvv3 & ") | (" & vv3 & "))"
            End If

            vv3 = cbxvar3.Text.Trim & vv3 & cbxvar3s.Text.Trim

            If chkand2.Checked Then v1 = v1 & " & " & vv3
            If chkor2.Checked Then v1 = v1 & " | " & vv3
        End If

        If txtvar4.Text.Trim > "" Then
            Dim vvv4 As String = txtvar4.Text.Trim.ToUpper
            vv4 = vvv4 & cbxc41.Text & txtc41.Text
            If txtc42.Text.Trim > "" Then
                If cbxc42.Text.Trim.ToUpper = "AND" Then vv4 = vv4 & " & "
                If cbxc42.Text.Trim.ToUpper = "OR" Then vv4 = vv4 & " | "
                vv4 = vv4 & vvv4 & cbxc43.Text & txtc42.Text
            End If

            If chkexcludena.Checked Then
                vv4 = "(!is.na(" & vvv4 & ") & (" & vv4 & "))"

            Else
                vv4 = "(is.na(" & vvv4 & ") | (" & vv4 & "))"
            End If

            vv4 = cbxvar4.Text.Trim & vv4 & cbxvar4s.Text.Trim

            If chkand3.Checked Then v1 = v1 & " & " & vv4
            If chkor3.Checked Then v1 = v1 & " | " & vv4
        End If
        ' condOK is set only after txtcond holds the new text, which is what OK_Button_Click
        ' relies on.
        txtcond.Text = v1
        txtcond.Refresh()
        condOK = True

    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        ' Clearing txtcond means the dialog leaves no expression behind when cancelled.
        txtcond.Text = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cond_range_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        lstvars.Items.Clear()

        ' The number of entries to list is nnv, or nv when the current table index is 1.
        Dim nextitem As Integer = My.Forms.a0.nnv
        If MainFrame.curFormObj.thisTableIndex = 1 Then nextitem = My.Forms.a0.nv

        For i = 1 To nextitem
            ' Each non-empty vtxt entry is split on the null character. Field 0 goes into column
            ' 1, which the btnvar buttons copy, and the list item's own text is the index i.
            If Trim(My.Forms.a0.vtxt(i)) > "" Then  ' do not use empty variable any more
                Dim vinf() As String = Split(My.Forms.a0.vtxt(i), vbNullChar)
                Dim items As New ListViewItem(i)
                items.SubItems.Add(vinf(0))
                items.SubItems.Add(vinf(4)) 'label
                items.SubItems.Add(vinf(1)) 'vtype
                lstvars.Items.Add(items)
            End If
        Next

        sortvname = False
        ' When no expression was preset, every row control starts disabled so that a variable must
        ' be picked first; each row's TextChanged handler enables it later. A preset txtcond
        ' leaves the controls as designed.
        If Me.txtcond.Text = "" Then
            Me.cbxc11.Enabled = False
            Me.cbxc12.Enabled = False
            Me.cbxc13.Enabled = False
            Me.txtc11.Enabled = False
            Me.txtc12.Enabled = False
            Me.cbxvar1.Enabled = False
            Me.cbxvar1s.Enabled = False
            Me.chkand1.Enabled = False
            Me.chkor1.Enabled = False

            Me.cbxc21.Enabled = False
            Me.cbxc22.Enabled = False
            Me.cbxc23.Enabled = False
            Me.txtc21.Enabled = False
            Me.txtc22.Enabled = False
            Me.cbxvar2.Enabled = False
            Me.cbxvar2s.Enabled = False
            Me.chkand2.Enabled = False
            Me.chkor2.Enabled = False

            Me.cbxc31.Enabled = False
            Me.cbxc32.Enabled = False
            Me.cbxc33.Enabled = False
            Me.txtc31.Enabled = False
            Me.txtc32.Enabled = False
            Me.cbxvar3.Enabled = False
            Me.cbxvar3s.Enabled = False
            Me.chkand3.Enabled = False
            Me.chkor3.Enabled = False

            Me.cbxc41.Enabled = False
            Me.cbxc42.Enabled = False
            Me.cbxc43.Enabled = False
            Me.txtc41.Enabled = False
            Me.txtc42.Enabled = False
            Me.cbxvar4.Enabled = False
            Me.cbxvar4s.Enabled = False

            Me.txtvar1.Enabled = False
            Me.txtvar2.Enabled = False
            Me.txtvar3.Enabled = False
            Me.txtvar4.Enabled = False

        End If

    End Sub

    Private Sub lstvars_ColumnClick(sender As System.Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles lstvars.ColumnClick
        ' Only column 1 triggers sorting. The first click calls SortMyListView with 1, the next
        ' with 0, and so on alternately.
        If e.Column = 1 Then
            If sortvname = False Then
                SortMyListView(lstvars, 1, False, True, "")
                sortvname = True
            Else
                SortMyListView(lstvars, 0, False, True, "")
                sortvname = False
            End If
        End If
    End Sub

    Private Sub lstvars_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstvars.SelectedIndexChanged
        ' Enables the button of the first free row, checking from row 3 downward: if row 3 is
        ' filled, btnvar4; else if row 2 is filled, btnvar3; and so on. This handler only ever
        ' enables buttons, never disables them.
        If lstvars.SelectedItems.Count > 0 Then
            If Me.txtvar3.Text.Trim > "" Then
                Me.btnvar4.Enabled = True
            Else
                If Me.txtvar2.Text.Trim > "" Then
                    Me.btnvar3.Enabled = True
                Else
                    If Me.txtvar1.Text.Trim > "" Then
                        Me.btnvar2.Enabled = True
                    Else
                        Me.btnvar1.Enabled = True
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub btnvar1_Click(sender As System.Object, e As System.EventArgs) Handles btnvar1.Click
        If lstvars.SelectedItems.Count >= 1 Then
            ' The box may have been disabled by Load. Setting Text then fires txtvar1_TextChanged,
            ' which enables the rest of row 1.
            Me.txtvar1.Enabled = True
            Me.txtvar1.Text = lstvars.SelectedItems(0).SubItems(1).Text
        End If

    End Sub

    Private Sub txtvar1_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtvar1.TextChanged
        ' Row 1's controls follow whether it has a variable. chkand1/chkor1 are included because
        ' they choose how row 2 will join row 1.
        If Me.txtvar1.Text.Trim > "" Then
            Me.cbxc11.Enabled = True
            Me.cbxc12.Enabled = True
            Me.cbxc13.Enabled = True
            Me.txtc11.Enabled = True
            Me.txtc12.Enabled = True
            Me.cbxvar1.Enabled = True
            Me.cbxvar1s.Enabled = True
            Me.chkand1.Enabled = True
            Me.chkor1.Enabled = True
        Else
            Me.cbxc11.Enabled = False
            Me.cbxc12.Enabled = False
            Me.cbxc13.Enabled = False
            Me.txtc11.Enabled = False
            Me.txtc12.Enabled = False
            Me.cbxvar1.Enabled = False
            Me.cbxvar1s.Enabled = False
            Me.chkand1.Enabled = False
            Me.chkor1.Enabled = False
        End If
    End Sub

    Private Sub btnvar2_Click(sender As System.Object, e As System.EventArgs) Handles btnvar2.Click
        If lstvars.SelectedItems.Count >= 1 Then
            Me.txtvar2.Enabled = True
            Me.txtvar2.Text = lstvars.SelectedItems(0).SubItems(1).Text
        End If
    End Sub

    Private Sub txtvar2_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtvar2.TextChanged
        If Me.txtvar2.Text.Trim > "" Then
            Me.cbxc21.Enabled = True
            Me.cbxc22.Enabled = True
            Me.cbxc23.Enabled = True
            Me.txtc21.Enabled = True
            Me.txtc22.Enabled = True
            Me.cbxvar2.Enabled = True
            Me.cbxvar2s.Enabled = True
            Me.chkand2.Enabled = True
            Me.chkor2.Enabled = True
        Else
            Me.cbxc21.Enabled = False
            Me.cbxc22.Enabled = False
            Me.cbxc23.Enabled = False
            Me.txtc21.Enabled = False
            Me.txtc22.Enabled = False
            Me.cbxvar2.Enabled = False
            Me.cbxvar2s.Enabled = False
            Me.chkand2.Enabled = False
            Me.chkor2.Enabled = False
        End If
    End Sub

    Private Sub btnvar3_Click(sender As System.Object, e As System.EventArgs) Handles btnvar3.Click
        If lstvars.SelectedItems.Count >= 1 Then
            Me.txtvar3.Enabled = True
            Me.txtvar3.Text = lstvars.SelectedItems(0).SubItems(1).Text
        End If
    End Sub

    Private Sub txtvar3_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtvar3.TextChanged
        If Me.txtvar3.Text.Trim > "" Then
            Me.cbxc31.Enabled = True
            Me.cbxc32.Enabled = True
            Me.cbxc33.Enabled = True
            Me.txtc31.Enabled = True
            Me.txtc32.Enabled = True
            Me.cbxvar3.Enabled = True
            Me.cbxvar3s.Enabled = True
            Me.chkand3.Enabled = True
            Me.chkor3.Enabled = True
        Else
            Me.cbxc31.Enabled = False
            Me.cbxc32.Enabled = False
            Me.cbxc33.Enabled = False
            Me.txtc31.Enabled = False
            Me.txtc32.Enabled = False
            Me.cbxvar3.Enabled = False
            Me.cbxvar3s.Enabled = False
            Me.chkand3.Enabled = False
            Me.chkor3.Enabled = False
        End If
    End Sub

    Private Sub btnvar4_Click(sender As System.Object, e As System.EventArgs) Handles btnvar4.Click
        If lstvars.SelectedItems.Count >= 1 Then
            Me.txtvar4.Enabled = True
            Me.txtvar4.Text = lstvars.SelectedItems(0).SubItems(1).Text
        End If
    End Sub

    Private Sub txtvar4_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtvar4.TextChanged
        ' Row 4 has no join check boxes of its own, since no row follows it.
        If Me.txtvar4.Text.Trim > "" Then
            Me.cbxc41.Enabled = True
            Me.cbxc42.Enabled = True
            Me.cbxc43.Enabled = True
            Me.txtc41.Enabled = True
            Me.txtc42.Enabled = True
            Me.cbxvar4.Enabled = True
            Me.cbxvar4s.Enabled = True

        Else
            Me.cbxc41.Enabled = False
            Me.cbxc42.Enabled = False
            Me.cbxc43.Enabled = False
            Me.txtc41.Enabled = False
            Me.txtc42.Enabled = False
            Me.cbxvar4.Enabled = False
            Me.cbxvar4s.Enabled = False
        End If
    End Sub

    Private Sub chkand1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkand1.CheckedChanged
        ' Unchecking the partner fires its handler, which does nothing further because that box is
        ' no longer checked, so the pair stays mutually exclusive.
        If chkand1.Checked Then
            chkor1.Checked = False

        End If
        ' Runs on check and uncheck alike, opening the way to pick row 2.
        btnvar2.Enabled = True
    End Sub

    Private Sub chkor1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkor1.CheckedChanged
        If chkor1.Checked Then
            chkand1.Checked = False
        End If
        btnvar2.Enabled = True
    End Sub

    Private Sub chkand2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkand2.CheckedChanged
        If chkand2.Checked Then
            chkor2.Checked = False
        End If
        btnvar3.Enabled = True

        ' On any change of this box while row 2 joins by OR, rows 1–2 are wrapped when neither has
        ' an opening parenthesis. A | B & C thus reads (A | B) & C, and the balance check still
        ' passes with one of each.
        If chkor1.Checked Then
            If cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" Then
                cbxvar1.Text = "("
                cbxvar2s.Text = ")"
            End If
        End If

    End Sub

    Private Sub chkor2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkor2.CheckedChanged
        If chkor2.Checked Then
            chkand2.Checked = False
        End If
        btnvar3.Enabled = True

        ' Mirror of chkand2: when row 2 joins by AND, rows 1–2 are wrapped so that A & B | C reads
        ' (A & B) | C.
        If chkand1.Checked Then
            If cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" Then
                cbxvar1.Text = "("
                cbxvar2s.Text = ")"
            End If
        End If

    End Sub

    Private Sub chkand3_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkand3.CheckedChanged
        If chkand3.Checked Then
            chkor3.Checked = False
        End If
        btnvar4.Enabled = True

        ' When rows 2 and 3 both join by OR and none of rows 1–3 has an opening parenthesis, rows
        ' 1 to 3 are wrapped as (A | B | C) before row 4 is added.
        If chkor1.Checked And chkor2.Checked Then
            If cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" And cbxvar3.Text.Trim = "" Then
                cbxvar1.Text = "("
                cbxvar3s.Text = ")"
            End If
        End If

    End Sub

    Private Sub chkor3_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkor3.CheckedChanged
        If chkor3.Checked Then
            chkand3.Checked = False
        End If
        btnvar4.Enabled = True

        ' Mirror of chkand3: when rows 2 and 3 both join by AND, rows 1 to 3 are wrapped as (A & B
        ' & C) ahead of the OR.
        If chkand1.Checked And chkand2.Checked Then
            If cbxvar1.Text.Trim = "" And cbxvar2.Text.Trim = "" And cbxvar3.Text.Trim = "" Then
                cbxvar1.Text = "("
                cbxvar3s.Text = ")"
            End If
        End If

    End Sub

    Private Sub btnrefresh_Click(sender As System.Object, e As System.EventArgs) Handles btnrefresh.Click
        ' Resets only the expression, the four variable boxes and the parentheses. Clearing each
        ' variable box fires its TextChanged handler, which disables that row. Comparison values,
        ' operator combos and join check boxes keep their current values.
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

    Private Sub lblcondexpr_Click(sender As System.Object, e As System.EventArgs) Handles lblcondexpr.Click
        ' Rebuilds txtcond as a preview without closing the dialog; failed checks show their
        ' message here too.
        getCondExpression()
    End Sub
End Class
