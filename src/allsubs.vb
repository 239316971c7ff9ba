Imports System.IO
Imports System.Text
Imports ExcelDataReader

Public Module allsubs
    'encoding of the program's files; the server names it at sign-in (a0.loginPost)
    Public rencode As String = "gb2312"
    'session id from the sign-in reply; "0" is no session
    Public ssid As String = "0"
    Public lastChkTime As Date
    'markers of the .dst header and blocks (a0.readdst), filled by tstrp1 from the sign-in reply
    Public tstr(6) As String

#Region " file names "
    'both separators count: Mono and URLs give "/", the program builds "\"
    Private Function lastSep(ByVal f As String) As Integer
        Return Math.Max(InStrRev(f, "\"), InStrRev(f, "/"))
    End Function
    Public Function fname2fname(ByVal f As String) As String
        Return Mid(f, lastSep(f) + 1)
    End Function
    Public Function fname2path(ByVal f As String) As String
        If lastSep(f) = 0 Then Return ""
        Return Left(f, lastSep(f) - 1)
    End Function
    Public Function fname2extension(ByVal f As String) As String
        Dim n As String = fname2fname(f)
        If InStrRev(n, ".") = 0 Then Return ""
        Return Mid(n, InStrRev(n, ".") + 1)
    End Function
    Public Function fname2pname(ByVal f As String) As String
        Dim x As String = fname2extension(f)
        If x = "" And Right(f, 1) <> "." Then Return f
        Return Left(f, Len(f) - Len(x) - 1)
    End Function
    Public Function fname2name(ByVal f As String) As String
        Return fname2fname(fname2pname(f))
    End Function
#End Region

#Region " checks and names "
    'every character of s is one of the allowed ones, whatever its case
    Public Function IsValidString(ByVal s As String, ByVal allowed As String) As Boolean
        For Each c As Char In s
            If InStr(allowed, c, CompareMethod.Text) = 0 Then Return False
        Next
        Return True
    End Function
    Public Function IsValidEmail(ByVal s As String) As Boolean
        Return RegularExpressions.Regex.IsMatch(s, "^[A-Z0-9._%+-]+@[A-Z0-9.-]+\.[A-Z]{2,}$", RegularExpressions.RegexOptions.IgnoreCase)
    End Function
    'the password goes into ">"-separated tokens and "@@"-separated lines of the settings file
    Public Function isValidPassword(ByVal s As String) As Boolean
        Return Len(s) >= 6 And InStr(s, ">") = 0 And InStr(s, "@@") = 0 And InStr(s, " ") = 0
    End Function
    'a dataset ("D") or project ("P") name: letters, digits and "_", starting with a letter
    Public Function str2ssdname(ByVal s As String, ByVal kind As String) As String
        Dim r As String = ""
        For Each c As Char In Trim(s)
            If IsValidString(c, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789_") Then r &= c Else r &= "_"
        Next
        If r = "" OrElse Not Char.IsLetter(r(0)) Then r = kind & r
        Return r
    End Function
    Public Function IsValidPName(ByVal s As String) As Boolean
        Return Trim(s) > "" AndAlso str2ssdname(s, "P") = s
    End Function
    'a variable name for R: letters, digits, "." and "_", starting with a letter, at most maxLen long
    Public Function str2varname(ByVal s As String, ByVal maxLen As Integer, ByVal prefix As String, ByVal dotted As Boolean) As String
        Dim r As String = ""
        For Each c As Char In Trim(s)
            If IsValidString(c, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789._") Then
                r &= c
            ElseIf dotted Then
                r &= "."
            End If
        Next
        If r > "" AndAlso Not Char.IsLetter(r(0)) Then r = prefix & r
        Return Left(r, maxLen)
    End Function
    Public Function StrmultipleSpace2oneSpace(ByVal s As String) As String
        Do While InStr(s, "  ") > 0
            s = Replace(s, "  ", " ")
        Loop
        Return s
    End Function
    Public Sub removeCRLF(ByVal tb As TextBox)
        tb.Text = Replace(Replace(tb.Text, vbCr, " "), vbLf, " ")
    End Sub
#End Region

#Region " settings file and machine "
    'Reads back what a1_openproject.writemsd writes: date, osbitstr@@R version@@..., three lines of
    'transEmailPassword(.., 29): "..@@userid@@..@@expireDate@@..", "..@@email@@..", "..@@password@@userCatg@@..",
    'then the recent projects. True when the file holds the sign-in of this machine.
    Public Function chkMsdfile() As Boolean
        Dim x() As String, id As String = ""

        a0.wb3w = My.Settings.ServerUrl
        a0.wb3wx = a0.wb3w
        a0.validMsdFile = False
        If Not File.Exists(a0.msdFName) Then
            a0.newinstall = 1
            Return False
        End If
        Try
            Dim sr As New StreamReader(a0.msdFName, Encoding.GetEncoding(rencode))
            a0.startdatetime = CDate(sr.ReadLine())
            x = Split(sr.ReadLine(), "@@")
            a0.osbitstr = x(0)
            a0.RdefaultVersion = x(1)
            id = Split(transEmailPassword(sr.ReadLine(), -29), "@@")(1)
            a0.useremail = Split(transEmailPassword(sr.ReadLine(), -29), "@@")(1)
            a0.userpwd = Split(transEmailPassword(sr.ReadLine(), -29), "@@")(1)
            sr.Close()
            a0.validMsdFile = True
        Catch ex As Exception
            Return False
        End Try
        a1_openproject.readmsdProjects()
        Return id = a0.userid
    End Function
    'no WMI here: the id of this machine stands for the processor id
    Public Function getCPUid() As String
        Dim s As String = Environment.MachineName
        If File.Exists("/etc/machine-id") Then s = File.ReadAllText("/etc/machine-id").Trim
        Return UCase(Left(s, 16))
    End Function
    Public Function getmacaddress() As String
        For Each n As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            Dim m As String = n.GetPhysicalAddress().ToString()
            If Len(m) >= 12 And m <> "000000000000" Then Return m
        Next
        Return ""
    End Function
#End Region

#Region " session and server "
    'The project's own reversible encoding of sign-in and session tokens: a key above 0 encodes
    'text into URL-safe hex digits, its negative decodes them.
    Public Function transEmailPassword(ByVal s As String, ByVal key As Integer) As String
        Dim b() As Byte, r As New StringBuilder
        If key > 0 Then
            b = Encoding.UTF8.GetBytes(s)
            For i As Integer = 0 To UBound(b)
                r.Append(Hex((b(i) Xor (key + 7 * i)) And 255).PadLeft(2, "0"c))
            Next
            Return r.ToString
        End If
        ReDim b(Len(s) \ 2 - 1)
        For i As Integer = 0 To UBound(b)
            b(i) = (CInt("&H" & Mid(s, 2 * i + 1, 2)) Xor (-key + 7 * i)) And 255
        Next
        Return Encoding.UTF8.GetString(b)
    End Function
    'decodes a field of a server reply, which uses the same encoding as the URL tokens
    Public Function revx(ByVal s As String, ByVal mode As Integer) As String
        Return transEmailPassword(Trim(s), -31 - mode)
    End Function
    'the six .dst markers come in one field, "@@"-separated
    Public Sub tstrp1(ByVal s As String)
        Dim x() As String = Split(revx(s, 0), "@@")
        For i As Integer = 1 To 6
            If i <= UBound(x) + 1 Then tstr(i) = x(i - 1)
        Next
    End Sub
    'the R function library and the website templates for this session (reply in a0.wbgetDTMG)
    Public Sub getDTMG()
        a0.wbgetDTMG.Navigate(a0.wb3w & "?p=renvaVexDTMG&sr=EN&dd=" & transEmailPassword(ssid, 31))
    End Sub
    'The p=renvaVexDTMG page holds blocks "###name###" followed by their text. A block named after a
    'control of all_Rfunction fills it; other R functions are gathered in allOthers.
    Public Sub wb2text(ByVal pageText As String, ByVal url As String)
        Dim blk() As String = Split(pageText, "###"), n As Integer = 0
        all_Rfunction.allOthers.Text = ""
        For i As Integer = 1 To UBound(blk) - 1 Step 2
            Dim name As String = Trim(blk(i)), txt As String = Trim(blk(i + 1))
            If name = "" Then Continue For
            If name = "projHTML" Then
                all_Rfunction.projHTML.DocumentText = txt
            ElseIf name = "projMENU" Then
                all_Rfunction.projMENU.DocumentText = txt
            ElseIf all_Rfunction.Controls.ContainsKey(name) Then
                all_Rfunction.Controls.Item(name).Text = txt
            Else
                all_Rfunction.allOthers.Text &= vbCrLf & txt
            End If
            n += 1
        Next
        a0.wrtRfunc = (n > 0)
        If n = 0 Then MsgBox("Analysis modules not downloaded, please retry!")
    End Sub
    'Downloads src (a URL, or a file name on the server) into msdpath & destSubDir, and unpacks a zip there.
    Public Function downloadfiles(ByVal src As String, ByVal destSubDir As String, ByVal unzip As Boolean, ByVal srcIsUrl As Boolean, ByVal showMsg As Boolean) As Boolean
        Dim dest As String = a0.msdpath & destSubDir
        Dim fname As String = dest & "\" & fname2fname(src)
        If Not srcIsUrl Then src = fname2path(a0.wb3w) & "/" & src
        Try
            Directory.CreateDirectory(dest)
            Using wc As New Net.WebClient()
                wc.DownloadFile(src, fname)
            End Using
            If unzip Then
                Using z As Compression.ZipArchive = Compression.ZipFile.OpenRead(fname)
                    For Each en As Compression.ZipArchiveEntry In z.Entries
                        Dim t As String = Path.Combine(dest, en.FullName)
                        If en.Name = "" Then
                            Directory.CreateDirectory(t)
                        Else
                            Directory.CreateDirectory(Path.GetDirectoryName(t))
                            Compression.ZipFileExtensions.ExtractToFile(en, t, True)
                        End If
                    Next
                End Using
                File.Delete(fname)
            End If
            Return True
        Catch ex As Exception
            If showMsg Then MsgBox("Download failed: " & fname2fname(src) & vbCrLf & ex.Message)
            Return False
        End Try
    End Function
    'help for a form, or "wbtools<n>", is a page under /manuals/ of the server
    Public Sub showHelp(ByVal topic As String)
        view_webshow.Show()
        view_webshow.Focus()
        view_webshow.showhtmfile(fname2path(a0.wb3w) & "/manuals/" & topic & ".htm")
    End Sub
#End Region

#Region " variables by name "
    'index i of a0.vtxt whose name (field 0) is name, -1 when there is none
    Public Function varname2varid(ByVal name As String) As Integer
        name = UCase(Trim(name))
        For i As Integer = 1 To a0.nnv
            If Trim(a0.vtxt(i)) > "" AndAlso UCase(Split(a0.vtxt(i), Chr(0))(0)) = name Then Return i
        Next
        Return -1
    End Function
    Public Function IsVNameExist(ByVal name As String) As Boolean
        Return varname2varid(name) > 0
    End Function
    'row of MainFrame.varvw that shows the variable name (code sub-rows have no varid)
    Public Function matchVarName2VarvwIndex(ByVal name As String) As Integer
        Dim vid As Integer = varname2varid(name)
        For i As Integer = 0 To MainFrame.varvw.Items.Count - 1
            If Trim(MainFrame.varvw.Items(i).SubItems(1).Text) = CStr(vid) Then Return i
        Next
        Return -1
    End Function
    'the selected variables (a0.sltvars, "3 11 12") for R: "AGE","SEX","BMI"
    Public Function getsltvarnamestring() As String
        Dim s As String = ""
        For Each v As String In Split(Trim(a0.sltvars), " ")
            If IsNumeric(v) AndAlso Trim(a0.vtxt(CInt(v))) > "" Then
                If s > "" Then s &= ","
                s &= Chr(34) & Split(a0.vtxt(CInt(v)), Chr(0))(0) & Chr(34)
            End If
        Next
        Return s
    End Function
#End Region

#Region " table lists: Text = varid, SubItems name, label, type "
    Private Function varid2LvwItem(ByVal vid As Integer) As ListViewItem
        Dim f() As String = Split(a0.vtxt(vid), Chr(0))
        Dim x As New ListViewItem(CStr(vid))
        x.SubItems.Add(f(0))
        x.SubItems.Add(f(4))
        x.SubItems.Add(f(1))
        Return x
    End Function
    'adds the space-separated variables names to lvw, skipping unknown names
    Public Sub varname2ListviewItem(ByVal names As String, ByRef lvw As ListView)
        For Each v As String In Split(names, " ")
            If Trim(v) > "" AndAlso varname2varid(v) > 0 Then lvw.Items.Add(varid2LvwItem(varname2varid(v)))
        Next
    End Sub
    'first row whose column col is s (trimmed, any case), -1 when none
    Public Function str2LvwIndex(ByVal s As String, ByVal lvw As ListView, ByVal col As Integer) As Integer
        If Trim(s) = "" Then Return -1
        For i As Integer = 0 To lvw.Items.Count - 1
            If StrComp(Trim(lvw.Items(i).SubItems(col).Text), Trim(s), CompareMethod.Text) = 0 Then Return i
        Next
        Return -1
    End Function
    Public Function joinListViewVarName(ByVal lvw As ListView, ByVal col As Integer, ByVal sep As String) As String
        Dim s As String = ""
        For i As Integer = 0 To lvw.Items.Count - 1
            If i > 0 Then s &= sep
            s &= Trim(lvw.Items(i).SubItems(col).Text)
        Next
        Return s
    End Function
    'the same for a value column; a blank cell gives blankValue
    Public Function joinListViewVarValue(ByVal lvw As ListView, ByVal col As Integer, ByVal sep As String, ByVal blankValue As String) As String
        Dim s As String = "", v As String
        For i As Integer = 0 To lvw.Items.Count - 1
            v = Trim(lvw.Items(i).SubItems(col).Text)
            If v = "" Then v = blankValue
            If i > 0 Then s &= sep
            s &= v
        Next
        Return s
    End Function

    Public Sub showListviewContextMenu(ByRef lvw As ListView)
        Dim lv As ListView = lvw
        Dim cms As New ContextMenuStrip()
        If lv.SelectedItems.Count > 0 Then cms.Items.Add("Delete", Nothing, Sub(s, e) removeSelectedItems(lv))
        If lv.Items.Count > 0 Then cms.Items.Add("Clear all", Nothing, Sub(s, e) lv.Items.Clear())
        If cms.Items.Count > 0 Then cms.Show(Cursor.Position)
    End Sub
    'Mono skips items removed inside a For Each over the list, so the selection is copied first
    Private Function removeSelectedItems(ByVal lvw As ListView) As ListViewItem()
        Dim its(lvw.SelectedItems.Count - 1) As ListViewItem
        lvw.SelectedItems.CopyTo(its, 0)
        For Each it As ListViewItem In its
            lvw.Items.Remove(it)
        Next
        Return its
    End Function

    'double-click on a table list: the distribution of its selected variable
    Public Sub showTableListViewTheVarCode()
        Dim lvw As ListView = MainFrame.curLstObj
        If lvw Is Nothing OrElse lvw.SelectedItems.Count = 0 Then Exit Sub
        MainFrame.viewdstvw()
        MainFrame.dstvw.showSltVarDist(CInt(lvw.SelectedItems(0).Text))
    End Sub

    'drop on lvw before dropItem (Nothing: at the end). dragVarToTable >= 0: variables dragged from
    'MainFrame.varvw; -1: the list's own selected rows are moved
    Public Sub dragDropTableListView(ByRef lvw As ListView, ByRef dropItem As ListViewItem)
        Dim pos As Integer
        If MainFrame.dragVarToTable >= 0 Then
            pos = lvw.Items.Count
            If dropItem IsNot Nothing Then pos = dropItem.Index
            For Each it As ListViewItem In MainFrame.varvw.SelectedItems
                Dim vid As String = Trim(it.SubItems(1).Text)
                If vid > "" AndAlso str2LvwIndex(vid, lvw, 0) < 0 Then
                    lvw.Items.Insert(pos, varid2LvwItem(CInt(vid)))
                    pos += 1
                End If
            Next
        Else
            If dropItem IsNot Nothing AndAlso dropItem.Selected Then Exit Sub
            Dim its() As ListViewItem = removeSelectedItems(lvw)
            pos = lvw.Items.Count
            If dropItem IsNot Nothing Then pos = dropItem.Index
            For Each it As ListViewItem In its
                lvw.Items.Insert(pos, it)
                pos += 1
            Next
        End If
    End Sub
#End Region

#Region " combo boxes "
    'variables as "NAME : label"; mode 1 categorical ones, mode 2 those of the data file (ID), else all
    Public Sub addVar2Cbx(ByVal cbx As ComboBox, ByVal mode As Integer, ByVal flag As Boolean)
        Dim n As Integer = a0.nnv, f() As String
        If mode = 2 Then n = a0.nv
        cbx.Items.Clear()
        For i As Integer = 1 To n
            If Trim(a0.vtxt(i)) > "" Then
                f = Split(a0.vtxt(i), Chr(0))
                If mode <> 1 OrElse Val(f(1)) > 0 Then cbx.Items.Add(f(0) & " : " & f(4))
            End If
        Next
    End Sub
    Public Sub varname2cbxtext(ByVal name As String, ByVal cbx As ComboBox)
        For Each s As String In cbx.Items
            If StrComp(Trim(Split(s, ":")(0)), Trim(name), CompareMethod.Text) = 0 Then
                cbx.Text = s
                Exit Sub
            End If
        Next
        cbx.Text = name
    End Sub
#End Region

#Region " sorting "
    Private lastSortLvw As ListView, lastSortCol As Integer, lastSortAsc As Boolean
    'col 0 is the item Text. With toggle (header clicks) a second click on the same column reverses
    'the order, and sortType "" sorts numerically when every non-blank cell is a number.
    Public Sub SortMyListView(ByVal lvw As ListView, ByVal col As Integer, ByVal ascending As Boolean, ByVal toggle As Boolean, ByVal sortType As String)
        If toggle Then ascending = Not (lvw Is lastSortLvw AndAlso col = lastSortCol AndAlso lastSortAsc)
        If sortType = "" Then
            sortType = "Numeric"
            For i As Integer = 0 To lvw.Items.Count - 1
                Dim v As String = Trim(lvw.Items(i).SubItems(col).Text)
                If v > "" AndAlso Not IsNumeric(v) Then
                    sortType = "String"
                    Exit For
                End If
            Next
        End If
        Dim order As SortOrder = SortOrder.Descending
        If ascending Then order = SortOrder.Ascending
        If sortType = "Numeric" Then
            lvw.ListViewItemSorter = New ListViewNumericSort(col, order)
        ElseIf sortType = "Date" Then
            lvw.ListViewItemSorter = New ListViewDateSort(col, order)
        Else
            lvw.ListViewItemSorter = New ListViewStringSort(col, order)
        End If
        lvw.Sort()
        'rows added or dropped later keep their place
        lvw.ListViewItemSorter = Nothing
        lastSortLvw = lvw : lastSortCol = col : lastSortAsc = ascending
    End Sub
    'sorts a String array in place, as numbers when all values are numbers
    Public Sub SortArray(ByRef arr As Object, ByVal ascending As Boolean)
        Dim a() As String = arr, x As String, j As Integer, num As Boolean = True
        For i As Integer = 0 To UBound(a)
            If Not IsNumeric(a(i)) Then num = False
        Next
        For i As Integer = 1 To UBound(a)
            x = a(i) : j = i - 1
            Do While j >= 0 AndAlso sortsBefore(x, a(j), num, ascending)
                a(j + 1) = a(j) : j -= 1
            Loop
            a(j + 1) = x
        Next
        arr = a
    End Sub
    Private Function sortsBefore(ByVal x As String, ByVal y As String, ByVal num As Boolean, ByVal ascending As Boolean) As Boolean
        If num Then
            If ascending Then Return CDbl(x) < CDbl(y) Else Return CDbl(x) > CDbl(y)
        End If
        If ascending Then Return x < y Else Return x > y
    End Function
#End Region

#Region " data steps and conditions "
    'Saves the step of the form MainFrame.curFormObj into a0.strtdtitle/strtdparm/strtdvset(n):
    'title = table index (numeric type) \0 output name \0 table index \0 form name [\0 \0 R version].
    'A new step (thisDtmgNumber 0) gets n = ndtmg + 1, its node under "data steps", and n is
    'written back into the form. False when another step already has that output name.
    Public Function saveDtmg(ByVal outName As String) As Boolean
        Dim frm As Object = MainFrame.curFormObj
        Dim n As Integer = frm.thisDtmgNumber
        outName = Trim(outName)
        For i As Integer = 1 To a0.ndtmg
            If i <> n AndAlso StrComp(Trim(Split(a0.strtdtitle(i), Chr(0))(1)), outName, CompareMethod.Text) = 0 Then
                MsgBox("Data step " & i & " already creates " & outName & ", please use another output name!")
                Return False
            End If
        Next
        If n = 0 Then
            If a0.ndtmg >= UBound(a0.strtdtitle) Then
                MsgBox("Too many data steps!")
                Return False
            End If
            a0.ndtmg += 1 : n = a0.ndtmg
            MainFrame.trvw.Nodes(1).Nodes.Add(outName)
            frm.thisDtmgNumber = n
        Else
            MainFrame.trvw.Nodes(1).Nodes(n + 1).Text = outName
        End If
        Dim t() As String = Split(a0.strtdtitle(n), Chr(0))
        If UBound(t) < 3 Then ReDim Preserve t(3)
        t(0) = CStr(frm.thisTableIndex) : t(1) = outName : t(2) = CStr(frm.thisTableIndex) : t(3) = frm.sasmacLsbName
        a0.strtdtitle(n) = Join(t, Chr(0))
        a0.strtdparm(n) = frm.strtdparm
        a0.strtdvset(n) = frm.strtdvset
        Return True
    End Function

    'the cond_* dialogs read MainFrame.curFormObj.thisTableIndex; outside a table form this stands in
    Private Class noTableForm
        Public thisTableIndex As Integer = 0
    End Class
    'right-click/double-click on a condition box: pick a condition builder, its result goes into tb
    Public Sub sltcondition(ByVal tb As TextBox)
        Dim cms As New ContextMenuStrip()
        cms.Items.Add("Conditions based on comparison", Nothing, Sub(s, e) condDialog(New cond_compare, tb))
        cms.Items.Add("Conditions based on missingness", Nothing, Sub(s, e) condDialog(New cond_missing, tb))
        cms.Items.Add("Conditions based on range", Nothing, Sub(s, e) condDialog(New cond_range, tb))
        cms.Show(Cursor.Position)
    End Sub
    Private Sub condDialog(ByVal dlg As Form, ByVal tb As TextBox)
        Dim stub As Boolean = MainFrame.curFormObj Is Nothing
        If stub Then MainFrame.curFormObj = New noTableForm
        Dim txtcond As TextBox = dlg.Controls.Find("txtcond", True)(0)
        txtcond.Text = tb.Text
        If dlg.ShowDialog() = DialogResult.OK Then tb.Text = txtcond.Text
        dlg.Dispose()
        If stub Then MainFrame.curFormObj = Nothing
    End Sub
#End Region

#Region " import and convert files "
    'Variable labels from a .csv/.txt/.xls/.xlsx, one variable a line: NAME, label, and optionally
    'code labels "code=label" (in one field split by "|", or one field each), as the .dst writes them.
    'Fields are tab-separated, or comma-separated (csv quoting) when a line has no tab. Unknown names are skipped.
    Public Sub readvlbl(ByVal file As String)
        Dim src As String = file, tmp As String = "", s As String, cl As String, lbl As String
        Dim x() As String, f() As String, codes() As String, lbls() As String, p() As String
        Dim vid As Integer, n As Integer = 0, k As Integer, m As Integer, eq As Integer

        'a workbook (.xlsx is a zip "PK", .xls an OLE file D0 CF) is converted first; an .xls
        'written as tab-delimited text is read as it is
        Dim b(1) As Byte
        Using fs As FileStream = IO.File.OpenRead(file)
            fs.Read(b, 0, 2)
        End Using
        If (b(0) = &H50 And b(1) = &H4B) Or (b(0) = &HD0 And b(1) = &HCF) Then
            tmp = Path.GetTempFileName()
            If Not xls2txt(file, tmp) Then IO.File.Delete(tmp) : Exit Sub
            src = tmp
        End If
        Dim sr As New StreamReader(src, Encoding.GetEncoding(rencode))
        Do While sr.Peek <> -1
            s = sr.ReadLine()
            If InStr(s, vbTab) = 0 Then
                'a comma inside "..." is part of the field
                x = Split(s, """")
                For k = 1 To UBound(x) Step 2
                    x(k) = Replace(x(k), ",", Chr(1))
                Next
                s = Replace(Join(x, """"), ",", vbTab)
            End If
            x = Split(Replace(s, Chr(1), ","), vbTab)
            If UBound(x) < 1 Then Continue Do
            For k = 0 To UBound(x)
                x(k) = Trim(Replace(x(k), """", ""))
            Next
            vid = varname2varid(UCase(x(0)))
            If vid <= 0 Then Continue Do
            f = Split(a0.vtxt(vid), Chr(0))
            If UBound(f) < 5 Then ReDim Preserve f(5)
            'quotes and ":" are taken out of labels as a0.readdst does
            lbl = Trim(Replace(Replace(x(1), "'", " "), ":", " "))
            If lbl > "" Then f(4) = lbl
            If UBound(x) > 1 And Val(f(1)) > 0 Then
                cl = ""
                For k = 2 To UBound(x)
                    cl = cl & "|" & x(k)
                Next
                p = Split(cl, "|")
                codes = Split(f(2), vbTab)
                lbls = Split(f(5), vbTab)
                If UBound(lbls) <> UBound(codes) Then lbls = Split(f(2), vbTab)
                For m = 0 To UBound(codes)
                    For k = 1 To UBound(p)
                        eq = InStr(p(k), "=")
                        If eq > 0 AndAlso Trim(Left(p(k), eq - 1)) = Trim(codes(m)) Then lbls(m) = Trim(Mid(p(k), eq + 1))
                    Next
                Next
                f(5) = Join(lbls, vbTab)
            End If
            a0.vtxt(vid) = Join(f, Chr(0))
            n += 1
        Loop
        sr.Close()
        If tmp > "" Then IO.File.Delete(tmp)
        MainFrame.varvw.Items.Clear()
        MainFrame.varvw.getAllVariables()
        MsgBox(n & " variable labels were read from " & fname2fname(file))
    End Sub

    'The first sheet of an .xls/.xlsx as a tab-delimited text file; empty rows are left out and
    'every row gets as many fields as the widest one.
    Public Function xls2txt(ByVal xls As String, ByVal txt As String) As Boolean
        Dim rows As New List(Of String()), r() As String, v As Object
        Dim ncol As Integer = 0, last As Integer, i As Integer
        Try
            Using fs As FileStream = IO.File.Open(xls, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using rd As IExcelDataReader = ExcelReaderFactory.CreateReader(fs)
                    Do While rd.Read()
                        ReDim r(rd.FieldCount - 1)
                        last = -1
                        For i = 0 To rd.FieldCount - 1
                            v = rd.GetValue(i)
                            If v Is Nothing Then
                                r(i) = ""
                            ElseIf TypeOf v Is DateTime Then
                                If CDate(v).TimeOfDay.Ticks = 0 Then r(i) = CDate(v).ToString("yyyy-MM-dd") Else r(i) = CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
                            Else
                                r(i) = Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
                            End If
                            r(i) = Trim(Replace(Replace(Replace(r(i), vbTab, " "), vbCr, " "), vbLf, " "))
                            If r(i) > "" Then last = i
                        Next
                        If last >= 0 Then
                            rows.Add(r)
                            If last + 1 > ncol Then ncol = last + 1
                        End If
                    Loop
                End Using
            End Using
            If ncol = 0 Then Return False
            Using sw As New StreamWriter(txt, False, Encoding.GetEncoding(rencode))
                For Each r In rows
                    ReDim Preserve r(ncol - 1)
                    sw.WriteLine(Join(r, vbTab))
                Next
            End Using
            Return True
        Catch ex As Exception
            MsgBox("Could not read " & fname2fname(xls) & ": " & ex.Message)
            Return False
        End Try
    End Function

    'EpiData .rec: line 1 starts with the number of fields; then one line a field
    '(name, question x y colour, field x y, type, width, colour, question text); then the records,
    'fixed width, cut into lines of at most 78 characters that each end with "!" ("?" ends a deleted
    'record). Written as tab-delimited text with the field names in the first row.
    Public Function rec2dat(ByVal rec As String, ByVal txt As String) As Boolean
        Dim names As New List(Of String), widths As New List(Of Integer)
        Dim s As String, d As String, ends As String, rcd As String = "", x() As String, o() As String
        Dim nf As Integer, rl As Integer = 0, i As Integer, pos As Integer
        Try
            Using sr As New StreamReader(rec, Encoding.GetEncoding(rencode))
                nf = Val(Split(Trim(sr.ReadLine()), " ")(0))
                If nf <= 0 Then Return False
                For i = 1 To nf
                    x = Split(StrmultipleSpace2oneSpace(Trim(sr.ReadLine())), " ")
                    'fields of width 0 are only text on the entry form
                    If Val(x(7)) > 0 Then
                        names.Add(x(0).Trim("#"c, "{"c, "}"c, "^"c, "~"c))
                        widths.Add(Val(x(7)))
                        rl += Val(x(7))
                    End If
                Next
                Using sw As New StreamWriter(txt, False, Encoding.GetEncoding(rencode))
                    sw.WriteLine(Join(names.ToArray, vbTab))
                    ReDim o(names.Count - 1)
                    Do While sr.Peek <> -1
                        s = sr.ReadLine()
                        If s = "" Then Continue Do
                        ends = Right(s, 1)
                        If InStr("!?^", ends) > 0 Then d = Left(s, Len(s) - 1) Else d = s
                        rcd &= d
                        If Len(rcd) >= rl Or Len(d) < 78 Then
                            If ends <> "?" Then
                                rcd = rcd.PadRight(rl)
                                pos = 1
                                For i = 0 To names.Count - 1
                                    o(i) = Trim(Mid(rcd, pos, widths(i)))
                                    pos += widths(i)
                                Next
                                sw.WriteLine(Join(o, vbTab))
                            End If
                            rcd = ""
                        End If
                    Loop
                End Using
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Format for readEPD(inFile,"<fmt>") in the codes of d3_dtadd.getDLM: TAB, CSV or TXT by the
    'delimiter, then "." and the number of lines above the header line, which is taken to be the
    'line just before the first data line. "" when the delimiter has no code.
    Public Function getCode4Import(ByVal firstDataLine As Integer, ByVal nLines As Integer, ByVal colNames() As String, ByVal delim As String, ByVal lastCol As Integer, ByVal dropCols As String, ByVal sep As String, ByVal colNames2() As String) As String
        Dim f As String = ""
        If delim = vbTab Then f = "TAB"
        If delim = "," Then f = "CSV"
        If delim = " " Then f = "TXT"
        If f = "" Or lastCol < 1 Then Return ""
        If firstDataLine > 2 Then f = f & "." & (firstDataLine - 2)
        Return f
    End Function
#End Region

#Region " R scripts "
    'a0.wkpath\mycode\mycode.R: the project data with its data steps and derived variables, to go on with in Rgui
    Public Sub wrtMyCode()
        If Not Directory.Exists(a0.wkpath & "\mycode") Then Directory.CreateDirectory(a0.wkpath & "\mycode")
        all_Rfunction.wrtRDataSteps("mycode", a0.wkpath & "\mycode\mycode.R", False, True)
    End Sub

    'R_HOME\etc\Rprofile.site of msdpath\<Rver> gets a line that puts the private library first
    Public Sub chkWrtRprofile(ByVal Rver As String)
        Dim etc As String = a0.msdpath & "\" & Rver & "\etc"
        Dim libline As String = ".libPaths(""" & Replace(a0.msdpath & "\" & Rver & "\library", "\", "/") & """)"
        If Not Directory.Exists(etc) Then Exit Sub
        If IO.File.Exists(etc & "\Rprofile.site") AndAlso InStr(IO.File.ReadAllText(etc & "\Rprofile.site"), libline) > 0 Then Exit Sub
        IO.File.AppendAllText(etc & "\Rprofile.site", vbCrLf & libline & vbCrLf)
    End Sub

    'After a0.readdst of an opened project: every derived variable nv+1..nnv must have its own
    'distribution block (a0.ReadNewVarDst puts them after a0.nvt). Lists those without one.
    Public Function chkNewVar() As String
        Dim s As String = "", nm As String
        For i As Integer = a0.nv + 1 To a0.nnv
            If a0.vtxt(i) > "" Then
                nm = Split(a0.vtxt(i), Chr(0))(0)
                If a0.bgn(i) <= a0.nvt Or a0.edn(i) < a0.bgn(i) OrElse StrComp(Split(Trim(a0.vt(a0.bgn(i))), " ")(0), nm, CompareMethod.Text) <> 0 Then
                    s = s & " " & nm
                End If
            End If
        Next
        If s = "" Then Return ""
        Return "The distribution of these derived variables could not be computed, please check them:" & vbCrLf & Trim(s)
    End Function

    'A condition or expression as typed, in R: "=" compares ("=="), "<>" is "!=", AND/OR/NOT
    'are & | !. Quoted text is kept as it is; R operators (==, !=, <=, >=, &, |, !) pass unchanged.
    '"" for empty input and for unmatched brackets or quotes. flag: every caller gives True.
    Public Function txt2Rformula(ByVal expr As String, ByVal flag As Boolean) As String
        Dim s As String = Trim(expr), r As String = "", c As String, q As String = "", w As String
        Dim i As Integer = 1, j As Integer, nb As Integer = 0
        If s = "" Then Return ""
        Do While i <= Len(s)
            c = Mid(s, i, 1)
            If q <> "" Then
                r &= c : i += 1
                If c = q Then q = ""
            ElseIf c = """" Or c = "'" Then
                q = c : r &= c : i += 1
            ElseIf c Like "[A-Za-z._]" Then
                j = i
                Do While j <= Len(s) AndAlso Mid(s, j, 1) Like "[A-Za-z0-9._]"
                    j += 1
                Loop
                w = Mid(s, i, j - i)
                Select Case UCase(w)
                    Case "AND" : w = "&"
                    Case "OR" : w = "|"
                    Case "NOT" : w = "!"
                End Select
                r &= w : i = j
            ElseIf Mid(s, i, 2) = "<>" Then
                r &= "!=" : i += 2
            ElseIf c = "=" Then
                If Mid(s, i + 1, 1) = "=" Then
                    r &= "==" : i += 2
                ElseIf Right(r, 1) <> "" AndAlso InStr("<>!", Right(r, 1)) > 0 Then
                    r &= "=" : i += 1
                Else
                    r &= "==" : i += 1
                End If
            Else
                If c = "(" Then nb += 1
                If c = ")" Then nb -= 1
                If nb < 0 Then Return ""
                r &= c : i += 1
            End If
        Loop
        If nb <> 0 Or q <> "" Then Return ""
        Return r
    End Function
#End Region
End Module
