' Turns one or more selected variables into new categorical variables: dichotomies, tertiles,
' quartiles, quintiles, a percentile split, user cut points and linear segments. On load, the
' selected variable indices in a0.vvidx are read into vnm and vlbl, and formload proposes a free
' name for each kind of output. The label controls and the cut-point and segment controls hold the
' current choices until Save. Save then asks the d2var, t3var, q4var, q5var, pctlvar and cutxsvar
' builders for one NUL-separated record per variable and kind. Each record holds the name, the
' level count, the tab-separated codes, an assignment statement, the label and the tab-separated
' code labels. It appends each record to a0.vtxt and registers it with MainFrame.varvw.
Option Explicit On

Public Class var_categorize

    Dim nc As Integer = 0
    ''' <summary>
    ''' Set in var_categorize_Load to the only selected variable's name, or to "*" when several are
    ''' selected, so the proposed names become templates such as "*.D2".
    ''' </summary>
    Dim vv As String    'variable name
    Dim vnm(50) As String 'To hold ">2" variable name
    Dim vlbl(50) As String 'To hold variable label>2 
    ''' <summary>
    ''' Count of selected variables, set on load. The Save loop runs over vnm and vlbl from 0 to
    ''' ntmpv - 1, and any value above 1 switches names to per-variable templates.
    ''' </summary>
    Dim ntmpv = 0   '# of temp variable
    ''' <summary>
    ''' Fills the proposed new-name labels for each output kind. Each name is vv plus a fixed
    ''' suffix, made unique against existing variables by trying letter suffixes from sdic.
    ''' Cut-point names try numeric suffixes instead.
    ''' </summary>
    Public Sub formload()
        Dim vName As String, icnt As Integer = 0
        Dim sdic As String = "ABCDEFGHIJKLMNOPQRST"

        SetDesktopLocation(50, 50)
        If txtpctl.Text.Trim = "" Then
            txtpctl.Text = "90"
        End If
        lbloldvname.Text = vv
        ' Example with vv = "BMI": "BMI.D2" is tried first; if it exists, "BMI.D2A" is tried, then
        ' "BMI.D2B", and so on, taking letter icnt from sdic.
        vName = vv & ".D2" : icnt = 0
        Do While IsVNameExist(vName) : icnt = icnt + 1
            vName = vv & ".D2" & Mid(sdic, icnt, 1)
        Loop
        lblnewnamed2.Text = vName
        vName = vv & ".T3" : icnt = 0
        Do While IsVNameExist(vName) : icnt = icnt + 1
            vName = vv & ".T3" & Mid(sdic, icnt, 1)
        Loop
        lblnewnamet3.Text = vName
        vName = vv & ".Q4" : icnt = 0
        Do While IsVNameExist(vName) : icnt = icnt + 1
            vName = vv & ".Q4" & Mid(sdic, icnt, 1)
        Loop
        lblnewnameq4.Text = vName
        vName = vv & ".Q5" : icnt = 0
        Do While IsVNameExist(vName) : icnt = icnt + 1
            vName = vv & ".Q5" & Mid(sdic, icnt, 1)
        Loop
        lblnewnameq5.Text = vName
        ' The percentile suffix carries the percentile itself, so the default 90 gives names such
        ' as "BMI.P90".
        Dim sp As String = ".P" + txtpctl.Text.Trim
        vName = vv & sp : icnt = 0
        Do While IsVNameExist(vName) : icnt = icnt + 1
            vName = vv & sp & Mid(sdic, icnt, 1)
        Loop
        lblnewnamepctl.Text = vName
        ' Here the suffix is a number rather than a letter: "BMI.CS", then "BMI.CS1", "BMI.CS2".
        vName = vv & ".CS" : icnt = 0
        Do While IsVNameExist(vName) : icnt = icnt + 1
            vName = vv & ".CS" & icnt
        Loop
        lblnewnamecutpoints.Text = vName
        lblstvar.Text = ""

        'Segments
        chksegments.Enabled = False
        lblnewnamesegments.Text = "."
        lblcodesegment1.Text = "."
        lblcodesegment2.Text = "."
        lblcodesegment3.Text = "."

        ' With several variables the labels only show templates like "*.Q4", so renaming is
        ' blocked. btnsave_Click later replaces the "*" with each variable's own name.
        If ntmpv > 1 Then : lblnewnamed2.Enabled = False
            lblnewnamet3.Enabled = False
            lblnewnameq4.Enabled = False
            lblnewnameq5.Enabled = False
            lblnewnamepctl.Enabled = False
            lblnewnamecutpoints.Enabled = False
            lblnewnamesegments.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Lets the user rename the dichotomy output. The dialog opens just right of the form, half-way
    ''' down, prefilled with the current name. The five handlers below repeat the same steps for
    ''' their own label.
    ''' </summary>
    Private Sub lblnewnamed2_Click(sender As Object, e As EventArgs) Handles lblnewnamed2.Click
        Dim xLoc As Integer = Me.Location.X + Me.Width
        Dim yLoc As Double = Me.Location.Y + Int(Me.Height / 2)
        Dim vv As String = InputBox("Enter new name ==>", , lblnewnamed2.Text.ToString, xLoc, yLoc).ToUpper.Trim

        If vv = "" Then : Exit Sub
        Else
            ' Underscores become dots and input is upper-cased, so typing "age_grp" proposes
            ' "AGE.GRP". An empty reply, as from Cancel, leaves the old name in place.
            vv = Replace(vv, "_", ".")
        End If
        ' A name already in use is refused with a message and the label keeps its previous value.
        If IsVNameExist(vv) = False Then
            lblnewnamed2.Text = vv
            Exit Sub
        Else
            MsgBox("Variable name exist, please rename it!") : Exit Sub
        End If
    End Sub

    Private Sub lblnewnamet3_Click(sender As Object, e As EventArgs) Handles lblnewnamet3.Click


        Dim xLoc As Integer = Me.Location.X + Me.Width
        Dim yLoc As Double = Me.Location.Y + Int(Me.Height / 2)
        Dim vv As String = InputBox("Enter new name ==>", , lblnewnamet3.Text.ToString, xLoc, yLoc).ToUpper.Trim

        If vv = "" Then : Exit Sub
        Else
            vv = Replace(vv, "_", ".")
        End If
        If IsVNameExist(vv) = False Then
            lblnewnamet3.Text = vv
            Exit Sub
        Else
            MsgBox("Variable name exist, please rename it!") : Exit Sub
        End If
    End Sub

    Private Sub lblnewnameq4_Click(sender As Object, e As EventArgs) Handles lblnewnameq4.Click

        Dim xLoc As Integer = Me.Location.X + Me.Width
        Dim yLoc As Double = Me.Location.Y + Int(Me.Height / 2)
        Dim vv As String = InputBox("Enter new name ==>", , lblnewnameq4.Text.ToString, xLoc, yLoc).ToUpper.Trim

        If vv = "" Then : Exit Sub
        Else
            vv = Replace(vv, "_", ".")
        End If
        If IsVNameExist(vv) = False Then
            lblnewnameq4.Text = vv
            Exit Sub
        Else
            MsgBox("Variable name exist, please rename it!") : Exit Sub
        End If
    End Sub

    Private Sub lblnewnameq5_Click(sender As Object, e As EventArgs) Handles lblnewnameq5.Click

        Dim xLoc As Integer = Me.Location.X + Me.Width
        Dim yLoc As Double = Me.Location.Y + Int(Me.Height / 2)
        Dim vv As String = InputBox("Enter new name ==>", , lblnewnameq5.Text.ToString, xLoc, yLoc).ToUpper.Trim

        If vv = "" Then : Exit Sub
        Else
            vv = Replace(vv, "_", ".")
        End If
        If IsVNameExist(vv) = False Then
            lblnewnameq5.Text = vv
            Exit Sub
        Else
            MsgBox("Variable name exist, please rename it!") : Exit Sub
        End If
    End Sub

    Private Sub lblnewnamepctl_Click(sender As Object, e As EventArgs) Handles lblnewnamepctl.Click

        Dim xLoc As Integer = Me.Location.X + Me.Width
        Dim yLoc As Double = Me.Location.Y + Int(Me.Height / 2)
        Dim vv As String = InputBox("Enter new name ==>", , lblnewnamepctl.Text.ToString, xLoc, yLoc).ToUpper.Trim

        If vv = "" Then : Exit Sub
        Else
            vv = Replace(vv, "_", ".")
        End If
        If IsVNameExist(vv) = False Then
            lblnewnamepctl.Text = vv
            Exit Sub
        Else
            MsgBox("Variable name exist, please rename it!") : Exit Sub
        End If
    End Sub

    Private Sub lblnewnamecutpoints_Click(sender As Object, e As EventArgs) Handles lblnewnamecutpoints.Click

        Dim xLoc As Integer = Me.Location.X + Me.Width
        Dim yLoc As Double = Me.Location.Y + Int(Me.Height / 2)
        Dim vv As String = InputBox("Enter new name ==>", , lblnewnamecutpoints.Text.ToString, xLoc, yLoc).ToUpper.Trim

        If vv = "" Then : Exit Sub
        Else
            vv = Replace(vv, "_", ".")
        End If
        If IsVNameExist(vv) = False Then
            lblnewnamecutpoints.Text = vv
            Exit Sub
        Else
            MsgBox("Variable name exist, please rename it!") : Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Builds the record for a two-level rank split of ovname. With a grouping variable in stvar,
    ''' ranking is done within groups. Example: d2var("BMI.D2", "", "BMI", "Body mass") gives the
    ''' statement "BMI.D2&lt;- rankvar(BMI,2)", and with stvar "SEX" it gives "BMI.D2&lt;-
    ''' rankbygroup(BMI,SEX,2)".
    ''' </summary>
    Function d2var(nvname As String, stvar As String, ovname As String, ovlbl As String) As String
        Dim rs As String = ""
        Dim stmtline1 As String = ""

        If Trim(stvar) > "" Then
            stmtline1 = nvname & "<- rankbygroup(" + ovname + "," + stvar + "," + "2" + ")"
        Else
            stmtline1 = nvname & "<- rankvar(" & ovname & ",2)"
        End If
        ' Field order: name, level count "2", codes "0<tab>1", statement, label, and then (next
        ' line) one label per code in the same order as the codes.
        rs = nvname & Chr(0) & "2" & Chr(0) & "0" & vbTab & "1" & Chr(0) & stmtline1
        rs = rs & Chr(0) & ovlbl & " dichotomous" & Chr(0) & "Low" & vbTab & "High"
        d2var = rs

    End Function

    ''' <summary>
    ''' Same record layout as d2var, with three levels coded 0 to 2 and labelled Low, Middle, High.
    ''' </summary>
    Function t3var(nvname As String, stvar As String, ovname As String, ovlbl As String) As String
        Dim rs As String = ""
        Dim stmtline1 As String = ""

        If Trim(stvar) > "" Then
            stmtline1 = nvname & "<- rankbygroup(" + ovname + "," + stvar + "," + "3" + ")"
        Else
            stmtline1 = nvname & "<- rankvar(" & ovname & ",3)"
        End If
        rs = nvname & Chr(0) & "3" & Chr(0) & "0" & vbTab & "1" & vbTab & "2" & Chr(0) & stmtline1
        rs = rs & Chr(0) & ovlbl & " tertiles" & Chr(0) & "Low" & vbTab & "Middle" & vbTab & "High"
        t3var = rs

    End Function

    ''' <summary>
    ''' Same layout with four levels coded 0 to 3 and labelled Q1 to Q4. q5var below does five
    ''' levels the same way.
    ''' </summary>
    Function q4var(nvname As String, stvar As String, ovname As String, ovlbl As String) As String
        Dim rs As String = ""
        Dim stmtline1 As String = ""

        If Trim(stvar) > "" Then
            stmtline1 = nvname & "<- rankbygroup(" + ovname + "," + stvar + "," + "4" + ")"
        Else
            stmtline1 = nvname & "<- rankvar(" & ovname & ",4)"
        End If
        rs = nvname & Chr(0) & "4" & Chr(0) & "0" & vbTab & "1" & vbTab & "2" & vbTab & "3" & Chr(0) & stmtline1
        rs = rs & Chr(0) & ovlbl & " quartiles" & Chr(0) & "Q1" & vbTab & "Q2" & vbTab & "Q3" & vbTab & "Q4"
        q4var = rs
    End Function

    Function q5var(nvname As String, stvar As String, ovname As String, ovlbl As String) As String
        Dim rs As String = ""
        Dim stmtline1 As String = ""

        If Trim(stvar) > "" Then
            stmtline1 = nvname & "<- rankbygroup(" + ovname + "," + stvar + "," + "5" + ")"
        Else
            stmtline1 = nvname & "<- rankvar(" & ovname & ",5)"
        End If
        rs = nvname & Chr(0) & "5" & Chr(0) & "0" & vbTab & "1" & vbTab & "2" & vbTab & "3" & vbTab & "4" & Chr(0) & stmtline1
        rs = rs & Chr(0) & ovlbl & " quintiles" & Chr(0) & "Q1" & vbTab & "Q2" & vbTab & "Q3" & vbTab & "Q4" & vbTab & "Q5"
        q5var = rs
    End Function

    ''' <summary>
    ''' Builds a two-level record splitting ovname at a percentile. The percentile may be computed
    ''' on a reference subset given by refcond. It reads the percentage from txtpctl and the
    ''' comparison from cbxpctl's selected index.
    ''' </summary>
    Function pctlvar(nvname As String, refcond As String, ovname As String, ovlbl As String) As String
        Dim rs As String
        Dim stmtline1 As String
        Dim apply2ref As String, pvalue As Double, direction As Integer

        ' With refcond "SEX==1" the reference data becomes "BMI[(SEX==1)]"; with no condition the
        ' whole variable is used.
        If Trim(refcond) > "" Then
            apply2ref = ovname & "[(" + refcond + ")]"
        Else
            apply2ref = ovname
        End If
        ' The box holds a percentage, so "90" becomes 0.9. Invariant culture keeps the decimal
        ' point a dot in the statement whatever the machine's locale is.
        pvalue = CDbl(txtpctl.Text.Trim) / 100
        direction = cbxpctl.SelectedIndex
        ' Example: "BMI.P90<- groupvarbypctl(BMI,BMI,0.9,3)" for index 3, whose labels below read
        ' ">= 90 percentile".
        stmtline1 = nvname & "<- groupvarbypctl(" + ovname + "," + apply2ref + "," + Convert.ToString(pvalue, Globalization.CultureInfo.InvariantCulture) + "," + CStr(direction) + ")"
        rs = nvname & Chr(0) & "2" & Chr(0) & "0" & vbTab & "1"
        rs = rs + Chr(0) & stmtline1
        rs = rs + Chr(0) + ovlbl & " dichotomized" & Chr(0)
        ' Code 1 is the chosen comparison (Yes), code 0 the other side.
        If direction = 3 Then
            rs = rs & ">= " & txtpctl.Text & " percentile" + vbTab + "< " & txtpctl.Text & " percentile"
        ElseIf direction = 2 Then
            rs = rs & "> " & txtpctl.Text & " percentile" + vbTab + "<= " & txtpctl.Text & " percentile"
        ElseIf direction = 0 Then
            rs = rs & "< " & txtpctl.Text & " percentile" + vbTab + ">= " & txtpctl.Text & " percentile"
        ElseIf direction = 1 Then
            rs = rs & "<= " & txtpctl.Text & " percentile" + vbTab + "> " & txtpctl.Text & " percentile"
        End If
        pctlvar = rs
    End Function

    ''' <summary>
    ''' Builds a multi-level record from user cut points. txtformula is "operator:cut1,cut2,...".
    ''' The new value counts how many comparisons hold, so it runs from 0 to the number of cut
    ''' points.
    ''' </summary>
    Function cutxsvar(nvname As String, stvar As String, ovname As String, ovlbl As String, txtformula As String) As String
        Dim rs As String
        Dim stmtline1 As String
        ' Example: ">=:140,160,200" gives astr(0) = ">=" and three cut points, so UBound is 2 and
        ' newlevel is 4.
        Dim astr() As String = Split(txtformula, ":"), vntolist() As String = Split(astr(1), ",")
        Dim newlevel As Integer = UBound(vntolist) + 2
        Const sp = vbTab

        stmtline1 = nvname + "<- 0"
        ' For that example the statement becomes "X<-
        ' 0+(BMI>=140)+(BMI>=160)+(BMI>=200);X[is.na(BMI)]<-NA". A value of 170 therefore gets
        ' code 2, and missing values stay missing.
        For i = 0 To UBound(vntolist)
            stmtline1 = stmtline1 + "+(" + ovname + astr(0) + vntolist(i) + ")"
        Next
        stmtline1 = stmtline1 & ";" + nvname + "[is.na(" + ovname + ")]<-NA"
        rs = nvname & Chr(0) & newlevel & Chr(0) & "0" & sp & "1"
        For i = 2 To UBound(vntolist) + 1
            rs = rs & sp & CStr(i)
        Next
        rs = rs + Chr(0) + stmtline1
        rs = rs + Chr(0) & ovlbl & " categories"
        ' The code labels come from getcutpoinstscode, which reads the same text box and returns
        ' the tab-separated labels, such as "<140<tab>>=140, <160<tab>...".
        rs = rs + Chr(0) + getcutpoinstscode()
        cutxsvar = rs
    End Function

    ''' <summary>
    ''' Creates every checked output for every selected variable, appending each record to a0.vtxt
    ''' and registering it by its new index. The form closes when all are done.
    ''' </summary>
    Private Sub btnsave_Click(sender As Object, e As EventArgs) Handles btnsave.Click
        Dim oName As String, nName As String, oLbl As String, icnt As Integer
        ' Only the text before the first colon is used as the grouping variable, so "SEX: Gender"
        ' gives "SEX". An empty label gives no grouping.
        Dim stvar As String = Split(lblstvar.Text.ToString.Trim.ToUpper, ":")(0)
        Dim origname As String = ""

        'createnewvariables
        For i = 0 To ntmpv - 1
            oName = vnm(i) : oLbl = vlbl(i)
            If chkd2.Checked = True Then
                nName = lblnewnamed2.Text.ToString.ToLower.ToUpper
                ' With several variables the label holds "*.D2", and dropping its first character
                ' joins the suffix to this variable's name, so "AGE" gives "AGE.D2".
                If ntmpv > 1 Then
                    nName = oName + Mid(nName, 2)
                End If
                origname = nName
                icnt = 0
                ' Uniqueness is checked again here because names can be taken by earlier saves in
                ' this same loop. Numeric suffixes are appended: "AGE.D2", then "AGE.D21",
                ' "AGE.D22".
                Do While IsVNameExist(nName)
                    icnt = icnt + 1 : nName = origname + CStr(icnt)
                Loop
                ' a0.nnv is raised first so the record lands in the next free slot, and that same
                ' index is passed to addNewVariable.
                a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = d2var(nName, stvar, oName, oLbl)
                MainFrame.varvw.addNewVariable(a0.nnv, True)

            End If
            If chkt3.Checked = True Then
                nName = lblnewnamet3.Text.ToString.ToUpper
                If ntmpv > 1 Then
                    nName = oName + Mid(nName, 2)
                End If
                origname = nName
                icnt = 0
                Do While IsVNameExist(nName)
                    icnt = icnt + 1 : nName = origname + CStr(icnt)
                Loop
                a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = t3var(nName, stvar, oName, oLbl)
                MainFrame.varvw.addNewVariable(a0.nnv, True)

            End If
            If chkq4.Checked = True Then
                nName = lblnewnameq4.Text.ToString.ToUpper
                If ntmpv > 1 Then
                    nName = oName + Mid(nName, 2)
                End If
                origname = nName
                icnt = 0
                Do While IsVNameExist(nName)
                    icnt = icnt + 1 : nName = origname + CStr(icnt)
                Loop
                a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = q4var(nName, stvar, oName, oLbl)
                MainFrame.varvw.addNewVariable(a0.nnv, True)
            End If
            If chkq5.Checked = True Then
                nName = lblnewnameq5.Text.ToString.ToUpper
                If ntmpv > 1 Then
                    nName = oName + Mid(nName, 2)
                End If
                origname = nName
                icnt = 0
                Do While IsVNameExist(nName)
                    icnt = icnt + 1 : nName = origname + CStr(icnt)
                Loop
                a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = q5var(nName, stvar, oName, oLbl)
                MainFrame.varvw.addNewVariable(a0.nnv, True)
            End If
            If chkpctl.Checked = True Then
                nName = lblnewnamepctl.Text.ToString.ToUpper
                If ntmpv > 1 Then
                    nName = oName + Mid(nName, 2)
                End If
                origname = nName
                icnt = 0
                Do While IsVNameExist(nName)
                    icnt = icnt + 1 : nName = origname + CStr(icnt)
                Loop
                Dim tmp As String = txtrefpopulation.Text.Trim
                a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = pctlvar(nName, tmp, oName, oLbl)
                MainFrame.varvw.addNewVariable(a0.nnv, True)
            End If
            If chkcutpoints.Checked = True Then
                ' Called to sort and tidy the cut points before they are read. It may clear the
                ' box if any entry is not numeric.
                getcutpoinstscode()
                If txtcutpoints.Text.Trim > "" Then
                    nName = lblnewnamecutpoints.Text.ToString.ToUpper
                    If ntmpv > 1 Then
                        nName = oName + Mid(nName, 2)
                    End If
                    origname = nName
                    icnt = 0
                    Do While IsVNameExist(nName)
                        icnt = icnt + 1 : nName = origname + CStr(icnt)
                    Loop
                    origname = cbxcutpoints.Text.Trim + ":" + txtcutpoints.Text.Trim
                    a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = cutxsvar(nName, stvar, oName, oLbl, origname)
                    MainFrame.varvw.addNewVariable(a0.nnv, True)
                Else
                    ' Unchecking raises chkcutpoints_CheckedChanged, which also unchecks and
                    ' disables segments. Neither cut points nor segments are then built for this
                    ' or any later variable.
                    chkcutpoints.Checked = False
                End If

            End If
            If chksegments.Checked Then
                ' Rebuilds the segment formulas for this variable, using as the prefix the
                ' cut-point name just chosen in this iteration. The labels then hold this
                ' variable's names and statements.
                segmentcodes(oName, nName)
                Dim segline1 As String = lblcodesegment1.Text, segline2 As String = lblcodesegment2.Text, segline3 As String = lblcodesegment3.Text
                ' The names label holds "N.SEG1; N.SEG2" or three names, split here on ";" and
                ' trimmed.
                Dim arr As String() = Split(lblnewnamesegments.Text.Trim, ";")
                nName = Trim(arr(0))
                ' Segment records carry "0" in both the level-count and codes fields and a blank
                ' code-label field, since segments are continuous values rather than categories.
                segline1 = nName + Chr(0) + "0" & Chr(0) + "0" + Chr(0) + segline1 + Chr(0) + oLbl & " segment 1" + Chr(0) + " "
                a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = segline1
                MainFrame.varvw.addNewVariable(a0.nnv, True)
                nName = Trim(arr(1))
                segline2 = nName + Chr(0) + "0" & Chr(0) + "0" + Chr(0) + segline2 + Chr(0) + oLbl & " segment 2" + Chr(0) + " "
                a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = segline2
                MainFrame.varvw.addNewVariable(a0.nnv, True)
                If UBound(arr) > 1 Then
                    nName = Trim(arr(2))
                    segline3 = nName + Chr(0) + "0" & Chr(0) + "0" + Chr(0) + segline3 + Chr(0) + oLbl & " segment 3" + Chr(0) + " "
                    a0.nnv = a0.nnv + 1 : a0.vtxt(a0.nnv) = segline3
                    MainFrame.varvw.addNewVariable(a0.nnv, True)
                End If
            End If

        Next i
        Me.Close()
    End Sub

    Private Sub btnexit_Click(sender As Object, e As EventArgs) Handles btnexit.Click
        Me.Close()
    End Sub

    Private Sub lblst_Click(sender As Object, e As EventArgs) Handles lblst.Click
        Dim res As String
        ' Whatever is typed replaces the grouping variable label, upper-cased. btnsave_Click keeps
        ' only the part before any colon.
        res = InputBox("Please type a categorical variable name ==>", "Categorize variable")
        lblstvar.Text = res.ToUpper.Trim
    End Sub

    ''' <summary>
    ''' a0.vvidx holds the selected variable indices separated by spaces. Nothing is set up when it
    ''' is empty.
    ''' </summary>
    Private Sub var_categorize_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call addVar2Cbx(lblstvar, 1, False)
        Dim varray() As String, i As Integer

        If Trim(a0.vvidx) <> "" Then
            varray = Split(a0.vvidx, " ")

            ' vnm and vlbl are sized to hold every selected variable.
            ntmpv = UBound(varray) + 1
            ReDim vnm(UBound(varray)), vlbl(UBound(varray))
            For i = 0 To UBound(varray)
                ' Each stored record is NUL-separated: field 0 is the variable name and field 4
                ' its label, the same positions the builders above write.
                Dim linebuf() As String = Split(a0.vtxt(varray(i)), Chr(0))
                vnm(i) = linebuf(0)
                vlbl(i) = linebuf(4)
            Next i

            ' Only a single selection gives real default names. Several give "*" templates that
            ' Save expands per variable.
            If ntmpv = 1 Then : vv = vnm(0)
            Else : vv = "*"
            End If
            formload()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the percentile box numeric by clearing anything else, and refreshes the proposed name
    ''' to the old name plus ".P" and the number.
    ''' </summary>
    Private Sub txtpctl_TextChanged(sender As Object, e As EventArgs) Handles txtpctl.TextChanged
        Dim tmp As String = txtpctl.Text.ToString.Trim
        If Not IsNumeric(tmp) Then
            txtpctl.Text = ""
            Exit Sub
        End If
        lblnewnamepctl.Text = lbloldvname.Text.ToString.Trim + ".P" + tmp
        ' Picks a default side from the percentile: 90 suggests ">" (values above it), while 50 or
        ' lower suggests "<".
        If CDbl(tmp) > 50 Then : cbxpctl.Text = ">"
        Else : cbxpctl.Text = "<"
        End If
    End Sub

    ''' <summary>
    ''' A right-click, a double-click on the box, or a double-click on its caption all open the same
    ''' condition picker for the reference population.
    ''' </summary>
    Private Sub txtrefpopulation_mouseRclick(sender As Object, e As MouseEventArgs) Handles txtrefpopulation.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then sltcondition(txtrefpopulation)
    End Sub

    Private Sub txtrefpopulation_dClick(sender As Object, e As EventArgs) Handles txtrefpopulation.DoubleClick
        sltcondition(txtrefpopulation)
    End Sub

    Private Sub lblrefcond_dClick(sender As Object, e As EventArgs) Handles lblrefcond.DoubleClick
        sltcondition(txtrefpopulation)
    End Sub

    Private Sub btnaboutme_Click(sender As Object, e As EventArgs) Handles btnaboutme.Click
        Call showHelp(Me.Name.ToString.Trim)
    End Sub

    ''' <summary>
    ''' Changing the operator re-sorts the cut points and refreshes the code preview, since both
    ''' depend on the direction.
    ''' </summary>
    Private Sub cbxcutpoints_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxcutpoints.SelectedIndexChanged
        getcutpoinstscode()
    End Sub

    ''' <summary>
    ''' Normalises the cut-point text: spaces are removed and repeated commas collapsed, so "140,
    ''' ,,160" becomes "140,160". A non-numeric entry clears the box after a message.
    ''' </summary>
    Private Sub chkcutpointsorder()
        Dim vl As String = txtcutpoints.Text.Trim

        If vl <> "" Then
            vl = vl.Replace(" ", "")
            Dim vlen As Integer = Len(vl)

            ' Repeats until the length stops changing, so runs of any length shrink to one comma.
            Do
                vlen = Len(vl)
                vl = vl.Replace(",,", ",")
            Loop Until Len(vl) = vlen
            Dim arr As String() = Split(vl, ","), i As Integer
            For i = 0 To UBound(arr)
                If Not IsNumeric(arr(i)) Then
                    MsgBox("Cut points must be numeric!") : txtcutpoints.Text = "" : Exit Sub
                End If
            Next i

            ' getcutpoinstscode reads the array as rising for ">" and ">=" and falling for "<" and
            ' "<=". SortArray is called with True only for the first two.
            Dim drcn As String = cbxcutpoints.Text.Trim
            If drcn = ">=" Or drcn = ">" Then
                SortArray(arr, True)
            Else
                SortArray(arr, False)
            End If
            txtcutpoints.Text = Join(arr, ",")
        End If

    End Sub

    ''' <summary>
    ''' Shows a code-by-code preview and returns the tab-separated code labels used by cutxsvar.
    ''' With no cut points it shows an example text and returns an empty string.
    ''' </summary>
    Private Function getcutpoinstscode() As String
        chkcutpointsorder()
        Dim rs As String = ""
        Dim vl As String = txtcutpoints.Text.Trim

        If vl = "" Then : lblcodecutpoints.Text = "Code  0: <140;  1: >=140, <160;  2: >=160, <200;  3: >=200" : Return ""
        Else
            Dim arr As String() = Split(vl, ",")
            Dim drcn As String = cbxcutpoints.Text.Trim, odrcn As String = ""
            ' For ">" with "140,160" the labels are "<=140", ">140, <=160", ">160", matching codes
            ' 0, 1 and 2.
            If drcn = ">" Then
                odrcn = "<=" & arr(0)
                For i = 0 To UBound(arr) - 1
                    odrcn = odrcn + vbTab + ">" + arr(i) + ", <=" + arr(i + 1)
                Next
                odrcn = odrcn + vbTab + ">" + arr(UBound(arr))
            End If
            If drcn = ">=" Then
                odrcn = "<" & arr(0)
                For i = 0 To UBound(arr) - 1
                    odrcn = odrcn + vbTab + ">=" + arr(i) + ", <" + arr(i + 1)
                Next
                odrcn = odrcn + vbTab + ">=" & arr(UBound(arr))
            End If
            ' For "<" the cut points fall, so "200,160" gives ">=200", ">=160, <200", "<160". A
            ' value of 180 passes only "<200", giving code 1.
            If drcn = "<" Then
                odrcn = ">=" & arr(0)
                For i = 0 To UBound(arr) - 1
                    odrcn = odrcn + vbTab + ">=" + arr(i + 1) + ", <" + arr(i)
                Next
                odrcn = odrcn + vbTab + "<" & arr(UBound(arr))
            End If
            If drcn = "<=" Then
                odrcn = ">" & arr(0)
                For i = 0 To UBound(arr) - 1
                    odrcn = odrcn + vbTab + ">" + arr(i + 1) + ", <=" + arr(i)
                Next
                odrcn = odrcn + vbTab + "<=" & arr(UBound(arr))
            End If
            ' The preview numbers the labels from 0, for example "Code 0: <140; 1: >=140, <160; 2:
            ' >=160".
            Dim sarr() As String = Split(odrcn, vbTab) : Dim scd As String
            scd = "Code 0: " + sarr(0)
            For i = 1 To UBound(sarr)
                scd = scd + "; " + CStr(i) + ": " + sarr(i)
            Next
            lblcodecutpoints.Text = scd

            Return odrcn
        End If

    End Function

    Private Sub lblcodecutpoints_Click(sender As Object, e As EventArgs) Handles lblcodecutpoints.Click
        getcutpoinstscode()
    End Sub

    ''' <summary>
    ''' Segments are only offered while cut points are checked; unchecking cut points also clears
    ''' any segment choice.
    ''' </summary>
    Private Sub chkcutpoints_CheckedChanged(sender As Object, e As EventArgs) Handles chkcutpoints.CheckedChanged
        If chkcutpoints.Checked Then
            chksegments.Enabled = True
        Else
            chksegments.Checked = False
            chksegments.Enabled = False
        End If

        If chkcutpoints.Checked Then
            Dim newnamecutpoint As String = lblnewnamecutpoints.Text.Trim.ToUpper, ic As Integer = 0
            ' Suffixes are appended to the growing name, so "BMI.CS" becomes "BMI.CS1", and if
            ' that exists "BMI.CS12".
            Do While IsVNameExist(newnamecutpoint)
                ic = ic + 1 : newnamecutpoint = newnamecutpoint & CStr(ic)
            Loop
            lblnewnamecutpoints.Text = newnamecutpoint
        End If
    End Sub

    ''' <summary>
    ''' Previews the segments for the displayed variable under the current cut-point name.
    ''' </summary>
    Private Sub chksegments_CheckedChanged(sender As Object, e As EventArgs) Handles chksegments.CheckedChanged
        segmentcodes(lbloldvname.Text.ToString.Trim.ToUpper, lblnewnamecutpoints.Text.Trim.ToUpper)
    End Sub

    ''' <summary>
    ''' Segment names and formulas of variable validname cut into origname. Save builds them again
    ''' for each variable from the sorted cut points.
    ''' </summary>
    Private Sub segmentcodes(validname As String, origname As String)
        If chksegments.Checked Then
            ' UBound is one less than the number of cut points: 0 means one cut point and two
            ' segments, 1 means two cut points and three segments.
            Dim tmp As String() = Split(txtcutpoints.Text.Trim, ",")
            Dim numCutPoints As Integer = UBound(tmp)
            ' Three or more cut points are not segmented. Unchecking re-enters this method through
            ' the CheckedChanged event, which resets the labels to ".".
            If numCutPoints > 1 Then
                chksegments.Checked = False : Exit Sub
            End If
            Dim newname As String = origname & ".SEG1; " & origname & ".SEG2"
            If numCutPoints = 1 Then
                newname = newname + "; " + origname & ".SEG3"
            End If

            Dim op As String = cbxcutpoints.Text.Trim, seg1cod As String = "", seg2cod As String = ""
            Dim seg3cod As String = ""
            ' seg1cond is the opposite of the chosen operator, so the first segment covers the
            ' side below (for ">" or ">=") or above (for "<" or "<=") the first cut point.
            Dim seg1cond As String = ""
            If op = ">" Then : seg1cond = "<=" : End If
            If op = ">=" Then : seg1cond = "<" : End If
            If op = "<" Then : seg1cond = ">=" : End If
            If op = "<=" Then : seg1cond = ">" : End If

            ' Example with ">=" and cut point 140 on BMI: SEG1 is (BMI<140)*(BMI-140), which is
            ' zero at or above 140. SEG2 is (BMI>=140)*(BMI-140), which is zero below 140. Both
            ' are missing where BMI is missing.
            seg1cod = origname + ".SEG1 <- " + "(" + validname + seg1cond + tmp(0) + ")" + "*(" + validname + "-" + tmp(0) + ")" + "; " + origname & ".SEG1[is.na(" & validname & ")]<-NA"
            If numCutPoints = 0 Then
                seg2cod = origname + ".SEG2 <- " + "(" + validname + op + tmp(0) + ")" + "*(" + validname + "-" + tmp(0) + ")" + "; " + origname & ".SEG2[is.na(" & validname & ")]<-NA"
            ElseIf numCutPoints = 1 Then
                ' With two cut points 140 and 160, the middle segment only counts values between
                ' them: ((BMI>=140)*(BMI<160))*(BMI-140). The last segment measures from 160
                ' upward.
                seg2cod = origname + ".SEG2 <- " + "((" + validname + op + tmp(0) + ")" + "*" + "(" + validname + seg1cond + tmp(1) + "))" + "*(" + validname + "-" + tmp(0) + ")" + "; " + origname & ".SEG2[is.na(" & validname & ")]<-NA"
                seg3cod = origname + ".SEG3 <- " + "(" + validname + op + tmp(1) + ")" + "*(" + validname + "-" + tmp(1) + ")" + "; " + origname & ".SEG3[is.na(" & validname & ")]<-NA"
                lblcodesegment3.Text = seg3cod
            End If
            lblcodesegment1.Text = seg1cod
            lblcodesegment2.Text = seg2cod
            lblnewnamesegments.Text = newname
        Else

            ' The "." placeholders are the same ones formload sets while segments are off.
            lblnewnamesegments.Text = "."
            lblcodesegment1.Text = "."
            lblcodesegment2.Text = "."
            lblcodesegment3.Text = "."
        End If
    End Sub
End Class
