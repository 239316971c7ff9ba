''' <summary>
''' Builds an R assignment that derives a new variable from each selected variable, then appends it
''' as a new null-separated record to a0.vtxt. The Load handler reads the selected record indices
''' from a0.vvidx and caches each name and label in vnm/vlbl. It also proposes an unused new name
''' and grays one of two option panels, depending on whether the first variable's codes are numeric.
''' The CheckedChanged handlers keep at most one transform checked and remember it in curchk.
''' btnsave matches that checkbox's Name to a formula and writes one record per selected variable,
''' or one per date part, registering each through MainFrame.varvw.addNewVariable; for a string
''' search it also counts the new variable's categories. getdatefmt turns the date-format combo text
''' into an R strptime format string.
''' </summary>
Public Class var_ftransform
    ''' <summary>
    ''' Holds the last checkbox that was checked, and is Nothing until one is. It is untyped, so
    ''' .checked and .name are resolved at run time, and btnsave uses .name to pick the transform.
    ''' </summary>
    Dim curchk = Nothing
    ''' <summary>
    ''' Stays True unless Load finds a code in the first selected variable that is not numeric, not
    ''' NA and not blank. It decides which panel is grayed and which formula the chkchgtype case
    ''' builds.
    ''' </summary>
    Dim numcode = True
    ''' <summary>
    ''' Holds the shown old name: the variable's own name when one variable is selected, or "*" when
    ''' there are several.
    ''' </summary>
    Dim vv As String
    ''' <summary>
    ''' Holds the names of the selected variables, aligned by index with vlbl. Load resizes it to
    ''' exactly ntmpv entries.
    ''' </summary>
    Dim vnm(50) As String
    Dim vlbl(50) As String
    ''' <summary>
    ''' Holds the number of selected variables, which sets how many times btnsave loops. It stays 0
    ''' when nothing is selected, so saving then adds nothing.
    ''' </summary>
    Dim ntmpv = 0

    Private Sub var_ftransform_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim vnme As String
        Dim iii As Integer
        Dim mystr() As String
        ' With a blank selection list, no setup runs and the fields keep their defaults.
        If Trim(a0.vvidx) <> "" Then
            Dim vlst() As String = Split(a0.vvidx, " ") 'get variable list (index)
            ' Counts the selected variables from the space-separated index list; for example "3 7
            ' 12" gives 3.
            ntmpv = UBound(vlst) + 1
            ' Resizing discards the initial 51-slot arrays, so both arrays end up with one slot
            ' per selected variable.
            ReDim vnm(UBound(vlst)), vlbl(UBound(vlst))
            For j = 0 To UBound(vlst)
                ' Each record splits on vbNullChar. Field 0 is the name and field 4 the label, the
                ' same layout btnsave writes.
                Dim tmpstr() As String = Split(a0.vtxt(CInt(vlst(j))), vbNullChar)
                vnm(j) = tmpstr(0)
                vlbl(j) = tmpstr(4)
            Next
            If ntmpv = 1 Then
                vv = vnm(0)
            Else
                vv = "*"
            End If
            lbloldname.Text = vv
            ' Probes for a free name: X.NEW, then X.NEW1, X.NEW2 and so on. For example, if
            ' AGE.NEW and AGE.NEW1 exist, AGE.NEW2 is shown. With several variables the base is
            ' "*", giving "*.NEW", and btnsave later swaps the leading "*" for each variable's
            ' name.
            vnme = vv + ".NEW"
            iii = 0
            While IsVNameExist(vnme)
                iii = iii + 1
                vnme = vv + ".NEW" + CStr(iii)
            End While
            lblnewname.Text = vnme
            ' Selects the second rounding item. btnsave turns the length of this text into the
            ' number of decimal digits.
            cbxround.Text = cbxround.Items(1).ToString
            Me.SetDesktopLocation(50, 50)

            'check var type
            mystr = Split(a0.vtxt(CInt(vlst(0))), vbNullChar)
            ' Only the first selected variable is inspected. A nonzero field 1 marks it
            ' categorical, and field 2 holds its tab-separated codes. Codes such as 1, 2, NA or
            ' blanks keep numcode True; a code such as "male" clears it.
            If CDbl(mystr(1)) <> 0 Then '== categorical, check numeric coding
                Dim cds() As String = Split(mystr(2), vbTab)
                For i = 0 To UBound(cds)
                    If Not IsNumeric(cds(i)) And cds(i).ToUpper <> "NA" And cds(i).Trim <> "" Then
                        numcode = False
                    End If
                Next
            End If

            ' Grays Panl1 for numeric coding and Panl0 otherwise. Only ForeColor changes; the
            ' controls inside are not disabled.
            If numcode Then  'numeric coding
                For Each chkobj As Control In Panl1.Controls
                    chkobj.ForeColor = Color.Gray
                Next
            Else
                For Each chkobj As Control In Panl0.Controls
                    chkobj.ForeColor = Color.Gray
                Next
            End If


        End If
    End Sub
    ''' <summary>
    ''' Every transform checkbox handler follows the same pattern. Checking a box unchecks the one
    ''' held in curchk, then makes this box the current one, so at most one transform is checked.
    ''' </summary>
    Private Sub chklog_CheckedChanged(sender As Object, e As EventArgs) Handles chklog.CheckedChanged
        If curchk IsNot chklog And curchk IsNot Nothing Then
            If chklog.Checked = True Then
                ' This unchecking raises the previous box's own CheckedChanged. That handler does
                ' nothing, because its box is now unchecked, so curchk moves cleanly to this box.
                curchk.checked = False
            End If
        End If
        ' Unchecking the current box leaves curchk pointing at it. This is why btnsave also tests
        ' curchk.checked.
        If chklog.Checked = True Then
            curchk = chklog
        End If
    End Sub
    Private Sub chkexp_CheckedChanged(sender As Object, e As EventArgs) Handles chkexp.CheckedChanged
        If curchk IsNot chkexp And curchk IsNot Nothing Then
            If chkexp.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkexp.Checked = True Then
            curchk = chkexp
        End If
    End Sub
    Private Sub chklog10_CheckedChanged(sender As Object, e As EventArgs) Handles chklog10.CheckedChanged
        If curchk IsNot chklog10 And curchk IsNot Nothing Then
            If chklog10.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chklog10.Checked = True Then
            curchk = chklog10
        End If
    End Sub
    Private Sub chkexp10_CheckedChanged(sender As Object, e As EventArgs) Handles chkexp10.CheckedChanged
        If curchk IsNot chkexp10 And curchk IsNot Nothing Then
            If chkexp10.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkexp10.Checked = True Then
            curchk = chkexp10
        End If
    End Sub
    Private Sub chklog2_CheckedChanged(sender As Object, e As EventArgs) Handles chklog2.CheckedChanged
        If curchk IsNot chklog2 And curchk IsNot Nothing Then
            If chklog2.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chklog2.Checked = True Then
            curchk = chklog2
        End If
    End Sub
    Private Sub chkexp2_CheckedChanged(sender As Object, e As EventArgs) Handles chkexp2.CheckedChanged
        If curchk IsNot chkexp2 And curchk IsNot Nothing Then
            If chkexp2.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkexp2.Checked = True Then
            curchk = chkexp2
        End If
    End Sub
    Private Sub chksqrt_CheckedChanged(sender As Object, e As EventArgs) Handles chksqrt.CheckedChanged
        If curchk IsNot chksqrt And curchk IsNot Nothing Then
            If chksqrt.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chksqrt.Checked = True Then
            curchk = chksqrt
        End If
    End Sub
    Private Sub chkx2_CheckedChanged(sender As Object, e As EventArgs) Handles chkx2.CheckedChanged
        If curchk IsNot chkx2 And curchk IsNot Nothing Then
            If chkx2.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkx2.Checked = True Then
            curchk = chkx2
        End If
    End Sub
    Private Sub chkinv_CheckedChanged(sender As Object, e As EventArgs) Handles chkinv.CheckedChanged
        If curchk IsNot chkinv And curchk IsNot Nothing Then
            If chkinv.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkinv.Checked = True Then
            curchk = chkinv
        End If
    End Sub
    Private Sub chkfloor_CheckedChanged(sender As Object, e As EventArgs) Handles chkfloor.CheckedChanged
        If curchk IsNot chkfloor And curchk IsNot Nothing Then
            If chkfloor.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkfloor.Checked = True Then
            curchk = chkfloor
        End If
    End Sub
    Private Sub chkceiling_CheckedChanged(sender As Object, e As EventArgs) Handles chkceiling.CheckedChanged
        If curchk IsNot chkceiling And curchk IsNot Nothing Then
            If chkceiling.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkceiling.Checked = True Then
            curchk = chkceiling
        End If
    End Sub
    Private Sub chkround_CheckedChanged(sender As Object, e As EventArgs) Handles chkround.CheckedChanged
        If curchk IsNot chkround And curchk IsNot Nothing Then
            If chkround.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkround.Checked = True Then
            curchk = chkround
        End If
    End Sub
    Private Sub chk2str_CheckedChanged(sender As Object, e As EventArgs) Handles chk2str.CheckedChanged
        If curchk IsNot chk2str And curchk IsNot Nothing Then
            If chk2str.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chk2str.Checked = True Then
            curchk = chk2str
        End If
    End Sub


    Private Sub chkreplace_CheckedChanged(sender As Object, e As EventArgs) Handles chkreplace.CheckedChanged
        If curchk IsNot chkreplace And curchk IsNot Nothing Then
            If chkreplace.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkreplace.Checked = True Then
            curchk = chkreplace
        End If
    End Sub
    Private Sub chkdate2ymd_CheckedChanged(sender As Object, e As EventArgs) Handles chkdate2ymd.CheckedChanged
        If curchk IsNot chkdate2ymd And curchk IsNot Nothing Then
            If chkdate2ymd.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkdate2ymd.Checked = True Then
            curchk = chkdate2ymd
        End If
    End Sub
    Private Sub chkdate2num_CheckedChanged(sender As Object, e As EventArgs) Handles chkdate2num.CheckedChanged
        If curchk IsNot chkdate2num And curchk IsNot Nothing Then
            If chkdate2num.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkdate2num.Checked = True Then
            curchk = chkdate2num
        End If
    End Sub
    Private Sub chk2num_CheckedChanged(sender As Object, e As EventArgs) Handles chk2num.CheckedChanged
        If curchk IsNot chk2num And curchk IsNot Nothing Then
            If chk2num.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chk2num.Checked = True Then
            curchk = chk2num
        End If
    End Sub
    Private Sub chknum2date_CheckedChanged(sender As Object, e As EventArgs) Handles chknum2date.CheckedChanged
        If curchk IsNot chknum2date And curchk IsNot Nothing Then
            If chknum2date.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chknum2date.Checked = True Then
            curchk = chknum2date
        End If
    End Sub
    Private Sub chkuniqueNum_CheckedChanged(sender As Object, e As EventArgs) Handles chkuniqueNum.CheckedChanged
        If curchk IsNot chkuniqueNum And curchk IsNot Nothing Then
            If chkuniqueNum.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkuniqueNum.Checked = True Then
            curchk = chkuniqueNum
        End If
    End Sub
    Private Sub chksumby_CheckedChanged(sender As Object, e As EventArgs) Handles chksumby.CheckedChanged
        If curchk IsNot chksumby And curchk IsNot Nothing Then
            If chksumby.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chksumby.Checked = True Then
            curchk = chksumby
        End If
    End Sub
    Private Sub chkrescale_CheckedChanged(sender As Object, e As EventArgs) Handles chkrescale.CheckedChanged
        If curchk IsNot chkrescale And curchk IsNot Nothing Then
            If chkrescale.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkrescale.Checked = True Then
            curchk = chkrescale
        End If
    End Sub
    Private Sub chk2percentile_CheckedChanged(sender As Object, e As EventArgs) Handles chk2percentile.CheckedChanged
        If curchk IsNot chk2percentile And curchk IsNot Nothing Then
            If chk2percentile.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chk2percentile.Checked = True Then
            curchk = chk2percentile
        End If
    End Sub
    Private Sub chkfindStr_CheckedChanged(sender As Object, e As EventArgs) Handles chkfindStr.CheckedChanged
        If curchk IsNot chkfindStr And curchk IsNot Nothing Then
            If chkfindStr.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkfindStr.Checked = True Then
            curchk = chkfindStr
        End If
    End Sub
    Private Sub chkrepeats_CheckedChanged(sender As Object, e As EventArgs) Handles chkrepeats.CheckedChanged
        If curchk IsNot chkrepeats And curchk IsNot Nothing Then
            If chkrepeats.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkrepeats.Checked = True Then
            curchk = chkrepeats
        End If
    End Sub
    Private Sub chkbcpower_CheckedChanged(sender As Object, e As EventArgs) Handles chkbcpower.CheckedChanged
        If curchk IsNot chkbcpower And curchk IsNot Nothing Then
            If chkbcpower.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkbcpower.Checked = True Then
            curchk = chkbcpower
        End If
    End Sub
    Private Sub chkzscore_CheckedChanged(sender As Object, e As EventArgs) Handles chkzscore.CheckedChanged
        If curchk IsNot chkzscore And curchk IsNot Nothing Then
            If chkzscore.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkzscore.Checked = True Then
            curchk = chkzscore
        End If
    End Sub


    Private Sub btncancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Writes one new variable record per selected variable, or several for date parts, then closes
    ''' the dialog. The only exit that leaves the dialog open is the over-100-categories case of the
    ''' string search.
    ''' </summary>
    Private Sub btnsave_Click(sender As Object, e As EventArgs) Handles btnsave.Click
        ' When no transform is checked, the dialog closes without adding anything.
        If curchk Is Nothing OrElse Not curchk.checked Then
            Me.Close()
            Exit Sub
        End If
        ' The transform key is the checked box's control Name, which is matched against the Case
        ' labels below.
        Dim NewAfx As String = curchk.name.ToString
        Dim vname, vnamez, vlabel, vlabelz As String
        Dim n, idx As Integer
        idx = 0
        Dim vnmx As String = ""
        For i = 0 To ntmpv - 1
            vname = vnm(i)
            vlabel = vlbl(i)
            ' With several variables the label reads like "*.NEW"; Mid(..., 2) drops the "*", so
            ' AGE gives AGE.NEW. With one variable the label text is used as it stands,
            ' uppercased.
            vnamez = lblnewname.Text.Trim.ToUpper
            If ntmpv > 1 Then
                vnamez = vname + Mid(vnamez, 2) ' add .NEW, check existance
            End If
            vnmx = vnamez
            n = 0
            ' Each target name is probed again, because earlier passes may have just added names.
            ' For example, if AGE.NEW is taken, AGE.NEW1 is used.
            While IsVNameExist(vnamez)
                n = n + 1
                vnamez = vnmx + CStr(n)
            End While

            Dim newname_ As String = ""
            Dim newlbl_ As String = vlabel
            Dim scl_ As Integer
            ' Sets the digits as text length minus 2, floored at 0. For example, a four-character
            ' text such as 0.01 gives 2, and a one-character text gives 0.
            scl_ = Len(cbxround.Text.Trim) - 2
            If scl_ < 0 Then scl_ = 0
            ' idx fills fields 1 and 2 of the new record. It is 0 for every transform except
            ' chkfindStr, which sets it to 1 so that categories are counted after the record is
            ' added.
            idx = 0 ' no search for variables after transform
            Select Case NewAfx
                Case "chklog"
                    ' The ifelse guards send values of 0 or below to NA instead of passing them to
                    ' log. The log2 and log10 cases guard the same way.
                    newname_ = "ifelse(" + vname + ">0, log(" + vname + "), NA)"
                    newlbl_ = vlabel + " ln transform"
                Case "chklog2"
                    newname_ = "ifelse(" + vname + ">0, log2(" + vname + "), NA)"
                    newlbl_ = vlabel + " log2 transform"
                Case "chklog10"
                    newname_ = "ifelse(" + vname + ">0, log10(" + vname + "), NA)"
                    newlbl_ = vlabel + " log10 transform"
                Case "chkexp"
                    newname_ = "exp(" + vname + ")"
                    newlbl_ = vlabel + " exponential (e^x)"
                Case "chkexp2"
                    newname_ = "2^" + vname
                    newlbl_ = vlabel + " exponential (2^x)"
                Case "chkexp10"
                    newname_ = "10^" + vname
                    newlbl_ = vlabel + " exponential (10^x)"
                Case "chksqrt"
                    ' Negative values become NA instead of being passed to sqrt.
                    newname_ = "ifelse(" + vname + ">=0, sqrt(" + vname + "), NA)"
                    newlbl_ = vlabel + " squart root: sqrt(x)"
                Case "chkx2"
                    newname_ = vname + "^2"
                    newlbl_ = vlabel + " square (x*x)"
                Case "chkinv"
                    ' Zero becomes NA instead of producing 1/0.
                    newname_ = "ifelse(" + vname + "!=0, 1/" + vname + ",NA)"
                    newlbl_ = vlabel + " inverse (1/x)"
                Case "chkfloor"
                    newname_ = "floor(" + vname + ")"
                    newlbl_ = vlabel + " floor(x)"
                Case "chkceiling"
                    newname_ = "ceiling(" + vname + ")"
                    newlbl_ = vlabel + " ceiling(x)"
                Case "chkround"
                    ' R's partial argument matching lets digit= reach round's digits argument.
                    newname_ = "round(" + vname + ",digit=" + CStr(scl_) + ")"
                    newlbl_ = vlabel + " round(x, " + CStr(scl_) + ")"
                Case "chkabs"
                    newname_ = "abs(" + vname + ")"
                    newlbl_ = vlabel + " absolute: abs(x)"
                Case "chk2str"
                    If txtstrl.Text.Trim > "" Then
                        ' Left-pads with the prefix text up to the given length. Example: prefix
                        ' 0, length 6, value 123 gives pmax(3,6)-3 = 3 pad characters, so "000123".
                        ' A value of 7 characters gets 0 pad characters and stays unchanged.
                        newname_ = "paste(substr(rep(paste(rep(""" + txtstrc.Text.Trim + """, "
                        newname_ = newname_ + txtstrl.Text + "), collapse = """"), length(" + vname + ")), 1, "
                        newname_ = newname_ + "pmax(nchar(" + vname + ")," + txtstrl.Text + ") - nchar(" + vname + ")), " + vname + ", sep = """")"
                    Else
                        ' With no length given, paste only converts the values to character
                        ' strings, with no padding.
                        newname_ = "paste(" + vname + ")"
                    End If
                    newlbl_ = vlabel + " to string"
                Case "chk2num"
                    ' Strips every character except digits, dots and minus signs before
                    ' conversion. For example, "$1,234.5" becomes 1234.5, and text with no digits
                    ' becomes "", which as.numeric turns into NA.
                    newname_ = "as.numeric(gsub(""[^0-9.-]"",""""," + vname + "))"
                    newlbl_ = vlabel + " numeric"
                Case "chkreplace"
                    ' Each line of a list box becomes one quoted element; for example, lines a and
                    ' b give c("a","b").
                    Dim str1 = "c(""" + lstStr1.Text.Trim.Replace(vbCrLf, """,""") + """)"
                    Dim str2 = "c(""" + lstStr2.Text.Trim.Replace(vbCrLf, """,""") + """)"
                    newname_ = "strMultiReplace(" + vname + "," + str1 + "," + str2 + ")"
                    newlbl_ = vlabel + " replaced"
                Case "chkdate2ymd"
                    ' tmp starts the R statement that splits the date with the chosen format. If
                    ' the part list is blank, no record is written for this variable.
                    Dim tmp = "tmp <- date2ymdhns(" + vname + ",""" & getdatefmt(cbxdatefmt) & """)"
                    Dim fmt As String = txtformula.Text.Replace(" ", "")
                    If Trim(fmt) > "" Then
                        ' For example, parts "Y,M,W" give gsub(" ","",c("Y","M","W")), which
                        ' selects those columns of tmp. An NA column is then bound on the right.
                        Dim cals As String = "gsub("" "", """",c(""" + Replace(Trim(fmt), ",", """,""") + """))"
                        tmp = tmp & "[," & cals & "]; tmp<-cbind(tmp,NA);"
                        Dim flst() As String = Split(fmt, ",")
                        Dim wstr As String = "0"
                        Dim wstr1 As String = "0"
                        Dim wstr2 As String = " "

                        ' Adds one variable per part, named like DOB.NEW.Y, where part k reads
                        ' column k of tmp. Only the first part's formula holds the tmp
                        ' computation, so the later parts depend on that record running first.
                        For ii = 0 To UBound(flst)
                            Dim kkk As Integer = ii + 1
                            newname_ = vnamez + "." + Trim(flst(ii)) + " <- tmp[," + CStr(kkk) + "];"
                            If ii = 0 Then
                                newname_ = tmp & newname_
                            End If
                            ' Incrementing first makes each part take the next free vtxt slot.
                            a0.nnv = a0.nnv + 1
                            wstr = "0"
                            wstr1 = "0"
                            wstr2 = " "
                            newlbl_ = vlabel + " " + Trim(flst(ii))
                            If flst(ii) = "Y" Then newlbl_ = "Year of " + vlabel
                            If flst(ii) = "M" Then newlbl_ = "Month of " + vlabel
                            If flst(ii) = "D" Then newlbl_ = "Day of " + vlabel
                            If flst(ii) = "H" Then newlbl_ = "Hour of " + vlabel
                            If flst(ii) = "N" Then newlbl_ = "Minute of " + vlabel
                            If flst(ii) = "S" Then newlbl_ = "Second of " + vlabel
                            ' The weekday part is stored as categorical: field 1 is 7, field 2
                            ' holds codes 0 to 6, and field 5 holds the labels Sunday through
                            ' Saturday in the same order.
                            If flst(ii) = "W" Then
                                wstr = "7"
                                wstr1 = "0" + vbTab + "1" + vbTab + "2" + vbTab + "3" + vbTab + "4" + vbTab + "5" + vbTab + "6"
                                newlbl_ = "Day of week"
                                wstr2 = "Sunday" & vbTab & "Monday" & vbTab & "Tuesday" & vbTab & "Wednesday" & vbTab & "Thursday" & vbTab & "Friday" & vbTab & "Saturday"
                            End If
                            If flst(ii) = "F" Then newlbl_ = "Fraction of year " + vlabel
                            If flst(ii) = "R" Then newlbl_ = "Fraction of day " + vlabel
                            ' The record layout is name, count, codes, formula, label and code
                            ' labels, joined by vbNullChar.
                            a0.vtxt(a0.nnv) = vnamez + "." + Trim(flst(ii)) + vbNullChar + wstr + vbNullChar + wstr1 + vbNullChar + newname_
                            a0.vtxt(a0.nnv) = a0.vtxt(a0.nnv) + vbNullChar + newlbl_ + vbNullChar + wstr2
                            MainFrame.varvw.addNewVariable(a0.nnv, True)
                        Next
                    End If
                    ' The part variables are registered; the next selected variable follows.
                    Continue For
                Case "chkchgtype"
                    If numcode Then
                        ' Numeric codes are read back through their text. Otherwise factor levels
                        ' are numbered from 0; for example, levels a, b, c give 0, 1, 2.
                        newname_ = "as.numeric(as.character(" + vname + "))"
                    Else
                        newname_ = "as.numeric(as.factor(" & vname & "))-1"
                    End If
                    newlbl_ = vlabel
                Case "chkdate2num"
                    Dim tmp = getdatefmt(cbxdatefmt)
                    Dim org As String = txtorigin2.Text.Trim
                    ' The origin is always parsed as %Y-%m-%d, so it must be typed in that form.
                    ' The difference is counted in days, whatever its size, and rounded to 1 decimal.
                    newname_ = "round(as.numeric(strptime(" + vname + ",""" & tmp & """)-strptime(""" & org & """,""%Y-%m-%d""),units=""days""),1)"
                    newlbl_ = vlabel + " in Y-m-d "
                Case "chknum2date"
                    Dim org As String = txtorigin.Text.Trim
                    ' The origin text is passed as typed to R's as.Date.
                    newname_ = "as.Date(" + vname + ",origin=""" + org + """)"
                    newlbl_ = vlabel + " to Date"
                Case "chkuniqueNum"
                    Dim byvar As String = txtID1.Text.Trim.ToUpper
                    If byvar = "" Then
                        ' Numbers values by frequency, so the most frequent value gets 1. For
                        ' example, b, a, b gives 1, 2, 1.
                        newname_ = "match(" + vname + ",names(sort(table(" + vname + "),decreasing=TRUE)))"
                    Else
                        ' Numbers values by first appearance within each by-group. tapply returns
                        ' results in group order, and the ranks of byvar map them back to row
                        ' order. For example, groups 2, 1, 2 with values x, y, z give 1, 1, 2.
                        newname_ = "unlist(tapply(" + vname + ", factor(" + byvar + "), function(x) match(x,unique(x))))[rank(" + byvar + ",ties.method=""first"")]"
                    End If
                    newlbl_ = vlabel + " unique number"
                Case "chksumby"
                    Dim id2 As String = txtID2.Text.Trim.ToUpper
                    ' A blank second ID becomes the constant 1.
                    If id2 = "" Then id2 = CStr(1)
                    newname_ = "countTotal(" + vname + ", " + id2 + ")"
                    newlbl_ = vlabel + " sum"
                Case "chkrescale"
                    ' Min-max rescale to txtrescale0..txtrescale1. Example: 2,5,10 to 0..1 gives 0,
                    ' 0.375, 1. A constant column gives 0/0.
                    newname_ = txtrescale0.Text.Trim + "+(" + txtrescale1.Text.Trim + "-" + txtrescale0.Text.Trim + ")*scale(" + vname + ",center=min(" + vname + ",na.rm=TRUE),scale=diff(range(" + vname + ",na.rm=TRUE)))"
                    newlbl_ = vlabel + " rescaled"
                Case "chk2percentile"
                    ' Computes (rank-1)/(n-1), where n is the number of non-missing values. For
                    ' example, 10, 20, 30 give 0, 0.5 and 1, and NA stays NA.
                    newname_ = "scale(rank(" + vname + ",ties.method=""average"",na.last=""keep""),center=1,scale=sum(!is.na(" + vname + "))-1)"
                    newlbl_ = vlabel + " percentile"
                Case "chkrepeats"
                    newname_ = "countRepeats(" + vname + ")"
                    newlbl_ = vlabel + " number of repeats"
                Case "chkfindStr"
                    ' Requests the category count that runs after the record is added.
                    idx = 1
                    Dim sfx As String = Trim(sufstr.Text)
                    Dim psfx As String = Trim(prestr.Text)
                    Dim tofind As String = Trim(txt2find.Text)
                    Dim s4blank As String = Trim(txt4blank.Text)
                    ' Double quotes are removed because the search text is placed inside an R
                    ' string literal.
                    tofind = Replace(tofind, """", "")
                    ' A search made only of #, . and | characters, such as "#|.", sets idx to 0
                    ' and skips the count. An empty search keeps idx at 1.
                    If Trim(Replace(Replace(Replace(tofind, "#", ""), ".", ""), "|", "")) = "" Then
                        If tofind > "" Then idx = 0 ' do not create new variable
                    End If
                    newname_ = "matchStr(""" + tofind + """," + vname + ",pre=""" + psfx + """, suf= """ + sfx + """, blank=""" + s4blank + """)"
                    newlbl_ = vlabel + " matched " + tofind

                Case "chkzscore"
                    Dim byv As String = Trim(txtzsbyvar.Text)
                    Dim strtm As String = Trim(txtzstratum.Text)
                    Dim zmean As String = Trim(txtzsmean.Text)
                    Dim zsd As String = Trim(txtzssd.Text)
                    ' zref goes into a double-quoted R string, so its own quotes become single ones.
                    Dim zref = Replace(txt2Rformula(Trim(txtzsref.Text), True), """", "'")
                    ' The mean and SD boxes become R vector contents; for example, "10,12" gives
                    ' c(10,12). The stratum box is filled from the by-variable's codes when that
                    ' box loses focus.
                    newname_ = "zscorevname(""" + vname + """, """ + byv + """, " + "c(" + zmean + "), c(" + zsd + "), """ & zref & """, c(" & strtm & "))"
                    newlbl_ = vlabel + " Z score"

                Case "chkbcpower"
                    newname_ = "bcTransform(" + vname + ");"
                    newlbl_ = vlabel + " boxCox transform"

                Case Else

                    ' Any Name without a Case gives an empty formula.
                    newname_ = ""
            End Select

            ' NewAfx is the same on every pass, so an empty formula appears on the first pass,
            ' before any record is written.
            If newname_ = "" Then
                Me.Close()
                Exit Sub
            End If


            ' a0.nnv holds the index of the last filled slot, so the new record goes one past it.
            a0.nnv = a0.nnv + 1
            newname_ = vnamez + " <- " + newname_
            ' Writes idx into both the count and code fields. "0" marks a continuous variable with
            ' no codes, and "1" is a placeholder that the count below replaces.
            a0.vtxt(a0.nnv) = vnamez + vbNullChar + CStr(idx) + vbNullChar + CStr(idx) + vbNullChar + newname_
            a0.vtxt(a0.nnv) = a0.vtxt(a0.nnv) + vbNullChar + newlbl_ + vbNullChar + " "
            MainFrame.varvw.addNewVariable(a0.nnv, True)
            ' This block runs only for chkfindStr searches that kept idx at 1.
            If idx = 1 Then
                a0.getNewVarDist()
                Dim tmp() As String = Split(a0.vtxt(a0.nnv), vbNullChar)
                Dim cnt As Integer = 0
                Dim cout As String = ""
                Dim ct As String = ""
                ' After getNewVarDist, lines bgn+2 through edn-1 of a0.vt are read as the new
                ' variable's distribution lines.
                For iv As Integer = a0.bgn(a0.nnv) + 2 To a0.edn(a0.nnv) - 1
                    Dim vline As String = Trim(a0.vt(iv))
                    ' Takes the text before the last space, with tabs removed; for example, "yes
                    ' 12" gives "yes". Values containing "|", ".", blanks and NA are not counted.
                    Dim cval As String = Trim(Mid(vline, 1, InStrRev(vline, " ")))
                    cval = Replace(cval, vbTab, "")
                    If InStr(cval, "|") <= 0 Then
                        ct = cval
                    Else
                        ct = ""
                    End If
                    If ct <> "." And ct > "" And ct.ToUpper <> "NA" Then
                        cnt = cnt + 1
                        ' Codes are joined with tabs, the same form Load reads from field 2.
                        If cnt = 1 Then cout = ct Else cout = cout + vbTab + ct
                    End If
                Next
                ' Returns with the record added as continuous (count and codes 0, as without a
                ' search) and the dialog still open.
                If cnt > 100 Then
                    MsgBox("> 100 categories found, not good for categorical")
                    tmp(1) = 0 : tmp(2) = 0 : a0.vtxt(a0.nnv) = Join(tmp, vbNullChar)
                    Exit Sub
                End If
                ' Within 100 categories, the count and codes replace fields 1 and 2, making the
                ' variable categorical, and the distribution views are then refreshed for it.
                tmp(1) = cnt
                tmp(2) = cout
                a0.vtxt(a0.nnv) = Join(tmp, vbNullChar)
                MainFrame.dstvw.showAllVarDist()
                MainFrame.dstvw.showSltVarDist(a0.nnv)
            End If

        Next
        ' The dialog closes once every selected variable has been processed.
        Me.Close()
    End Sub


    Private Sub chkabs_CheckedChanged(sender As Object, e As EventArgs) Handles chkabs.CheckedChanged
        If curchk IsNot chkabs And curchk IsNot Nothing Then
            If chkabs.Checked = True Then
                curchk.checked = False
            End If
        End If
        If chkabs.Checked = True Then
            curchk = chkabs
        End If
    End Sub
    Private Sub lbloldname_Click(sender As Object, e As EventArgs) Handles lbloldname.Click
        ' Places the input box at the form's right edge, halfway down.
        Dim xloc As Integer = Me.Location.X + Me.Width
        Dim yloc As Double = Me.Location.Y + Int(Me.Height / 2)
        ' Picking a name resets the selection to that single variable; a "*" in the new name
        ' becomes that name.
        Dim ovarname As String = InputBox("Enter old variable name ==>", "", "", xloc, yloc)
        ovarname = ovarname.ToUpper.Trim
        If ovarname <> "" Then
            If IsVNameExist(ovarname) Then
                lbloldname.Text = ovarname
                ntmpv = 1
                ' When the new name has no "*", as with a single starting variable, it stays
                ' unchanged; for example, AGE.NEW is kept even after another variable is picked.
                lblnewname.Text = Replace(lblnewname.Text, "*", ovarname)
                ' Only slot 0 is refreshed. Later slots keep stale values, but with ntmpv set to 1
                ' btnsave never reads them.
                Dim myvtxt() As String = Split(a0.vtxt(varname2varid(ovarname)), vbNullChar)
                vnm(0) = myvtxt(0)
                vlbl(0) = myvtxt(4)
            Else
                MsgBox("Variable not exist，please re-enter!")
            End If
        End If
    End Sub

    Private Sub lblnewname_Click(sender As Object, e As EventArgs) Handles lblnewname.Click
        Dim xloc As Integer = Me.Location.X + Me.Width
        Dim yloc As Double = Me.Location.Y + Int(Me.Height / 2)
        Dim nvarname As String = InputBox("Enter new name ==>", "", lblnewname.Text.ToString, xloc, yloc)
        nvarname = nvarname.ToUpper.Trim
        If nvarname <> "" Then
            ' Underscores become dots; for example, "bmi_log" becomes "BMI.LOG". A name that
            ' already exists is refused and the old label is kept.
            nvarname = Replace(nvarname, "_", ".")
            If IsVNameExist(nvarname) = False Then
                lblnewname.Text = nvarname
            Else
                MsgBox("Variable name exist, please rename it!")
            End If
        End If
    End Sub
   
    Private Sub txtstrl_TextChanged(sender As Object, e As EventArgs) Handles txtstrl.TextChanged
        ' Non-numeric length text is reset to 6, and text that is only spaces is cleared.
        If txtstrl.Text.Trim > "" Then
            If IsNumeric(txtstrl.Text.Trim) = False Then
                txtstrl.Text = "6" ' default value
            End If
        Else
            txtstrl.Text = ""
        End If
    End Sub

    Private Sub btnaboutme_Click(sender As Object, e As EventArgs) Handles btnaboutme.Click
        showHelp(Me.Name.ToString.Trim)
    End Sub

    Private Sub txtzsbyvar_LostFocus(sender As Object, e As EventArgs) Handles txtzsbyvar.LostFocus
        txtzsbyvar.Text = Trim(txtzsbyvar.Text.ToString.ToUpper)
        Dim cloc As Object
        If txtzsbyvar.Text > "" Then
            cloc = varname2varid(txtzsbyvar.Text)
            ' An ID of 0 or below is treated as not found, and the box is cleared.
            If cloc > 0 Then
                Dim cvar() As String = Split(a0.vtxt(cloc), vbNullChar)
                ' A field 1 of 0 marks the variable as not categorical. Otherwise its
                ' tab-separated codes are copied in comma-separated form; for example, codes 1 and
                ' 2 give "1,2".
                If CDbl(cvar(1)) = 0 Then
                    MsgBox("Not a categorical variables!")
                    txtzsbyvar.Text = ""
                Else
                    txtzstratum.Text = Replace(cvar(2), vbTab, ",")
                End If
            Else
                txtzsbyvar.Text = "" ' not exist
            End If
        End If
        ' Clearing the by-variable also clears the stratum list, so btnsave sends an empty c().
        If txtzsbyvar.Text = "" Then txtzstratum.Text = ""
    End Sub

   
    Private Sub txtstrc_TextChanged(sender As Object, e As EventArgs) Handles txtstrc.TextChanged
        ' A blank padding character falls back to "0".
        If txtstrc.Text.Trim = "" Then
            txtstrc.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Maps the sample shown in cbxdatefmt to an R strptime format string; for example, "21-Jan-99"
    ''' gives "%d-%b-%y". The cbx argument is not read, and any unlisted text gives "".
    ''' </summary>
    Public Function getdatefmt(ByRef cbx As Object) As Object
        Dim str As String = cbxdatefmt.Text.Trim
        Dim unf As String = ""
        Select Case str
            Case "1/21/1999"
                unf = "%m/%d/%Y"
            Case "1/21/1999 13:01:01"
                unf = "%m/%d/%Y %H:%M:%S"
            Case "21/1/1999"
                unf = "%d/%m/%Y"
            Case "21/1/1999 13:01:01"
                unf = "%d/%m/%Y %H:%M:%S"
            Case "1/21/99"
                unf = "%m/%d/%y"
            Case "1/21/99 13:01:01"
                unf = "%m/%d/%y %H:%M:%S"
            Case "21/1/99"
                unf = "%d/%m/%y"
            Case "21/1/99 13:01:01"
                unf = "%d/%m/%y %H:%M:%S"
            Case "1999-1-21"
                unf = "%Y-%m-%d"
            Case "1999-1-21 13:01:01"
                unf = "%Y-%m-%d %H:%M:%S"
            Case "99-1-21"
                unf = "%y-%m-%d"
            Case "99-1-21 13:01:01"
                unf = "%y-%m-%d %H:%M:%S"
            Case "1999/1/21"
                unf = "%Y/%m/%d"
            Case "1999/1/21 13:01:01"
                unf = "%Y/%m/%d %H:%M:%S"
            Case "99/1/21"
                unf = "%y/%m/%d"
            Case "99/1/21 13:01:01"
                unf = "%y/%m/%d %H:%M:%S"
            Case "21-Jan-1999"
                unf = "%d-%b-%Y"
            Case "21-Jan-1999 13:01:01"
                unf = "%d-%b-%Y %H:%M:%S"
            Case "21-Jan-99"
                unf = "%d-%b-%y"
            Case "21-Jan-99 13:01:01"
                unf = "%d-%b-%y %H:%M:%S"
            Case "Jan 21, 1999"
                unf = "%b %d, %Y"
            Case "Jan 21, 1999 13:01:01"
                unf = "%b %d, %Y %H:%M:%S"
            Case Else
                unf = ""
        End Select
        Return unf
    End Function
End Class
