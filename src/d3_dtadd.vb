' Collects extra data files to combine with the current data file, either appending records (table
' index ending in 1) or merging by an ID variable (ending in 2). loadform takes the mode from that
' last digit and makes the current file the fixed first list row. When given a stored step number,
' it also restores the list, ID, options and output name from the step's Chr(0)-separated
' settings. Browse, delete and context-menu handlers edit the list; in merge mode each row carries
' an output-ID flag of 1, 0 or dot. On OK, each extra file is classified by its extension or by
' getDLM's delimiter sniffing, and the results are joined into strtdvset with matching names in
' strtdparm before saveDtmg and the code writer run.
Imports System.IO

Public Class d3_dtadd
    ''' <summary>
    ''' thisDtmgNumber is the stored step being edited; loadform restores settings only when it is
    ''' above zero.
    ''' </summary>
    Public thisDtmgNumber, thisTableIndex As Integer
    ''' <summary>
    ''' strtdvset and strtdparm are built together in btnOK_Click as parallel Chr(0)-joined lists,
    ''' values and names in the same order: othdata, id, set, outfile, idcompress, othfmt.
    ''' </summary>
    Public strtdvset, strtdparm, sasmacLsbName As String

    ''' <summary>
    ''' app is the mode (1 append, 2 merge), tlp alternates the list tooltip between shown and
    ''' hidden, and ndata is the list row count taken at OK.
    ''' </summary>
    Dim app, tlp, ndata As Integer
    ''' <summary>
    ''' dtname holds the extra file paths joined by "|" and ssdFmt their formats joined by spaces,
    ''' both in list order so the two stay aligned.
    ''' </summary>
    Dim nodeTxt, ssdFmt, dtname As String

    Public Sub loadform(ByVal importDtmgNumber As Integer, ByVal tbname As String, ByVal tbidx As Integer)
        thisTableIndex = tbidx
        sasmacLsbName = tbname
        lstdata.Items.Clear()
        ' Last decimal digit of the table index, e.g. tbidx 42 gives 42 - 4*10 = 2, so merge mode.
        app = tbidx - Int(tbidx / 10) * 10
        MainFrame.curFormObj = Me
        thisDtmgNumber = importDtmgNumber
        tlp = 0

        nodeTxt = ""

        Dim i As Integer
        Dim strdt, str As String
        Dim itemx As ListViewItem
        ' Row 0 is always the current data file; the delete handlers refuse index 0 and
        ' btnOK_Click starts its file loop at 1.
        itemx = New ListViewItem(a0.ssdname & " (current data file)")
        If app = 1 Then
            itemx.SubItems.Add(" ")
        Else
            itemx.SubItems.Add(".")
        End If
        lstdata.Items.Add(itemx)

        Call addVar2Cbx(cbxid, 2, False)

        If app = 1 Then
            txtoutdata.Text = a0.ssdname & "_append"
        ElseIf app = 2 Then
            txtoutdata.Text = a0.ssdname & "_update"
        End If
        If app = 1 Then
            lbltitle.Text = "Append data files (combine records)"
            lstdata.Columns(1).Text = " "
            txtoutputnotes.Visible = False
            btnchgoutput.Visible = False
            chkcommonvar.Visible = True
            chkcommonvar.Checked = True

            cbxid.Text = ""
            cbxid.Enabled = False
            chkidcompress.Enabled = False
        Else
            lbltitle.Text = "Merge/update data files (combine variables)"
            lstdata.Columns(1).Text = "Output ID"
            txtoutputnotes.Visible = True
            btnchgoutput.Visible = True
            chkcommonvar.Visible = False
            cbxid.Enabled = True
            chkidcompress.Enabled = True
            chkidcompress.Checked = True
        End If

        ' With On Error Resume Next, a failing statement is skipped, so a short or malformed
        ' stored record leaves the remaining controls at the defaults set above. Fields read: 0
        ' file list, 1 ID, 2 set string, 3 output name, 4 compression, in the order btnOK_Click
        ' writes them.
        If importDtmgNumber > 0 Then
            On Error Resume Next

            Dim tdty As String = Split(a0.strtdtitle(importDtmgNumber), Chr(0))(1)
            Dim strval() As String = Split(a0.strtdvset(importDtmgNumber), Chr(0))
            nodeTxt = tdty
            lstdata.Items.Clear()
            Dim outid, outids As String
            outid = ""
            ' In merge mode the set string has one flag per row: character 1 for the current file,
            ' character i+2 for extra file i, with "2" shown as ".". E.g. "21.0" gives current
            ' ".", then files "1", ".", "0".
            outids = Mid(Trim(strval(2)), 1, 1)
            itemx = New ListViewItem(a0.ssdname & " (current data file)")
            If app = 2 Then
                itemx.SubItems.Add(Replace(outids, "2", ".", 1, -1))
            Else
                itemx.SubItems.Add(" ")
            End If

            lstdata.Items.Add(itemx)
            Dim aa As String()
            ' Paths are split on "|", the separator btnOK_Click uses when it joins dtname.
            aa = Split(allsubs.StrmultipleSpace2oneSpace(strval(0).Trim), "|")

            For i = 0 To UBound(aa)
                itemx = New ListViewItem(aa(i))
                If app = 2 Then
                    itemx.SubItems.Add(Replace(Mid(strval(2), i + 2, 1), "2", ".", 1, -1))
                Else
                    itemx.SubItems.Add(" ")
                End If
                lstdata.Items.Add(itemx)
            Next

            strdt = strval(1)
            Call varname2cbxtext(strdt, cbxid)

            If app = 1 Then
                ' In append mode the set field holds "T" or "F" for the common-variables option
                ' instead of per-file flags.
                If strval(2) = "T" Then
                    chkcommonvar.Checked = True
                Else
                    chkcommonvar.Checked = False
                End If
            End If
            txtoutdata.Text = strval(3)

            ' A stored 0 clears ID compression; any other value checks it.
            If strval(4) = 0 Then
                chkidcompress.Checked = False
            Else
                chkidcompress.Checked = True
            End If
        End If
    End Sub

    Private Sub me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        btnchgoutput.Visible = False
        MainFrame.curFormObj = Me
    End Sub

    Private Sub btnbrowstothdata_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbrowstothdata.Click
        Dim new0 As Integer
        Dim str As String
        new0 = 0
        MainFrame.OpenFileDialog1.FileName = ""
        str = "Text file(*.csv,*.txt,*.dat,*.xls,*.xlsx)|*.xls;*.xlsx;*.csv;*.dat;*.txt"
        str = str & "|SPSS data(*.sav)|*.sav|Empower data(*.epd)|*.epd|R data (*.Rdata)|*.Rdata"
        str = str & "|SAS dataset(*.sas7bdat)|*.sas7bdat"
        str = str & "|epidata (*.rec)|*.rec"
        str = str & "|All file (*.*)|*.*"

        MainFrame.OpenFileDialog1.Filter = str
        MainFrame.OpenFileDialog1.Multiselect = True
        MainFrame.OpenFileDialog1.ShowDialog()

        Dim i As Integer
        Dim zfName As String

        For Each zfName In MainFrame.OpenFileDialog1.FileNames
            new0 = 0
            ' The current data file itself and blank names are never added; the path comparison
            ' ignores case.
            If zfName = "" Or StrComp(zfName, a0.ssdpath & "\" & a0.ssdname, vbTextCompare) = 0 Then
                new0 = 1
            End If

            ' Duplicate check runs over the extra rows only, starting at index 1.
            For i = 1 To lstdata.Items.Count - 1
                If StrComp(zfName, lstdata.Items(i).SubItems(0).Text, vbTextCompare) = 0 Then
                    new0 = 1 'do not allow repeated file
                End If
            Next

            If new0 = 0 Then
                Dim itemx As ListViewItem
                itemx = New ListViewItem(zfName)
                ' New rows in merge mode start with the "." flag (IDs may or may not be present).
                If app = 2 Then
                    itemx.SubItems.Add(".")
                Else
                    itemx.SubItems.Add(" ")
                End If
                lstdata.Items.Add(itemx)
            End If
        Next
    End Sub

    Private Sub lstdata_mouseup(ByVal sender As System.Object, ByVal e As MouseEventArgs) Handles lstdata.MouseUp
        ' Menu appears only for a single selected row on right click; the "Set output IDs option
        ' to:" entry has no handler and acts as a heading.
        If lstdata.SelectedItems.Count = 1 AndAlso e.Button = MouseButtons.Right Then
            Dim clsContextMenuVar As New ContextMenuStrip
            clsContextMenuVar.Items.Add("Delete", Nothing, AddressOf removeSelectData)
            If app = 2 Then
                clsContextMenuVar.Items.Add("Set output IDs option to:")
                clsContextMenuVar.Items.Add(" 1 : IDs in output data must be in this data file", Nothing, AddressOf setoutid21)
                clsContextMenuVar.Items.Add(" 0 : IDs in output data must not be in this data file", Nothing, AddressOf setoutid20)
                clsContextMenuVar.Items.Add(" . : IDs in output may or may not be in this data file", Nothing, AddressOf setoutid2m)
            End If
            clsContextMenuVar.Show(Cursor.Position, ToolStripDropDownDirection.Default)
        End If
    End Sub


    Sub removeSelectData()
        ' Row 0, the current file, cannot be removed.
        If lstdata.SelectedIndices(0) <> 0 Then lstdata.SelectedItems.Item(0).Remove()
    End Sub

    ''' <summary>
    ''' The three setters write the flag of the first selected row; both callers run them only when
    ''' exactly one row is selected.
    ''' </summary>
    Sub setoutid21()
        lstdata.Items(lstdata.SelectedIndices(0)).SubItems(1).Text = "1"
    End Sub

    Sub setoutid20()
        lstdata.Items(lstdata.SelectedIndices(0)).SubItems(1).Text = "0"
    End Sub

    Sub setoutid2m()
        lstdata.Items(lstdata.SelectedIndices(0)).SubItems(1).Text = "."
    End Sub


    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Me.Close()
        MainFrame.Show()
        MainFrame.Focus()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Merge mode needs an ID, and both modes need at least one extra file besides row 0.
        If app = 2 And cbxid.Text.Trim = "" Then
            MsgBox("Subject ID must be specified!")
            Exit Sub
        End If
        If lstdata.Items.Count < 2 Then
            MsgBox("Please enter other data file name")
            Exit Sub
        End If

        ' The ID name is the uppercased text before the first colon, e.g. "id : label" becomes
        ' "ID".
        Dim idvname As String = Trim(Split(cbxid.Text.ToUpper, ":")(0))

        ndata = lstdata.Items.Count
        '--Find out the type of each dataset
        Dim ssdOut, ssdIdxout As String
        ' The current file's flag becomes "2" when blank or ".", so ssdOut always begins with
        ' exactly one character for row 0.
        ssdOut = lstdata.Items(0).SubItems(1).Text.Trim
        If ssdOut = "" Then
            ssdOut = "2"
        ElseIf ssdOut = "." Then
            ssdOut = "2"
        End If

        Dim str As String
        Dim strfmat As String
        str = ""
        strfmat = ""
        dtname = ""
        ssdFmt = ""
        Dim i As Integer
        ' Rows with blank names are skipped entirely, so dtname, ssdOut and ssdFmt each gain one
        ' entry per non-blank file and stay aligned.
        For i = 1 To ndata - 1
            str = lstdata.Items(i).SubItems(0).Text.Trim
            If str > "" Then
                strfmat = lstdata.Items(i).SubItems(1).Text.Trim
                If strfmat = "" Then
                    strfmat = "."
                End If
                str = str.Replace("\", "/")
                Dim fext As String = fname2extension(str).ToString.ToUpper
                Dim ssdFmt0 As String = ""
                ' REC files are converted to a tab-delimited .txt beside the original, and that
                ' text file's path goes into dtname; fext stays "REC", so the format recorded is
                ' TAB.
                If fext = "REC" Then
                    Dim outfile As Object
                    outfile = fname2pname(str) & ".txt"
                    If rec2dat(str, outfile) Then
                        MsgBox(str & " was converted to: " & outfile & " (tab delimited)")
                        str = outfile
                    Else
                        MsgBox(str & " could not be converted to text file!")
                        Exit Sub
                    End If
                End If

                If dtname = "" Then
                    dtname = str
                Else
                    dtname = dtname & "|" & str
                End If
                ' Blank flags were turned into ".", so each file adds exactly one character to the
                ' set string.
                ssdOut = ssdOut & strfmat
                If fext = "EPD" Then
                    ssdFmt0 = "EPD"
                ElseIf fext = "REC" Then
                    ssdFmt0 = "TAB"
                ElseIf fext = "RDATA" Then
                    ssdFmt0 = "RDATA"
                ElseIf fext = "SAV" Then
                    ssdFmt0 = "SAV"
                ElseIf fext = "SAS7BDAT" Then
                    ssdFmt0 = "SAS7BDAT"
                ElseIf fext = "XPT" Then
                    ssdFmt0 = "XPT"
                Else
                    ' Any other extension is sniffed as delimited text and checked for the ID
                    ' column; an empty result stops the whole OK action with a message.
                    ssdFmt0 = getDLM(str, idvname)
                End If
                If ssdFmt0.Trim = "" Then
                    MsgBox("Could not read: " & str)
                    Exit Sub
                End If
                If ssdFmt = "" Then
                    ssdFmt = ssdFmt0
                Else
                    ssdFmt = ssdFmt & " " & ssdFmt0
                End If
            End If
        Next

        Dim ssdname = fname2name(txtoutdata.Text)
        ' Append mode replaces the whole set string with "T" or "F", dropping the per-row flags
        ' gathered above.
        If app = 1 Then
            If chkcommonvar.Checked Then
                ssdOut = "T"
            Else
                ssdOut = "F"
            End If
        End If

        Dim namex(5), vtxt(5) As String
        namex(0) = "othdata" : vtxt(0) = dtname
        namex(1) = "id" : vtxt(1) = idvname
        namex(2) = "set" : vtxt(2) = ssdOut
        namex(3) = "outfile" : vtxt(3) = ssdname
        namex(4) = "idcompress" : vtxt(4) = 1
        If chkidcompress.Checked = False Then
            vtxt(4) = 0
        End If
        namex(5) = "othfmt" : vtxt(5) = ssdFmt
        strtdvset = Join(vtxt, Chr(0))
        strtdparm = Join(namex, Chr(0))

        ' The code for this step is written only when saveDtmg returns True.
        If saveDtmg(ssdname) Then MainFrame.wrtCode4theDtmgNumber(thisDtmgNumber)
    End Sub

    Private Sub lstdata_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstdata.SelectedIndexChanged
        ' Each selection change flips between showing the selected file's full path as a tooltip
        ' and hiding it.
        If tlp = 0 Then
            ToolTip1.Show(lstdata.SelectedItems(0).SubItems(0).Text, lstdata)
            tlp = 1
        Else
            ToolTip1.Hide(lstdata)
            tlp = 0
        End If
    End Sub

    Private Sub btndeldata_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btndeldata.Click
        If lstdata.SelectedItems.Count = 1 Then
            If lstdata.SelectedIndices(0) <> 0 Then

                lstdata.SelectedItems.Item(0).Remove()
            End If
        End If
    End Sub

    Private Sub btnchgoutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnchgoutput.Click
        ' Cycles the selected row's flag: 0 to ".", 1 to 0, anything else (including ".") to 1;
        ' append mode and anything but a single selection do nothing.
        If app = 1 Or lstdata.SelectedItems.Count <> 1 Then
        Else
            If lstdata.SelectedItems(0).SubItems(1).Text = "0" Then
                setoutid2m()
            ElseIf lstdata.SelectedItems(0).SubItems(1).Text = "1" Then
                setoutid20()
            Else
                setoutid21()
            End If
        End If
    End Sub

    Private Sub txtoutdata_TextChanged(ByVal sender As System.Object, ByVal e1 As System.EventArgs) Handles txtoutdata.TextChanged
        ' Normalizes the output name only when the box is not focused, such as when loadform sets
        ' it, so typing by the user is not rewritten keystroke by keystroke.
        If txtoutdata.Focused = False Then
            txtoutdata.Text = allsubs.str2ssdname(fname2name(txtoutdata.Text.Trim), "D")
        End If
    End Sub

    Private Sub btnaboutme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnaboutme.Click
        allsubs.showHelp(Me.Name.ToString.Trim)
    End Sub

    ''' <summary>
    ''' Returns a format code: TAB, CSV or TXT, plus "1" if header fields are single-quoted and/or
    ''' "2" if double-quoted, or CSV1/CSV2/TXT1/TXT2 from quote-delimiter detection, and ".n" for n
    ''' leading blank lines. Returns "" when the file is missing, no delimiter fits or the ID column
    ''' is absent.
    ''' </summary>
    Function getDLM(ByVal ifile As String, Optional ByVal idvname4chk As String = "") As String
        getDLM = ""
        If Not System.IO.File.Exists(ifile) Then
            Exit Function
        End If

        Dim dtIn As StreamReader = New System.IO.StreamReader(ifile, System.Text.Encoding.GetEncoding(rencode))
        Dim str1, str2, ssdFmt, str3 As String
        Dim a(10) As String
        Dim nline As Integer = 0
        Dim nl2 As Integer
        Dim nc1, nc2, nq1, nq2, nqqnote As Integer

        ' Leading blank lines are skipped and counted in nline so the caller knows how many to
        ' skip before the header.
        str3 = Trim(dtIn.ReadLine)
        While str3 = "" And dtIn.Peek <> -1
            nline = nline + 1
            str3 = Trim(dtIn.ReadLine)
        End While


        nl2 = 1
        str1 = ""
        nc1 = 0
        nc2 = 1
        nq1 = 0
        nq2 = 0
        a(1) = str3
        ' Keeps the header in a(1) plus up to 9 more non-blank lines. Each pass checks the line
        ' already held for quotes before reading the next one.
        While dtIn.Peek <> -1 And nl2 < 10
            If InStr(a(nl2), Chr(34), CompareMethod.Text) > 0 Then nq1 = 1
            If InStr(a(nl2), Chr(39), CompareMethod.Text) > 0 Then nq2 = 1
            nl2 = nl2 + 1
            a(nl2) = dtIn.ReadLine
            ' A blank line is not kept: the index steps back and the next read overwrites that
            ' slot.
            If Trim(a(nl2)) = "" Then nl2 = nl2 - 1
        End While
        dtIn.Close()
        ' Delimiter is chosen from the header by precedence: tab, then comma, then space; none of
        ' them means the file is unreadable.
        If InStr(a(1), vbTab) Then
            str1 = vbTab
        ElseIf InStr(a(1), ",") Then
            str1 = ","
        ElseIf InStr(a(1), " ") Then
            str1 = " "
        Else
            Exit Function
        End If
        Dim nqq As Integer = 0
        ' nc1 is the header's field count minus one, e.g. "id,age,sex" gives 2; every sampled row
        ' must give the same count.
        nc1 = UBound(Split(a(1), str1))
        For j = 2 To nl2
            nc2 = UBound(Split(a(j), str1))
            If nc1 <> nc2 Then nqq = 1
        Next
        ' On a mismatch, tab gives up, comma is retried as space, and space is retried as comma.
        If nqq = 1 Then
            If str1 = vbTab Then
                Exit Function
            ElseIf str1 = "," Then
                str1 = " "
                nqq = 0
                nc1 = UBound(Split(a(1), str1))
                For j = 2 To nl2
                    nc2 = UBound(Split(a(j), str1))
                    If nc1 <> nc2 Then nqq = 1
                Next
            ElseIf str1 = " " Then
                str1 = ","
                nqq = 0
                nc1 = UBound(Split(a(1), str1))
                For j = 2 To nl2
                    nc2 = UBound(Split(a(j), str1))
                    If nc1 <> nc2 Then nqq = 1
                Next
            End If
        End If
        ' If counts still differ, quoted separators are tried, but only when some sampled line
        ' held a quote.
        If nqq = 1 Then
            If (nq2 = 0 And nq1 = 0) Then
                Exit Function
            End If

            If nq1 = 1 Then
                str1 = Chr(34) & "," & Chr(34)
                nqq = 0
                ' A quote-comma-space-quote separator is first reduced to quote-comma-quote, so
                ' "a", "b" and "a","b" count alike.
                nc1 = UBound(Split(Replace(a(1), Chr(34) & ", " & Chr(34), str1), str1))
                For j = 2 To nl2
                    nc2 = UBound(Split(Replace(a(j), Chr(34) & ", " & Chr(34), str1), str1))
                    If nc1 <> nc2 Then nqq = 1
                Next
                If nqq = 0 Then
                    getDLM = "CSV2"
                    Exit Function
                End If
                str1 = Chr(34) & " " & Chr(34)
                nqq = 0
                nc1 = UBound(Split(a(1), str1))
                For j = 2 To nl2
                    nc2 = UBound(Split(a(j), str1))
                    If nc1 <> nc2 Then nqq = 1
                Next
                If nqq = 0 Then
                    getDLM = "TXT2"
                    Exit Function
                End If
            End If

            If nq2 = 1 Then
                str1 = Chr(39) & "," & Chr(39)
                nqq = 0
                nc1 = UBound(Split(Replace(a(1), Chr(39) & ", " & Chr(39), str1), str1))
                For j = 2 To nl2
                    nc2 = UBound(Split(Replace(a(j), Chr(39) & ", " & Chr(39), str1), str1))
                    If nc1 <> nc2 Then nqq = 1
                Next
                If nqq = 0 Then
                    getDLM = "CSV1"
                    Exit Function
                End If

                str1 = Chr(39) & " " & Chr(39)
                nqq = 0
                nc1 = UBound(Split(a(1), str1))
                For j = 2 To nl2
                    nc2 = UBound(Split(a(j), str1))
                    If nc1 <> nc2 Then nqq = 1
                Next
                If nqq = 0 Then
                    getDLM = "TXT1"
                    Exit Function
                End If
            End If
        End If

        ' This local ssdFmt hides the form's field of the same name, so only the returned value
        ' carries the result.
        ssdFmt = ""
        If str1 = vbTab Then ssdFmt = "TAB"
        If str1 = "," Then ssdFmt = "CSV"
        If str1 = " " Then ssdFmt = "TXT"

        ' Quotes (single, then double) count only when the header has exactly two per field, e.g.
        ' 'a','b','c' has nc1 = 2 and 6 quotes.
        If nq2 = 1 Then
            nc1 = UBound(Split(a(1), str1))
            If Len(a(1)) - Len(Replace(a(1), Chr(39), "")) <> 2 * nc1 + 2 Then
                nq2 = 0
            End If
        End If

        If nq1 = 1 Then
            nc1 = UBound(Split(a(1), str1))
            If Len(a(1)) - Len(Replace(a(1), Chr(34), "")) <> 2 * nc1 + 2 Then
                nq1 = 0
            End If
        End If
        ' Suffix order is 1 then 2, e.g. a comma file with double-quoted header fields gives
        ' "CSV2".
        If nq2 = 1 And ssdFmt > "" Then
            ssdFmt = ssdFmt & "1"
        End If
        If nq1 = 1 And ssdFmt > "" Then
            ssdFmt = ssdFmt & "2"
        End If
        ' E.g. three blank lines before the header turn "CSV" into "CSV.3".
        If nline > 0 And ssdFmt > "" Then ssdFmt = ssdFmt & "." & nline

        ' The ID is looked up in the header with quotes removed, split on the chosen delimiter and
        ' compared without case; if it is missing the file is reported and "" is returned.
        If idvname4chk > " " Then
            Dim str4, aa() As String
            str4 = Replace(a(1), Chr(39), "")
            str4 = Replace(str4, Chr(34), "")
            aa = Split(str4, str1)
            Dim new0, i As Integer
            new0 = 0
            For i = 0 To UBound(aa)
                If StrComp(idvname4chk, aa(i), vbTextCompare) = 0 Then
                    new0 = 1
                    Exit For
                End If
            Next
            If new0 = 0 Then
                MsgBox(ifile & " does not have ID variable: " & idvname4chk)
                ssdFmt = ""
            End If
        End If

        getDLM = ssdFmt
    End Function
End Class
