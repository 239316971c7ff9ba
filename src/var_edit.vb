''' <summary>
''' Builds a recoded copy of one or more selected variables as a line of R code. On load, the
''' selected entries of a0.vtxt are read into the parallel arrays vnm, vlbl and vid, and a new name
''' that is not yet in use is proposed. The user then fills in up to three condition/new-value pairs
''' and may add outlier trimming by standard deviations or percentiles. saveDerived turns these into
''' one R assignment string for each selected variable, appends a new a0.vtxt entry that carries the
''' string, and closes the form. The checkbox handlers allow only one method, standard deviation or
''' percentile, for each of the lower and upper bounds.
''' </summary>
Public Class var_edit

    Dim vv As String
    ''' <summary>
    ''' vnm, vlbl and vid are parallel arrays; slots 0 to ntmpv-1 are filled on load, and
    ''' saveDerived reads them in the same order.
    ''' </summary>
    Dim vnm(50) As String ' varable name list 
    Dim vlbl(50) As String ' varable label list 
    Dim ntmpv = 0
    Dim vid(50) As Integer
    Private Sub var_edit_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If Trim(a0.vvidx) = "" Then
            Exit Sub
        End If


        Dim xx() As String
        ' a0.vvidx holds space-separated indexes into a0.vtxt; the arrays below are resized to
        ' hold every selected variable.
        xx = Split(a0.vvidx)
        ntmpv = UBound(xx) + 1
        ReDim vnm(UBound(xx)), vlbl(UBound(xx)), vid(UBound(xx))
        For i As Integer = 0 To UBound(xx)
            Dim vvs() As String
            vvs = Split(a0.vtxt(xx(i)), ChrW(0)) ' get vname, label
            vnm(i) = vvs(0)
            ' Field 4 of the record is kept as the label. Fields 1, 2 and 5 are not stored here;
            ' saveDerived re-reads them through vid.
            vlbl(i) = vvs(4)
            ' The a0.vtxt index is kept so that saveDerived can copy the source record's other
            ' fields into the new entry.
            vid(i) = xx(i)
        Next
        ' With several variables selected, the shown name is the placeholder "*", so the proposal
        ' reads "*.NEW"; saveDerived later swaps the "*" for each original name.
        If ntmpv = 1 Then
            vv = vnm(0)
        Else
            vv = "*"

        End If
        lbloldname.Text = vv

        Dim mynewname As String = vv + ".NEW"
        Dim xcnt As Integer = 0
        ' The counter suffix is appended to the base name each time and does not pile up: if
        ' "AGE.NEW" is taken, "AGE.NEW1" is tried, then "AGE.NEW2", and so on.
        Do While (IsVNameExist(mynewname))
            xcnt = 1 + xcnt
            mynewname = vv + ".NEW" + xcnt.ToString
        Loop
        lblnewname.Text = mynewname

        ' All option boxes start unchecked on each load; the text boxes keep whatever the designer
        ' set.
        chkna1.Checked = False
        chkna2.Checked = False
        chkna3.Checked = False

        chknsd1.Checked = False
        chknsd2.Checked = False
        chknpct1.Checked = False
        chknpct2.Checked = False
        chkoutlier.Checked = False

    End Sub


    Private Sub lblnewname_Click(sender As Object, e As EventArgs) Handles lblnewname.Click
        Dim xxn As Integer = Me.Location.X + Me.Width
        Dim yyn As Double = Me.Location.Y + Int(Me.Height / 2)
        ' The dialog opens just right of the form at its vertical middle. The answer is
        ' upper-cased and trimmed, so Cancel and a blank entry both arrive here as "".
        Dim xvv As String = InputBox("Enter new name ==>", , lblnewname.Text.ToString, xxn, yyn).ToUpper.Trim
        If xvv = "" Then
            Exit Sub
        End If


        xvv = Replace(xvv, "_", ".") ' Just to prevent user not using VALID VARIABLE NAME for R 'dot(.)'

        ' An existing name is refused with a message and the label keeps its previous value. In
        ' the multi-variable case only this typed text is checked, not the per-variable names that
        ' saveDerived builds from it.
        If Not IsVNameExist(xvv) Then
            lblnewname.Text = xvv
        Else
            MsgBox("Variable name exist, please rename it!")
        End If
    End Sub

    ''' <summary>
    ''' A right-click in a condition box passes that box to sltcondition; the other two handlers do
    ''' the same for their own boxes.
    ''' </summary>
    Private Sub txtcond1_mouseRclick(sender As Object, e As MouseEventArgs) Handles txtcond1.MouseUp
        If e.Button = MouseButtons.Right Then
            sltcondition(txtcond1)
        End If
    End Sub

    Private Sub txtcond2_mouseRclick(sender As Object, e As MouseEventArgs) Handles txtcond2.MouseUp
        If e.Button = MouseButtons.Right Then
            sltcondition(txtcond2)
        End If
    End Sub

    Private Sub txtcond3_mouseRclick(sender As Object, e As MouseEventArgs) Handles txtcond3.MouseUp
        If e.Button = MouseButtons.Right Then
            sltcondition(txtcond3)
        End If
    End Sub

    ''' <summary>
    ''' Enter in a non-empty new-value box runs the whole save, the same as pressing the save
    ''' button.
    ''' </summary>
    Private Sub txtnv1_keyEnter(sender As Object, e As KeyEventArgs) Handles txtnv1.KeyUp
        If e.KeyData = Keys.Enter Then
            If Not txtnv1.Text.Trim = "" And Not txtnv1.Text.Trim = "" Then
                saveDerived()
            End If
        End If
    End Sub

    Private Sub txtnv2_keyEnter(sender As Object, e As KeyEventArgs) Handles txtnv2.KeyUp
        If e.KeyData = Keys.Enter Then
            If Not txtnv2.Text.Trim = "" And Not txtnv2.Text.Trim = "" Then
                saveDerived()
            End If
        End If
    End Sub

    Private Sub txtnv3_keyEnter(sender As Object, e As KeyEventArgs) Handles txtnv3.KeyUp
        If e.KeyData = Keys.Enter Then
            If Not txtnv3.Text.Trim = "" And Not txtnv3.Text.Trim = "" Then
                saveDerived()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enter in a non-empty condition box moves focus to the matching value box, so the keyboard
    ''' flow is condition, then value, then save.
    ''' </summary>
    Private Sub txtcond1_keyEnter(sender As Object, e As KeyEventArgs) Handles txtcond1.KeyUp
        If e.KeyData = Keys.Enter Then
            If Not txtcond1.Text.Trim = "" Then
                txtnv1.Focus()
            End If
        End If
    End Sub
    Private Sub txtcond2_keyEnter(sender As Object, e As KeyEventArgs) Handles txtcond2.KeyUp
        If e.KeyData = Keys.Enter Then
            If Not txtcond2.Text.Trim = "" Then
                txtnv2.Focus()
            End If
        End If
    End Sub
    Private Sub txtcond3_keyEnter(sender As Object, e As KeyEventArgs) Handles txtcond3.KeyUp
        If e.KeyData = Keys.Enter Then
            If Not txtcond3.Text.Trim = "" Then
                txtnv3.Focus()
            End If
        End If
    End Sub

    Private Sub btnsave_Click(sender As Object, e As EventArgs) Handles btnsave.Click
        saveDerived()
    End Sub

    Private Function txt2Rexpr(txt As String, naname As String, strcond As String) As String

        txt = UCase(txt.Trim)


        If IsNumeric(txt) Or txt = "NA" Then

            txt2Rexpr = txt
            Exit Function
        End If


        txt = (allsubs.txt2Rformula(txt, True)).trim()

        If txt = "" Then
            txt2Rexpr = ""
            Exit Function
        End If

        naname = Trim(naname)
        strcond = Trim(strcond)

        If naname = "" And strcond = "" Then
            txt2Rexpr = txt
            Exit Function
        End If
        '================================================
        Dim vv As String = "[is.na(" + naname + ") & (" + strcond + ")]"
        If naname = "" Then
            vv = "[(" + strcond + ")]"
        End If

        If strcond = "" Then
            vv = "[is.na(" + naname + ")]"
        End If

        If InStr(txt, vv) <= 0 Then
            txt = "(" + txt + ")" + vv
        End If
        '=================================================
        txt2Rexpr = txt
    End Function


    ''' <summary>
    ''' A typed comparison (">100", "==200", "!=3") follows the variable name. A whole condition
    ''' written by sltcondition ("(AGE>100)", "!is.na(AGE)") is kept as it is, and an empty box
    ''' gives no condition.
    ''' </summary>
    Private Function cond2R(oname As String, cond As String) As String
        ' Only the leading characters are tested. "<=5" becomes "AGE<=5" and "=5" becomes "AGE=5",
        ' while "AGE>1" and "" come back unchanged.
        If cond Like "[<>=]*" Or cond Like "!=*" Then Return oname + cond
        Return cond
    End Function

    Sub saveDerived()

        Dim newvar As String = ""
        Dim condString1 As String = ""
        Dim condString2 As String = ""
        Dim condString3 As String = ""

        ' Each selected variable gets its own new entry. The conditions come from the same boxes
        ' for every variable, but each one refers to that variable's own name.
        For i As Integer = 0 To ntmpv - 1

            Dim oname As String = vnm(i)
            Dim olabel As String = vlbl(i)
            Dim nname As String = lblnewname.Text.Trim.ToUpper
            If ntmpv > 1 Then
                ' oname : original variable name
                '   nname : selected new name start with
                nname = oname + Mid(nname, 2)
            End If
            newvar = nname
            Dim xcnt As Integer = 0

            Do While (IsVNameExist(nname))
                xcnt = 1 + xcnt
                nname = newvar + xcnt.ToString
            Loop
            Dim cond1 As String = txtcond1.Text.Trim
            ' A checked NA box overrides the condition text and selects the rows where the
            ' original variable is missing.
            If chkna1.Checked Then
                condString1 = "is.na(" + oname + ")"
            Else
                ' A typed comparison is put after the variable name, so ">100" becomes "AGE>100".
                condString1 = cond2R(oname, txtcond1.Text.Trim)
            End If


            If chkna2.Checked Then
                condString2 = "is.na(" + oname + ")"
            Else
                condString2 = cond2R(oname, txtcond2.Text.Trim)
            End If


            If chkna3.Checked Then
                condString3 = "is.na(" + oname + ")"
            Else
                condString3 = cond2R(oname, txtcond3.Text.Trim)
            End If

            Dim nvalue1 As String = txtnv1.Text.Trim
            Dim nvalue2 As String = txtnv2.Text.Trim
            Dim nvalue3 As String = txtnv3.Text.Trim

            ' A condition with no new value is discarded, so it adds no assignment to the R code.
            If condString1 > "" And nvalue1 = "" Then
                condString1 = ""
            End If


            If condString2 > "" And nvalue2 = "" Then
                condString2 = ""
            End If


            If condString3 > "" And nvalue3 = "" Then
                condString3 = ""
            End If

            ' Whether this exit is taken depends only on the boxes and not on the variable, so it
            ' happens on the first pass. Nothing is added, and the form stays open.
            If condString1 = "" And condString2 = "" And condString3 = "" And chkoutlier.Checked = False Then

                Exit Sub
            End If

            ' The copy is made first, and each condition then tests the original variable.
            ' Example: "AGE.NEW<- AGE; AGE.NEW[(AGE>100)]<-NA". The pairs run in order 1, 2, 3, so
            ' where two conditions overlap, the later value wins.
            Dim xstr As String = nname + "<- " + oname
            If condString1 > "" Then
                xstr = xstr + "; " + nname + "[(" + condString1 + ")]<-" + nvalue1
            End If
            If condString2 > "" Then
                xstr = xstr + "; " + nname + "[(" + condString2 + ")]<-" + nvalue2
            End If
            If condString3 > "" Then
                xstr = xstr + "; " + nname + "[(" + condString3 + ")]<-" + nvalue3
            End If

            '-----------------------------------------------------------------------------------------------------------------------

            If chkoutlier.Checked = True Then
                If chknsd1.Checked Or chknsd2.Checked Then

                    ' The mean and SD are computed once, on the recoded copy and before either
                    ' cut, so both SD bounds use the same statistics.
                    xstr = xstr + ";tmp.mean<-mean(" + nname + ",na.rm=TRUE); tmp.sd<-sd(" + nname + ",na.rm=TRUE)"
                End If

                If chknsd1.Checked = True Then
                    Dim vsd1 As String = (txtnsd1.Text.Trim)
                    If IsNumeric(vsd1) = False Then
                        ' A non-numeric SD multiplier falls back to 3, and the box is updated to
                        ' show the value that was used.
                        vsd1 = 3
                        txtnsd1.Text = "3"
                    End If

                    ' With AGE.NEW and 3, the code adds "AGE.NEW[(AGE.NEW<tmp.mean-3*tmp.sd &
                    ' !is.na(AGE.NEW))]<-NA"; missing values are left as they are.
                    xstr = xstr + ";" + nname + "[(" + nname + "<tmp.mean-" + vsd1 + "*tmp.sd & !is.na(" + nname + "))]<-NA"
                End If

                If chknsd2.Checked = True Then
                    Dim vsd2 As String = (txtnsd2.Text.Trim)
                    If IsNumeric(vsd2) = False Then
                        vsd2 = 3
                        txtnsd2.Text = "3"
                    End If

                    xstr = xstr + ";" + nname + "[(" + nname + ">tmp.mean+" + vsd2 + "*tmp.sd & !is.na(" + nname + "))]<-NA"

                End If

                If chknpct1.Checked = True Then
                    Dim vpct1 As String = txtnpct1.Text.Trim
                    If IsNumeric(vpct1) = False Then
                        vpct1 = 1
                        txtnpct1.Text = "1"
                    End If

                    ' The percent is turned into a probability written with the invariant culture,
                    ' so R always sees a dot: 2.5 gives "0.025". The default of 1 gives "0.01".
                    vpct1 = (CDbl(vpct1) / 100).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    ' The quantile is taken from the copy as it stands at this point, so any
                    ' lower-SD cut generated earlier in the string has already removed values.
                    xstr = xstr + ";tmp.pctlow<-" + "quantile(" + nname + ",probs=" + vpct1 + ",type=8,na.rm=TRUE)"
                    xstr = xstr + ";" + nname + "[(" + nname + "<tmp.pctlow & !is.na(" + nname + "))]<-NA"

                End If

                If chknpct2.Checked = True Then
                    Dim vpct2 As String = txtnpct2.Text.Trim
                    If IsNumeric(vpct2) = False Then
                        vpct2 = 99
                        txtnpct2.Text = "99"
                    End If

                    ' The default of 99 becomes probs=0.99 for the upper cut.
                    vpct2 = (CDbl(vpct2) / 100).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    xstr = xstr + ";tmp.pctupp<-" + "quantile(" + nname + ",probs=" + vpct2 + ",type=8,na.rm=TRUE)"
                    xstr = xstr + ";" + nname + "[(" + nname + ">tmp.pctupp & !is.na(" + nname + "))]<-NA"
                End If


            End If
            '------------------------------------------------------------------------------------------------------------------------------

            Dim atmp() As String
            atmp = Split(a0.vtxt(vid(i)), ChrW(0)) ' get vname, label
            ' The count is raised before it is used, so the new record goes into the slot just
            ' past the previous last entry.
            a0.nnv = a0.nnv + 1
            ' The new record copies fields 1, 2, 4 and 5 of the source, takes the new name as
            ' field 0 and the generated R code as field 3, and keeps the ChrW(0) separators.
            a0.vtxt(a0.nnv) = nname + ChrW(0) + atmp(1) + ChrW(0) + atmp(2) + ChrW(0) + xstr + ChrW(0) + atmp(4) + ChrW(0) + atmp(5)
            MainFrame.varvw.addNewVariable(a0.nnv, True)
        Next


        ' The form closes only after every selected variable has been added.
        Me.Close()
    End Sub

    Private Sub btncancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turning outlier trimming on with no method chosen enables both SD bounds; turning it off
    ''' clears all four methods.
    ''' </summary>
    Private Sub chkoutlier_CheckedChanged(sender As Object, e As EventArgs) Handles chkoutlier.CheckedChanged
        If chkoutlier.Checked = True Then
            If chknsd1.Checked = False And chknsd2.Checked = False And chknpct1.Checked = False And chknpct2.Checked = False Then
                chknsd1.Checked = True
                chknsd2.Checked = True
            End If

        Else
            chknsd1.Checked = False
            chknsd2.Checked = False
            chknpct1.Checked = False
            chknpct2.Checked = False

        End If

    End Sub

    ''' <summary>
    ''' The lower bound uses either SD or percentile, never both, so checking one clears the other;
    ''' the next three handlers do the same for their pairs.
    ''' </summary>
    Private Sub chknsd1_CheckedChanged(sender As Object, e As EventArgs) Handles chknsd1.CheckedChanged
        If chknsd1.Checked = True Then
            chknpct1.Checked = False
        End If

    End Sub

    Private Sub chknsd2_CheckedChanged(sender As Object, e As EventArgs) Handles chknsd2.CheckedChanged
        If chknsd2.Checked = True Then
            chknpct2.Checked = False
        End If
    End Sub

    Private Sub chknpct1_CheckedChanged(sender As Object, e As EventArgs) Handles chknpct1.CheckedChanged
        If chknpct1.Checked = True Then
            chknsd1.Checked = False
        End If
    End Sub

    Private Sub chknpct2_CheckedChanged(sender As Object, e As EventArgs) Handles chknpct2.CheckedChanged
        If chknpct2.Checked = True Then
            chknsd2.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Checking NA empties the condition box, because saveDerived ignores that box while NA is
    ''' checked.
    ''' </summary>
    Private Sub chkna1_CheckedChanged(sender As Object, e As EventArgs) Handles chkna1.CheckedChanged
        If chkna1.Checked = True Then
            txtcond1.Text = ""
        End If
    End Sub

    Private Sub btnaboutme_Click(sender As Object, e As EventArgs) Handles btnaboutme.Click
        ' The form's designer name is passed as the help key.
        showHelp(Name.ToString.Trim)
    End Sub

    Private Sub chkna2_CheckedChanged(sender As Object, e As EventArgs) Handles chkna2.CheckedChanged
        If chkna2.Checked = True Then
            txtcond2.Text = ""
        End If
    End Sub

    Private Sub chkna3_CheckedChanged(sender As Object, e As EventArgs) Handles chkna3.CheckedChanged
        If chkna3.Checked = True Then
            txtcond3.Text = ""
        End If
    End Sub
End Class
