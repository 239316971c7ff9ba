''' <summary>
''' Walks the user through the rows of MainFrame's variable list, asking for a label for each
''' variable and, for categorical variables, a coding of its values. The answers are written back
''' into the record that a0.vtxt keeps for that variable. Each record is split on null characters
''' into f: f(0) is the name, f(1) the number of codes (0 means continuous), f(2) the tab-separated
''' codes, f(4) the variable label and f(5) the tab-separated code labels. In variable mode (entMode
''' 0) labelVarId fills the form, and in code mode (entMode 1) labelVarCode asks for one code label
''' at a time. Next, Enter and Exit all go through saveinput, which writes the record, appends to
''' the history box and may switch modes; Next or Enter then picks the next code or the next
''' variable row.
''' </summary>
Public Class view_inputlabel
    ''' <summary>
    ''' Coding chosen for the current variable: a preset's text such as "0=No 1=Yes", the free text
    ''' of txtcode, "0" for continuous, or empty when nothing is selected.
    ''' </summary>
    Dim sltcode As String
    Dim vtxt As String
    ''' <summary>
    ''' Record number taken from column 1 of the selected row; it indexes a0.vtxt on every read and
    ''' write.
    ''' </summary>
    Dim varid As String
    ''' <summary>
    ''' Fields of the current record after splitting on vbNullChar; saveinput rejoins them, so any
    ''' change here is what gets stored.
    ''' </summary>
    Dim f() As String
    ''' <summary>
    ''' Codes from f(2) and, in parallel by index, their labels from f(5); vb(i) labels vc(i).
    ''' </summary>
    Dim vc() As String
    Dim vb() As String
    ''' <summary>
    ''' Running history shown in txthistory: each entry is an 80-character line with the name at
    ''' column 1 and the label at column 20, and code lines use columns 5 and 25.
    ''' </summary>
    Dim txthis As String
    ''' <summary>
    ''' Row of the variable list being labelled; it may pass the last row, which Next and Enter
    ''' treat as the signal to close.
    ''' </summary>
    Dim sltvidx As Integer
    ''' <summary>
    ''' 0 while labelling the variable itself, 1 while labelling its codes one by one.
    ''' </summary>
    Dim entMode As Integer
    ''' <summary>
    ''' 1-based position of the code being labelled in code mode; saveinput advances it after each
    ''' code.
    ''' </summary>
    Dim curcodeidx As Integer
    ''' <summary>
    ''' Number of code labels last written for a variable, or 0 when none were.
    ''' </summary>
    Dim nvc As Integer

    Private Sub view_inputlabel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The history starts empty each time the form opens, and curcodeidx 0 lets labelSltVcode
        ' take whatever starting code it is given.
        txthis = ""
        curcodeidx = 0
        ' Opened from the menu, it starts at the first highlighted row of the variable list.
        If MainFrame.varvw.SelectedIndices.Count > 0 Then labelSltVidx(MainFrame.varvw.SelectedIndices(0))
    End Sub


    ''' <summary>
    ''' Loads row vidx in variable mode: it highlights the row, drops MainFrame's code display,
    ''' reads the record number from column 1 and fills the form through labelVarId. A row past the
    ''' end closes the form and returns focus to MainFrame.
    ''' </summary>
    Public Sub labelSltVidx(ByVal vidx As Integer)
        MainFrame.varvw.SelectedItems.Clear()
        MainFrame.varvw.Items.Item(vidx).Selected = True
        MainFrame.varvw.dropVarCCode()
        If vidx < MainFrame.varvw.Items.Count Then
            entMode = 0
            varid = MainFrame.varvw.Items.Item(vidx).SubItems(1).Text.Trim
            sltvidx = vidx
            vtxt = a0.vtxt(CInt(varid.Trim))
            ' A record that is only spaces is not shown, and saveinput will refuse to store to it.
            If vtxt.Trim > "" Then
                labelVarId(vtxt)
            End If
        Else
            Me.Close()
            MainFrame.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enters code mode for row vidx and asks for the label of code codeidx (1-based). curcodeidx
    ''' takes codeidx only while it is still 0, so later calls from Next or Enter keep the position
    ''' saveinput has already advanced.
    ''' </summary>
    Public Sub labelSltVcode(ByVal vidx As Integer, ByVal codeidx As Integer)
        MainFrame.varvw.SelectedItems.Clear()
        MainFrame.varvw.Items.Item(vidx).Selected = True
        MainFrame.varvw.dropVarCCode()
        entMode = 1
        varid = MainFrame.varvw.Items.Item(vidx).SubItems(1).Text.Trim
        sltvidx = vidx
        vtxt = a0.vtxt(CInt(varid.Trim))
        If curcodeidx = 0 Then curcodeidx = codeidx
        labelVarCode(vtxt, codeidx)
    End Sub

    ''' <summary>
    ''' Shows the prompt for one code: cidx 1 picks vc(0) and vb(0), and the box starts with that
    ''' code's current label, so pressing Enter keeps it.
    ''' </summary>
    Public Sub labelVarCode(ByVal vv As String, ByVal cidx As Integer)
        rbn1.Hide()
        rbn2.Hide()
        rbn3.Hide()
        rbn4.Hide()
        rbn5.Hide()
        f = Split(vv, vbNullChar)
        f(0) = f(0).ToUpper
        vc = Split(f(2), vbTab)
        vb = Split(f(5), vbTab)

        lblslt.Hide()
        lblenter.Text = "Enter label for: " & f(0) & " = " & vc(cidx - 1)
        txtinput.Text = vb(cidx - 1)
    End Sub

    ''' <summary>
    ''' Sets up the form to label variable vv; the label box gets its stored label or, failing that,
    ''' its name. When f(1) is above 0 the variable is categorical and radio buttons offer codings;
    ''' when it is 0 but several codes exist, the only offer is to make it categorical; otherwise
    ''' the coding prompt is hidden.
    ''' </summary>
    Public Sub labelVarId(ByVal vv As String)
        rbn1.Hide()
        rbn2.Hide()
        rbn3.Hide()
        rbn4.Hide()
        rbn5.Hide()
        rbn6.Hide()
        txtcode.Hide()

        cmdClear.Hide()
        ' Every choice is cleared first, so no selection carries over from the previous variable.
        rbn1.Checked = False
        rbn2.Checked = False
        rbn3.Checked = False
        rbn4.Checked = False
        rbn5.Checked = False
        rbn6.Checked = False
        sltcode = ""
        Dim j, k, m As Integer
        f = Split(vv, vbNullChar)
        f(0) = f(0).ToUpper
        ' Blank code labels (e.g. a "To search" variable of var_ftransform) are the codes themselves.
        If f(1) > 0 And Trim(f(5)) = "" Then f(5) = f(2)
        vc = Split(f(2), vbTab)
        vb = Split(f(5), vbTab)

        Dim tstr As String
        Dim tstrchkSort As String
        Dim tstr1 As String
        Dim trbn6 As Integer
        ' Categorical: rbn6 with txtcode lets the user type a coding of their own.
        If f(1) > 0 Then
            rbn6.Show()
            txtcode.Show()
            Dim cv() As String
            Dim vlv() As String
            Dim newtstr As String
            cv = Split(f(2), vbTab)
            vlv = Split(f(5), vbTab)
            newtstr = ""
            ' Sorts copies of the codes, swapping labels alongside, so presets match whatever
            ' order the codes are stored in. The comparison is of strings, so "10" sorts before
            ' "2".
            For m = 0 To UBound(cv) - 1
                For j = m + 1 To UBound(cv)
                    If cv(j) < cv(m) Then
                        newtstr = cv(j)
                        cv(j) = cv(m)
                        cv(m) = newtstr
                        newtstr = vlv(j)
                        vlv(j) = vlv(m)
                        vlv(m) = newtstr
                    End If
                Next j
            Next m
            ' tstr becomes the current coding as "code=label" pairs in sorted order: codes 1,0
            ' with labels Yes,No give "0=No 1=Yes". trbn6 is set when any label differs from its
            ' code, meaning the variable already has a coding of its own.
            tstr = Trim(cv(0)) & "=" & Trim(vlv(0))
            trbn6 = 0
            If Trim(vlv(0)) <> Trim(cv(0)) Then
                trbn6 = 1
            End If
            For k = 1 To UBound(cv)
                tstr = tstr & " " & Trim(cv(k)) & "=" & Trim(vlv(k))
                If Trim(vlv(k)) <> Trim(cv(k)) Then
                    trbn6 = 1
                End If
            Next
            ' Sorted codes joined with no separator pick the preset set: codes 1 and 0 give "01",
            ' and codes 3,1,2 give "123". Any other combination offers only the continuous option.
            tstrchkSort = Join(cv, "")
            ' A name or label of SEX or GENDER gets the male/female presets instead of the generic
            ' ones.
            If f(0) = "SEX" Or f(0) = "GENDER" Or f(4).ToUpper = "SEX" Or f(4).ToUpper = "GENDER" Then
                If tstrchkSort = "01" Then
                    rbn1.Text = "0=Male 1=Female"
                    rbn1.Show()
                    rbn2.Text = "0=Female 1=Male"
                    rbn2.Show()
                    rbn3.Text = "Treat as continuous variable"
                    rbn3.Show()
                ElseIf tstrchkSort = "12" Then
                    rbn1.Text = "1=Male 2=Female"
                    rbn1.Show()
                    rbn2.Text = "1=Female 2=Male"
                    rbn2.Show()
                    rbn3.Text = "Treat as continuous variable"
                    rbn3.Show()
                End If
            Else
                If tstrchkSort = "01" Then
                    rbn1.Text = "0=No 1=Yes"
                    rbn1.Show()
                    rbn2.Text = "0=Low 1=High"
                    rbn2.Show()
                    rbn3.Text = "0=Yes 1=No"
                    rbn3.Show()
                    rbn4.Text = "0=High 1=Low"
                    rbn4.Show()
                    rbn5.Text = "Treat as continuous variable"
                    rbn5.Show()
                ElseIf tstrchkSort = "12" Then
                    rbn1.Text = "1=No 2=Yes"
                    rbn1.Show()
                    rbn2.Text = "1=Low 2=High"
                    rbn2.Show()
                    rbn3.Text = "1=Yes 2=No"
                    rbn3.Show()
                    rbn4.Text = "1=High 2=Low"
                    rbn4.Show()
                    rbn5.Text = "Treat as continuous variable"
                    rbn5.Show()
                ElseIf tstrchkSort = "012" Then
                    rbn1.Text = "0=Low 1=Middle 2=High"
                    rbn1.Show()
                    rbn2.Text = "Treat as continuous variable"
                    rbn2.Show()

                ElseIf tstrchkSort = "123" Then
                    rbn1.Text = "1=Low 2=Middle 3=High"
                    rbn1.Show()
                    rbn2.Text = "Treat as continuous variable"
                    rbn2.Show()
                ElseIf tstrchkSort = "0123" Then
                    rbn1.Text = "0=Q1 1=Q2 2=Q3 3=Q4"
                    rbn1.Show()
                    rbn3.Text = "Treat as continuous variable"
                    rbn3.Show()
                ElseIf tstrchkSort = "1234" Then
                    rbn1.Text = "1=Q1 2=Q2 3=Q3 4=Q4"
                    rbn1.Show()
                    rbn2.Text = "Treat as continuous variable"
                    rbn2.Show()
                ElseIf tstrchkSort = "01234" Then
                    rbn1.Text = "0=Q1 1=Q2 2=Q3 3=Q4 4=Q5"
                    rbn1.Show()
                    rbn2.Text = "Treat as continuous variable"
                    rbn2.Show()
                ElseIf tstrchkSort = "12345" Then
                    rbn1.Text = "1=Q1 2=Q2 3=Q3 4=Q4 5=Q5"
                    rbn1.Show()
                    rbn2.Text = "Treat as continuous variable"
                    rbn2.Show()
                Else
                    rbn1.Text = "Treat as continuous variable"
                    rbn1.Show()
                End If
            End If
            cmdClear.Show()
            ' The prompt lists the codes in stored order, not sorted order.
            lblslt.Text = "Select coding for: " & f(0) & " (" & Replace(f(2), vbTab, ",") & ")"
            lblslt.Show()
            tstr1 = ""
            ' A visible preset whose text equals tstr exactly is preselected, so a variable
            ' already coded "0=No 1=Yes" shows that choice checked. Hidden buttons are skipped
            ' because their text may remain from an earlier variable.
            If tstr = rbn1.Text And rbn1.Visible = True Then
                rbn1.Checked = True
                tstr1 = "set default"
            End If

            If tstr = rbn2.Text And rbn2.Visible = True Then
                rbn2.Checked = True
                tstr1 = "set default"
            End If
            If tstr = rbn3.Text And rbn3.Visible = True Then
                rbn3.Checked = True
                tstr1 = "set default"
            End If
            If tstr = rbn4.Text And rbn4.Visible = True Then
                rbn4.Checked = True
                tstr1 = "set default"
            End If
            If tstr = rbn5.Text And rbn5.Visible = True Then
                rbn5.Checked = True
                tstr1 = "set default"
            End If
            ' If no preset matches but labels were set, the existing coding is shown as custom
            ' text in txtcode.
            If tstr1 = "" And trbn6 = 1 Then
                rbn6.Checked = True
                txtcode.Text = tstr
            End If

        ElseIf UBound(vc) > 0 Then
            rbn1.Text = "Treat as categorical variable"
            rbn1.Show()
        Else
            lblslt.Hide()
        End If
        lblenter.Text = "Enter label for: " & f(0)
        If f(4).Trim > "" Then
            txtinput.Text = f(4)
        Else
            txtinput.Text = f(0)
        End If
    End Sub

    ''' <summary>
    ''' Saves, then either asks for the next code of the same variable or moves to the next row
    ''' whose column 1 holds a record number, skipping rows where it is blank. Passing the last row
    ''' closes the form.
    ''' </summary>
    Private Sub cmdnext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdnext.Click
        If sltvidx > MainFrame.varvw.Items.Count - 1 Then
            Me.Close()
            Exit Sub
        End If
        saveinput()

        ' entMode is read after saveinput because saveinput switches it: it becomes 1 when a
        ' categorical variable has no coding chosen, and returns to 0 after its last code.
        If entMode = 1 Then
            labelSltVcode(sltvidx, curcodeidx)
            Exit Sub
        End If
        sltvidx = sltvidx + 1
        If sltvidx > MainFrame.varvw.Items.Count - 1 Then
            Me.Close()
            Exit Sub
        End If
        Dim tvid As String
        tvid = MainFrame.varvw.Items.Item(sltvidx).SubItems(1).Text.Trim
        Do While tvid = ""
            sltvidx = sltvidx + 1
            If sltvidx > MainFrame.varvw.Items.Count - 1 Then
                Me.Close()
                Exit Sub
            End If
            tvid = MainFrame.varvw.Items.Item(sltvidx).SubItems(1).Text.Trim
        Loop
        labelSltVidx(sltvidx)
    End Sub

    ''' <summary>
    ''' Saves the current entry before closing, so Exit keeps what was typed.
    ''' </summary>
    Private Sub cmdexit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdexit.Click
        saveinput()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter in the label box does the same as the Next button, fired on key release.
    ''' </summary>
    Private Sub txtinput_keyEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtinput.KeyUp
        If e.KeyData = Keys.Enter Then
            If sltvidx > MainFrame.varvw.Items.Count - 1 Then
                Me.Close()
                Exit Sub
            End If
            saveinput()

            If entMode = 1 Then
                labelSltVcode(sltvidx, curcodeidx)
                Exit Sub
            End If
            sltvidx = sltvidx + 1
            If sltvidx > MainFrame.varvw.Items.Count - 1 Then
                Me.Close()
                Exit Sub
            End If
            Dim tvid As String
            tvid = MainFrame.varvw.Items.Item(sltvidx).SubItems(1).Text.Trim
            Do While tvid = ""
                sltvidx = sltvidx + 1
                If sltvidx > MainFrame.varvw.Items.Count - 1 Then
                    Me.Close()
                    Exit Sub
                End If
                tvid = MainFrame.varvw.Items.Item(sltvidx).SubItems(1).Text.Trim
            Loop
            labelSltVidx(sltvidx)
        End If
    End Sub

    ''' <summary>
    ''' Stores what the form holds into a0.vtxt(varid) and decides what comes next. In variable mode
    ''' it saves the label and applies the chosen coding; in code mode it saves one code label and
    ''' either advances curcodeidx or returns to variable mode after the last code.
    ''' </summary>
    Public Sub saveinput()
        ' An empty label or a blank stored record saves nothing. In code mode curcodeidx does not
        ' advance, so the same code is shown again.
        If txtinput.Text.Trim = "" Then Exit Sub
        If a0.vtxt(CInt(varid)).Trim = "" Then Exit Sub
        Dim tmp As String
        tmp = Space(80)
        ' Variable mode: the checked visible button decides sltcode, a later button wins if
        ' several are checked, and rbn6 takes the typed text.
        If entMode = 0 Then
            f(4) = txtinput.Text.Trim
            If rbn1.Checked And rbn1.Visible = True Then sltcode = rbn1.Text.Trim
            If rbn2.Checked And rbn2.Visible = True Then sltcode = rbn2.Text.Trim
            If rbn3.Checked And rbn3.Visible = True Then sltcode = rbn3.Text.Trim
            If rbn4.Checked And rbn4.Visible = True Then sltcode = rbn4.Text.Trim
            If rbn5.Checked And rbn5.Visible = True Then sltcode = rbn5.Text.Trim
            If rbn6.Checked And rbn6.Visible = True Then sltcode = txtcode.Text.Trim

            If sltcode = "Treat as continuous variable" Then sltcode = "0"

            ' Continuous variable: checking rbn1, whose only offer here is to treat the variable
            ' as categorical, sets f(1) to the number of codes. For example, three tab-separated
            ' codes give 3, which is also shown in column 4 of the list.
            If f(1) = 0 Then
                If rbn1.Checked = True Then
                    f(1) = UBound(Split(f(2), vbTab)) + 1
                    MainFrame.varvw.Items.Item(sltvidx).SubItems(4).Text = f(1)
                End If
                a0.vtxt(CInt(varid)) = Join(f, vbNullChar)
                Mid(tmp, 1, Len(f(0))) = f(0)
                Mid(tmp, 20, Len(f(4))) = f(4)
                txthis = txthis & vbCrLf & tmp
                txthistory.Text = txthis
                nvc = 0
            Else
                ' Categorical made continuous: f(1) becomes "0", and column 4 of the row found by
                ' name shows 0.
                If sltcode = "0" Then
                    f(1) = "0"
                    a0.vtxt(CInt(varid)) = Join(f, vbNullChar)
                    Mid(tmp, 1, Len(f(0))) = f(0)
                    Mid(tmp, 20, Len(f(4))) = f(4)
                    txthis = txthis & vbCrLf & tmp
                    txthistory.Text = txthis

                    nvc = 0
                    MainFrame.varvw.Items.Item(allsubs.matchVarName2VarvwIndex(f(0))).subitems(4).text = "0"
                ElseIf sltcode > "" Then
                    sltcode = Trim(allsubs.StrmultipleSpace2oneSpace(sltcode))
                    sltcode = sltcode.Replace(" =", "=")
                    sltcode = sltcode.Replace("= ", "=")
                    f = Split(a0.vtxt(CInt(varid)), vbNullChar)
                    f(0) = f(0).ToUpper
                    vc = Split(f(2), vbTab)
                    vb = Split(f(5), vbTab)
                    Dim tmpm(UBound(vc)) As Integer
                    For m As Integer = 0 To UBound(vc)
                        ' Start of each code's "code=" pair within sltcode. The leading space
                        ' stops code 1 from matching inside "11=", a code not found gets 0, and
                        ' matching ignores case.
                        tmpm(m) = InStr(1, " " & sltcode, " " & vc(m).Trim & "=", vbTextCompare)
                    Next m
                    ' For each code, its label ends at the nearest start after its own among all
                    ' codes, or at the end of the string.
                    For m As Integer = 0 To UBound(vc)
                        Dim tmpn As Integer
                        tmpn = Len(sltcode) + 1
                        For n As Integer = 0 To UBound(vc)
                            If tmpm(n) > tmpm(m) And tmpm(n) < tmpn Then
                                tmpn = tmpm(n)
                            End If
                        Next n
                        If tmpm(m) > 0 Then
                            ' Each label runs from its own "code=" to the next pair's start, or to
                            ' the end. Example: "0=No 1=Yes" gives starts 1 and 6, so code 0 reads
                            ' characters 1..5 minus "0=", giving "No " trimmed to "No".
                            ' Code 1 gets "Yes".
                            vb(m) = Trim(Mid(Mid(sltcode, tmpm(m), tmpn - tmpm(m)), Len(vc(m)) + 2))
                        Else
                            ' Codes absent from the coding string keep the code itself as their
                            ' label.
                            vb(m) = vc(m)
                        End If
                        ' f(2) and f(5) are rebuilt from scratch so codes and labels stay aligned
                        ' by index.
                        If m > 0 Then
                            f(2) = f(2) & vbTab & vc(m)
                            f(5) = f(5) & vbTab & vb(m)
                        Else
                            f(2) = vc(m)
                            f(5) = vb(m)
                        End If
                    Next m
                    f(4) = txtinput.Text.Trim
                    a0.vtxt(CInt(varid)) = Join(f, vbNullChar)
                    Mid(tmp, 1, Len(f(0))) = f(0)
                    Mid(tmp, 20, Len(f(4))) = f(4)
                    txthis = txthis & vbCrLf & tmp
                    ' History shows the variable line followed by one line per code, with the code
                    ' at column 5 and the label at column 25.
                    For m As Integer = 0 To UBound(vb)
                        tmp = Space(80)
                        Mid(tmp, 5, Len(vc(m))) = vc(m)
                        Mid(tmp, 25, Len(vb(m))) = vb(m)
                        txthis = txthis & vbCrLf & tmp
                    Next m
                    txthistory.Text = txthis
                    nvc = UBound(vc) + 1

                    MainFrame.varvw.showVarCCode()
                ElseIf f(1) > 0 Then
                    a0.vtxt(CInt(varid)) = Join(f, vbNullChar)
                    Mid(tmp, 1, Len(f(0))) = f(0)
                    Mid(tmp, 20, Len(f(4))) = f(4)
                    txthis = txthis & vbCrLf & tmp
                    txthistory.Text = txthis
                    curcodeidx = 1
                    entMode = 1
                End If
            End If
            ' Column 3 of the row shows the label whenever the row exists.
            If sltvidx <= MainFrame.varvw.Items.Count - 1 Then
                MainFrame.varvw.Items.Item(sltvidx).SubItems(3).Text = f(4)
            End If
        Else
            ' Code mode: only the label at curcodeidx changes, and rejoining vb rewrites all of
            ' f(5).
            vb(curcodeidx - 1) = txtinput.Text.Trim
            f(5) = Join(vb, vbTab)
            a0.vtxt(CInt(varid)) = Join(f, vbNullChar)
            tmp = Space(80)
            Mid(tmp, 5, Len(vc(curcodeidx - 1))) = vc(curcodeidx - 1)
            Mid(tmp, 25, Len(vb(curcodeidx - 1))) = vb(curcodeidx - 1)
            txthis = txthis & vbCrLf & tmp
            txthistory.Text = txthis

            ' f(1) holds the number of codes, so reaching it ends code mode. With f(1)=2, saving
            ' code 2 returns to variable mode and the caller moves on to the next row.
            If curcodeidx = f(1) Then
                entMode = 0
                nvc = UBound(vb) + 1
                MainFrame.varvw.showVarCCode()
            Else
                curcodeidx = curcodeidx + 1
                entMode = 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checking any button unchecks the others, so only one coding is held at a time, and its text
    ''' goes into sltcode with the continuous option stored as "0". rbn2 to rbn5 follow the same
    ''' pattern.
    ''' </summary>
    Private Sub rbn1_CheckedChanged(sender As Object, e As EventArgs) Handles rbn1.CheckedChanged
        If rbn1.Checked = True Then
            rbn2.Checked = False
            rbn3.Checked = False
            rbn4.Checked = False
            rbn5.Checked = False
            rbn6.Checked = False
            sltcode = rbn1.Text.Trim
            If sltcode = "Treat as continuous variable" Then
                sltcode = "0"
            End If
        End If
    End Sub

    Private Sub rbn2_CheckedChanged(sender As Object, e As EventArgs) Handles rbn2.CheckedChanged
        If rbn2.Checked = True Then
            rbn1.Checked = False
            rbn3.Checked = False
            rbn4.Checked = False
            rbn5.Checked = False
            rbn6.Checked = False
            sltcode = rbn2.Text.Trim
            If sltcode = "Treat as continuous variable" Then
                sltcode = "0"
            End If
        End If
    End Sub

    Private Sub rbn3_CheckedChanged(sender As Object, e As EventArgs) Handles rbn3.CheckedChanged
        If rbn3.Checked = True Then
            rbn1.Checked = False
            rbn2.Checked = False
            rbn4.Checked = False
            rbn5.Checked = False
            rbn6.Checked = False
            sltcode = rbn3.Text.Trim
            If sltcode = "Treat as continuous variable" Then
                sltcode = "0"
            End If
        End If
    End Sub

    Private Sub rbn4_CheckedChanged(sender As Object, e As EventArgs) Handles rbn4.CheckedChanged
        If rbn4.Checked = True Then
            rbn1.Checked = False
            rbn2.Checked = False
            rbn3.Checked = False
            rbn5.Checked = False
            rbn6.Checked = False
            sltcode = rbn4.Text.Trim
            If sltcode = "Treat as continuous variable" Then
                sltcode = "0"
            End If
        End If
    End Sub

    Private Sub rbn5_CheckedChanged(sender As Object, e As EventArgs) Handles rbn5.CheckedChanged
        If rbn5.Checked = True Then
            rbn1.Checked = False
            rbn2.Checked = False
            rbn3.Checked = False
            rbn4.Checked = False
            rbn6.Checked = False
            sltcode = rbn5.Text.Trim
            If sltcode = "Treat as continuous variable" Then
                sltcode = "0"
            End If
        End If
    End Sub

    ''' <summary>
    ''' The custom text is read when rbn6 is checked; saveinput reads txtcode again, so later edits
    ''' are kept.
    ''' </summary>
    Private Sub rbn6_CheckedChanged(sender As Object, e As EventArgs) Handles rbn6.CheckedChanged
        If rbn6.Checked = True Then
            rbn1.Checked = False
            rbn2.Checked = False
            rbn3.Checked = False
            rbn4.Checked = False
            rbn5.Checked = False
            sltcode = txtcode.Text.Trim
        End If
    End Sub

    ''' <summary>
    ''' Clearing every choice leaves sltcode empty, so saving a categorical variable then moves to
    ''' labelling its codes one by one.
    ''' </summary>
    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        rbn1.Checked = False
        rbn2.Checked = False
        rbn3.Checked = False
        rbn4.Checked = False
        rbn5.Checked = False
        rbn6.Checked = False
        sltcode = ""
    End Sub

    ''' <summary>
    ''' Quotes, apostrophes and colons become spaces, and tabs are removed; tabs separate code
    ''' labels inside f(5), so a tab in a label would split it in two.
    ''' </summary>
    Private Sub txtinput_TextChanged(sender As Object, e As EventArgs) Handles txtinput.TextChanged
        txtinput.Text = Replace(txtinput.Text.ToString(), """", " ")
        txtinput.Text = Replace(txtinput.Text.ToString(), "'", " ")
        txtinput.Text = Replace(txtinput.Text.ToString(), ":", " ")
        txtinput.Text = Replace(txtinput.Text.ToString(), vbTab, "")
    End Sub

    ''' <summary>
    ''' The help shown is chosen by the form's name.
    ''' </summary>
    Private Sub btnaboutme_Click(sender As Object, e As EventArgs) Handles btnaboutme.Click
        allsubs.showHelp(Me.Name.ToString.Trim)
    End Sub
End Class
