''' <summary>
''' A form that loads a delimited text file, or pasted clipboard text, into a line list held in
''' txtline and lsttxtline, and turns it into columns shown in the lvw listview. The user picks a
''' header line, a first data line and an optional last data line. setvarname or setobs1 builds the
''' columns through showlvwColumn, and showdata then parses rows into lvw. Columns can be hidden or
''' retitled. save2new either writes a tab-delimited file from the listview or from the source file,
''' or builds import code for the untouched original. When projAction is 0, it then closes the form
''' and calls a1_newproject.getData2dst.
''' </summary>
Public Class dlm2Data
    ''' <summary>
    ''' txtfname holds the loaded file path. Empty means the lines came from the clipboard or
    ''' nothing is loaded, and many branches key on that.
    ''' </summary>
    Dim txtfname, outxlsname As String
    Dim projAction As Integer
    ''' <summary>
    ''' varline, obs1line and lastline are txtline indexes. -1 means no header or first line is set,
    ''' and a lastline of 0 means all read lines are used.
    ''' </summary>
    Dim varline As Integer
    Dim obs1line As Integer
    Dim lastline As Integer
    ''' <summary>
    ''' linesRead is the upper index of txtline, not a count; -1 means no lines.
    ''' </summary>
    Dim linesRead As Integer
    Dim txtdelim As String
    ''' <summary>
    ''' varname is 1-based to match listview columns 1..nInputCol; slot 0 is not used.
    ''' </summary>
    Dim varname(2000) As String                 ' variable name
    ''' <summary>
    ''' Zero-based lines, kept parallel to the lsttxtline items, so a selected list index is also a
    ''' txtline index.
    ''' </summary>
    Dim txtline() As String
    ''' <summary>
    ''' Space-separated listview column indexes hidden by deleteColumn, such as " 2 5". Membership
    ''' is tested by searching for " j " in delColumns &amp; " ".
    ''' </summary>
    Dim delColumns As String
    ''' <summary>
    ''' False only when a large file was cut off at 1000 lines. That makes setobsn ask first, and
    ''' lets save2new stream from the file instead.
    ''' </summary>
    Dim readAll As Boolean
    Dim overwrite As Boolean
    Dim rowChanged As Boolean               ' change from listview back to new file
    ''' <summary>
    ''' Either flag, or an empty txtfname, makes menuSave, enableSave and save2new write a new file
    ''' rather than reuse the original.
    ''' </summary>
    Dim fldChange As Boolean                 ' change quoted delimiter
    Dim nOutCol As Integer                      ' number of output column
    Dim nInputCol As Integer                    ' # of original number of coluimn
    ''' <summary>
    ''' Index of the header last clicked. The deleteColumn and changeName menu callbacks act on it.
    ''' </summary>
    Dim sltcolumn As Integer

    Private Sub mybase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form takes 90% of the working area and is then placed in its bottom-right corner.
        Me.Width = Screen.PrimaryScreen.WorkingArea.Width * 0.9
        Me.Height = Screen.PrimaryScreen.WorkingArea.Height * 0.9

        ' Example: a 1100-wide area gives 990, which is below 1080, so the width is raised to
        ' 1050.
        If Me.Width < 1080 And Screen.PrimaryScreen.WorkingArea.Width >= 1050 Then Me.Width = 1050
        If Me.Height < 750 And Screen.PrimaryScreen.WorkingArea.Height >= 750 Then Me.Height = 750

        Me.SetDesktopLocation(Screen.PrimaryScreen.WorkingArea.Width - Me.Width, Screen.PrimaryScreen.WorkingArea.Height - Me.Height)
        txtfname = ""
        overwrite = False
        rowChanged = False
        fldChange = False
        inCols.Text = ""
        outCols.Text = ""
        outRecords.Text = ""
    End Sub

    ''' <summary>
    ''' Resets the input side: the line list, the column count, the file name and the change flags.
    ''' </summary>
    Sub initialRead(ByVal idx As Integer)
        lsttxtline.Items.Clear()
        nInputCol = 0
        readAll = False
        txtfname = ""
        rowChanged = False
        fldChange = False
        inFname.Text = ""
    End Sub

    ''' <summary>
    ''' Resets the output side. Clearing txtdelim lets the next showlvwColumn detect the delimiter
    ''' again, and clearing lvw columns reopens the delimiter menu items.
    ''' </summary>
    Sub initialSave(ByVal idx As Integer)
        txtdelim = ""
        varline = -1 : obs1line = -1 : lastline = 0
        nOutCol = 0 : delColumns = ""
        outRecords.Text = ""
        menuOfname.Visible = False
        lvw.Items.Clear() : lvw.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Reads thetxtfile into txtline and lsttxtline. An empty name only resets state and picks a
    ''' default output name.
    ''' </summary>
    Sub loadTxtFile(ByVal thetxtfile As String, ByVal action As Integer)
        Dim reader0 As IO.StreamReader

        projAction = action
        inFname.Text = thetxtfile
        ' Reopening the current file (case-insensitive match) keeps all selections and skips the
        ' read.
        If (StrComp(thetxtfile, txtfname, vbTextCompare) = 0 And thetxtfile > "") Then Exit Sub
        If thetxtfile > "" Then

            If Not IO.File.Exists(thetxtfile) Then
                MsgBox("File not exist!") : Exit Sub
            End If

            Dim fileopen As Boolean = False
            ' A failure while opening the reader, such as a file locked elsewhere, jumps to 100
            ' with fileopen still False.
            On Error GoTo 100
            reader0 = New IO.StreamReader(thetxtfile, System.Text.Encoding.GetEncoding(rencode))
            fileopen = True
100:
            If Not fileopen Then
                MsgBox("File is open, please close it and read it again!")
                ' For projAction 2 or more the form stays open; otherwise it closes.
                If projAction >= 2 Then Exit Sub    ' 2: SSD, create tmp SSD; 3: add more variabels to a data set
                Me.Close() : Exit Sub
            End If

            Call initialRead(projAction) : Call initialSave(projAction)
            txtfname = thetxtfile
            ' The default output sits beside the input, named after it with "_new.xls".
            outxlsname = fname2name(thetxtfile) & "_new.xls"
            txtline = Nothing
            readAll = False
            Dim fi As New IO.FileInfo(thetxtfile)

            If fi.Length > 1000000 Then
                Dim nlinefileread As Integer = 0
                ' The array grows in steps. It starts with 1001 slots, goes to 10001 once 1001
                ' lines are read, then to 100001, and past 100000 lines it grows one slot per
                ' line.
                ReDim txtline(1000)
                While reader0.Peek <> -1
                    txtline(nlinefileread) = reader0.ReadLine()
                    lsttxtline.Items.Add(txtline(nlinefileread))
                    nlinefileread += 1
                    ' The prompt appears once. Yes sets readAll, so the test stays false
                    ' afterwards.
                    If nlinefileread = 1000 And Not readAll Then
                        If MsgBox("File is too big, 1000 lines had been read, do you want to read all lines?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                            Exit While
                        Else
                            readAll = True
                        End If
                    End If
                    If nlinefileread > 100000 Then
                        ReDim Preserve txtline(nlinefileread)
                    ElseIf nlinefileread > 10000 Then
                        ReDim Preserve txtline(100000)
                    ElseIf nlinefileread > 1000 Then
                        ReDim Preserve txtline(10000)
                    End If

                    inFname.Text = thetxtfile & " " & nlinefileread & " lines" : StatusStrip1.Refresh()
                End While
                ' The counter is one past the last stored index.
                linesRead = nlinefileread - 1
            Else
                readAll = True
                ' Split is on CR+LF or LF; a trailing line end gives an empty last element, removed
                ' below.
                txtline = Split(Replace(reader0.ReadToEnd, vbCrLf, vbLf), vbLf)
                ' UBound gives the last index, matching the meaning linesRead has on the
                ' line-by-line path.
                linesRead = UBound(txtline)
                For i = 0 To linesRead
                    lsttxtline.Items.Add(txtline(i))
                Next
            End If
            ' Trailing empty lines are removed from the list, and linesRead stops at the last
            ' non-empty line. AndAlso keeps an all-empty file from indexing -1.
            While linesRead >= 0 AndAlso txtline(linesRead) = ""
                lsttxtline.Items.RemoveAt(linesRead) : linesRead = linesRead - 1        'delete white end lines 
            End While
            reader0.Close()
            If readAll Then
                inFname.Text = thetxtfile & " " & lsttxtline.Items.Count & " lines"
            Else
                inFname.Text = thetxtfile & " " & lsttxtline.Items.Count & " lines read"
            End If
            StatusStrip1.Refresh()            ' end reading
        Else
            ' Without a file, projAction 0 and 1 get their own default names; other values keep
            ' the previous outxlsname.
            Call initialRead(projAction)
            Call initialSave(projAction)
            If (projAction = 0) Then
                outxlsname = a0.projname & "_data.xls"
            End If
            If (projAction = 1) Then
                outxlsname = a0.projname & "_tmpadd.xls"
            End If
        End If
        ' The save menu item is refreshed to match the new state.
        enableSave()
    End Sub

    Private Sub getVarname_Click(sender As Object, e As EventArgs) Handles getVarname.Click
        Call setvarname()
    End Sub

    Private Sub getObs1_Click(sender As Object, e As EventArgs) Handles getObs1.Click
        Call setobs1()
    End Sub

    Private Sub getObsn_Click(sender As Object, e As EventArgs) Handles getObsn.Click
        Call setobsn()
    End Sub

    Private Sub clearLines_Click(sender As Object, e As EventArgs) Handles clearLines.Click
        Call delAllLines()
    End Sub

    Private Sub delVarname_Click(sender As Object, e As EventArgs) Handles delVarname.Click
        Call clearvarname()
    End Sub

    ''' <summary>
    ''' Makes the selected line the header. Data rows, the first line and the last line are cleared,
    ''' since they must lie after it.
    ''' </summary>
    Sub setvarname()
        If lsttxtline.SelectedIndex < 0 Then Exit Sub
        lvw.Items.Clear()
        lvw.Columns.Clear()
        varline = lsttxtline.SelectedIndex
        obs1line = -1 : lastline = 0

        showlvwColumn(txtline(varline), False)
    End Sub

    ''' <summary>
    ''' The first data line must be after the header. With no header (varline -1), any selected line
    ''' passes.
    ''' </summary>
    Sub setobs1()
        If lsttxtline.SelectedIndex <= varline Then Exit Sub

        ' Emptying lvw makes showdata restart at obs1line, because n0 comes from the last row's
        ' label.
        lvw.Items.Clear()
        obs1line = lsttxtline.SelectedIndex : lastline = 0
        ' With no header yet, columns are built from this data line as V1..Vn, and varline goes
        ' back to -1.
        If lvw.Columns.Count = 0 Then
            showlvwColumn(txtline(obs1line), True)
            varline = -1
        End If

        Call showdata()
    End Sub

    ''' <summary>
    ''' The last line must be at or after the first data line, and choosing the current last line
    ''' again does nothing.
    ''' </summary>
    Sub setobsn()
        If lsttxtline.SelectedIndex < obs1line Then Exit Sub
        If lsttxtline.SelectedIndex = lastline Then Exit Sub
        ' With a partial read, lines beyond those loaded cannot be chosen, so the user confirms
        ' first.
        If Not readAll Then
            If MsgBox("There are more records in the file, do you want to set the last record?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        End If

        lastline = lsttxtline.SelectedIndex
        Call showdata()
    End Sub

    Sub delAllLines()
        Call initialSave(projAction)
    End Sub

    Sub clearvarname()
        Call initialSave(projAction)            '20.2.7: does every thing too many lines
    End Sub

    ''' <summary>
    ''' Guesses the delimiter in priority order: tab, then comma, then space. It checks the matching
    ''' menu item, and otherwise asks the user. Example: "a b,c" gives a comma. An empty reply
    ''' returns "".
    ''' </summary>
    Function getDelim(ByVal txt As String) As String
        getDelim = ""
        dlmTab.Checked = False : dlmComma.Checked = False : dlmSpace.Checked = False : dlmOther.Checked = False
        If InStr(txt, vbTab) > 0 Then
            dlmTab.Checked = True
            getDelim = vbTab
        ElseIf InStr(txt, ",") > 0 Then
            dlmComma.Checked = True
            getDelim = ","
        ElseIf InStr(txt, " ") > 0 Then
            dlmSpace.Checked = True
            getDelim = " "
        Else
            Dim s As String = InputBox("Please enter the delimiter ===>", "Read text file").Trim
            If s > "" Then
                getDelim = s
                dlmOther.Checked = True : dlmOther.Text = "Other: " & s
            End If
        End If

    End Function
    ''' <summary>
    ''' Picks the character that replaces a delimiter inside quotes: a space for tab or comma, "-"
    ''' for space, and "" for any other delimiter.
    ''' </summary>
    Function setDLMrep(ByVal dlm As String) As String      '' replace delimiter character in quoted
        setDLMrep = ""
        If dlm = vbTab Or dlm = "," Then setDLMrep = " "
        If dlm = " " Then setDLMrep = "-"
    End Function
    ''' <summary>
    ''' Removes each pair of double quotes and replaces the delimiters between them with dlmrep.
    ''' Example with a comma: a,"x,y",b becomes a,x y,b. Any quote found sets fldChange, so saving
    ''' writes a rewritten file.
    ''' </summary>
    Function removeQuotedDlm(ByVal txtline As String, ByVal dlm As String, ByVal dlmrep As String) As String
        Dim i1 As Integer = InStr(1, txtline, """", CompareMethod.Text)
        If i1 = 0 Then
            removeQuotedDlm = txtline : Exit Function
        End If

        fldChange = True                ' this is the method to detect change qaotedDelim
        Dim i2 As Integer = InStr(i1 + 1, txtline, """", CompareMethod.Text)
        Dim s As String = ""
        While i1 > 0 And i2 > 0
            If i2 - i1 = 1 Then
                s = ""
            Else
                s = Mid$(txtline, i1 + 1, i2 - i1 - 1).Replace(dlm, dlmrep)
            End If
            txtline = Mid$(txtline, 1, i1 - 1) & s & Mid$(txtline, i2 + 1)
            ' The search restarts from the start of the line, because the quotes just handled were
            ' dropped.
            i1 = InStr(1, txtline, """", CompareMethod.Text) : i2 = InStr(i1 + 1, txtline, """", CompareMethod.Text)
        End While
        ' A lone unmatched quote becomes dlmrep, and single quotes are removed.
        removeQuotedDlm = txtline.Replace("""", dlmrep).Replace("'", "")
    End Function

    ''' <summary>
    ''' Splits one line into fields to build the listview columns. A header line gives names cleaned
    ''' by str2varname, falling back to "V" plus the position; a data line gives V1..Vn.
    ''' </summary>
    Sub showlvwColumn(ByVal vnametxt As String, ByVal obs1txt As Boolean)
        vnametxt = Trim(vnametxt)
        If vnametxt = "" Then Exit Sub
        ' A delimiter already chosen from the menu is kept; detection runs only when none is set.
        If txtdelim = "" Then
            txtdelim = getDelim(vnametxt)       ' encounter the right variable name id
        End If

        If txtdelim = "" Then
            MsgBox("Please set delimiter first!") : Exit Sub
        End If
        Dim dlmrep As String = setDLMrep(txtdelim)      '' replace delimiter character in quoted
        Dim flds() As String = Split(removeQuotedDlm(vnametxt, txtdelim, dlmrep), txtdelim)
        ' Example: "a,b,c" splits to UBound 2, giving 3 input columns.
        nInputCol = UBound(flds) + 1
        nOutCol = nInputCol
        inCols.Text = "Input columns: " & nInputCol
        outCols.Text = "Output columns: " & nOutCol
        For i = 1 To nInputCol
            If Not obs1txt Then
                varname(i) = str2varname(flds(i - 1), 25, "V", True)
                If varname(i).Trim = "" Then
                    varname(i) = "V" & i
                End If
            Else
                varname(i) = "V" & i
            End If
        Next
        ' Column 0 is a blank-titled column holding row labels, so data columns are 1..nInputCol,
        ' the same numbering used by varname and delColumns.
        lvw.Columns.Clear() : lvw.Columns.Add(" ")
        For i = 1 To nInputCol
            lvw.Columns.Add(varname(i))
        Next
    End Sub

    Sub showdata()
        ' A runtime error in any step is skipped, and execution continues with the next statement.
        On Error Resume Next

        ' n0 is the next txtline index not yet shown, read from the last row's label (blank lines
        ' have no row). Example: obs1line 3 and a last label of 10 gives 13. Only lines from n0 on
        ' are parsed, so showdata appends rather than rebuilds.
        Dim n0 As Integer = obs1line      ' # of lines alread imported
        If lvw.Items.Count > 0 Then n0 = obs1line + CInt(lvw.Items(lvw.Items.Count - 1).Text)
        Dim n1 As Integer = linesRead
        ' The last data line, when set, caps the range at or below the lines read.
        If lastline > 0 Then n1 = Math.Min(n1, lastline)
        Dim dlmrep As String = setDLMrep(txtdelim)
        Dim diffrowstxt As String = ""
        Dim ndiffrows As Integer = 0
        Dim flds() As String
        Dim bline As String = ""                    ' 2.12.7: track the number of blank lines
        Dim nbline As Integer = 0

        ' n1 below n0 means the last line moved up past rows already shown.
        If n1 >= n0 Then
            For i = n0 To n1
                If txtline(i).Trim > "" Then
                    bline = removeQuotedDlm(txtline(i), txtdelim, dlmrep) : flds = Split(bline, txtdelim)
                    Dim lvwi As New ListViewItem(CStr(i - obs1line + 1))
                    For j = 0 To UBound(flds)
                        lvwi.SubItems.Add(flds(j))
                    Next
                    ' Rows whose field count differs from the column count are still added, but
                    ' their labels are listed. An nInputCol of 0 skips the check.
                    If UBound(flds) + 1 <> nInputCol And nInputCol > 0 Then
                        ndiffrows += 1 : diffrowstxt &= " " & (i - obs1line + 1)
                    End If
                    lvw.Items.Add(lvwi)
                Else
                    nbline = nbline + 1
                End If
            Next
        Else
            ' When the last line moves up, rows whose line lies past n1 are removed from the end.
            Do While lvw.Items.Count > 0 AndAlso CInt(lvw.Items(lvw.Items.Count - 1).Text) > n1 - obs1line + 1
                lvw.Items.RemoveAt(lvw.Items.Count - 1)       ' 2.10.29
            Loop
        End If
        If ndiffrows > 0 Then MsgBox(ndiffrows & " lines had different number of fields, line number:" & vbCrLf & diffrowstxt)
        If nbline > 0 Then MsgBox(nbline & " blank lines removed")
        Call enableSave()
    End Sub

    ''' <summary>
    ''' Writes a new file when rows exist and the text was pasted or edited. Otherwise the form
    ''' closes and a1_newproject.getData2dst runs.
    ''' </summary>
    Private Sub menuSave_Click(sender As Object, e As EventArgs) Handles menuSave.Click
        If lvw.Items.Count > 0 And (txtfname = "" Or rowChanged Or fldChange) Then
            Call save2new()
        Else
            Me.Close()              ' 2.7.2: close is good, just click run again if need to re-run it
            Call a1_newproject.getData2dst()
        End If
    End Sub

    ''' <summary>
    ''' Column 0 holds row labels, so clicking it gives an empty menu. Delete is offered only while
    ''' more than one column exists.
    ''' </summary>
    Private Sub lvw_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvw.ColumnClick
        sltcolumn = e.Column                        ' never changed since the first column is blank
        Dim contextMenu3 As New ContextMenuStrip()
        If sltcolumn > 0 Then
            If lvw.Columns.Count > 1 Then contextMenu3.Items.Add("Delete this column", Nothing, AddressOf deleteColumn)
            contextMenu3.Items.Add("Change column title", Nothing, AddressOf changeName)
        End If
        contextMenu3.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub

    ''' <summary>
    ''' The column is hidden at width 0 rather than removed, so column and subitem indexes stay
    ''' aligned with delColumns and colssave.
    ''' </summary>
    Sub deleteColumn()
        If MsgBox("Do you want to delete: " & lvw.Columns(sltcolumn).Text & "?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        nOutCol -= 1
        delColumns = delColumns & " " & sltcolumn
        fldChange = True                            ' 2.9.5: fldChange will allow changing the delimiter
        lvw.Columns(sltcolumn).Width = 0
        outCols.Text = "Output columns: " & nOutCol
    End Sub

    ''' <summary>
    ''' An empty reply, or a name that differs only in case, leaves the title as it is. save2new
    ''' uses these titles as output names.
    ''' </summary>
    Sub changeName()
        Dim s As String = InputBox("Please enter new column title ==>", , lvw.Columns(sltcolumn).Text)
        If s > "" And StrComp(s, lvw.Columns(sltcolumn).Text, vbTextCompare) <> 0 Then
            lvw.Columns(sltcolumn).Text = s
        End If
    End Sub

    ''' <summary>
    ''' Keeps deleted columns at width 0 by cancelling any widening. The padded search keeps 1 from
    ''' matching 12: " 1 " is not in " 2 12 ".
    ''' </summary>
    Private Sub lvw_ColumnWidthChange(sender As Object, e As ColumnWidthChangingEventArgs) Handles lvw.ColumnWidthChanging
        If Trim(delColumns) = "" Then Exit Sub
        If InStr(1, delColumns & " ", " " & e.ColumnIndex & " ") > 0 And e.NewWidth > 0 Then
            MsgBox(lvw.Columns(e.ColumnIndex).Text & " deleted!")
            e.Cancel = True
            lvw.Columns(e.ColumnIndex).Width = 0
        End If
    End Sub

    ''' <summary>
    ''' Offers clearing rows when rows exist, or removing the column titles when only columns exist.
    ''' </summary>
    Private Sub lvw_rClick(sender As Object, e As MouseEventArgs) Handles lvw.MouseUp

        If e.Button <> MouseButtons.Right Then Exit Sub
        If lvw.Items.Count = 0 And lvw.Columns.Count = 0 Then Exit Sub

        Dim contextMenu1 As New ContextMenuStrip()
        If lvw.Items.Count > 0 Then _
            contextMenu1.Items.Add("Clear all lines", Nothing, AddressOf delAllLines)          ' existed some issues
        If lvw.Items.Count = 0 And lvw.Columns.Count > 0 Then _
            contextMenu1.Items.Add("Remove variable names (column titles)", Nothing, AddressOf clearvarname)

        contextMenu1.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub

    ''' <summary>
    ''' Builds the menu from the current stage. Paste appears only when no file is loaded. The line
    ''' options follow the header, first-line and last-line order. Line deletion appears only for
    ''' pasted text before rows exist, and the delimiter choices only before columns exist.
    ''' </summary>
    Private Sub lsttxtline_rClick(sender As Object, e As MouseEventArgs) Handles lsttxtline.MouseUp
        If e.Button <> MouseButtons.Right Then Exit Sub
        If Not Clipboard.ContainsText() And lsttxtline.Items.Count = 0 Then Exit Sub
        Dim contextMenu2 As New ContextMenuStrip()
        Dim n1 As Integer = 0

        If Clipboard.ContainsText() And txtfname = "" Then
            contextMenu2.Items.Add("Paste", Nothing, AddressOf pasteText)
            n1 = n1 + 1
        End If

        If lsttxtline.SelectedIndex >= 0 Then                       ' do not let obs1line small than the variable name line
            If lvw.Columns.Count = 0 Then
                If n1 > 0 Then contextMenu2.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                contextMenu2.Items.Add("Set as variable names", Nothing, AddressOf setvarname)
                contextMenu2.Items.Add("Set as first data line", Nothing, AddressOf setobs1)
                n1 = n1 + 1
            ElseIf lvw.Items.Count = 0 Then
                If n1 > 0 Then contextMenu2.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                contextMenu2.Items.Add("Set as first data line", Nothing, AddressOf setobs1)   ' 20.2.13: this first line option should be option
                n1 = n1 + 1
            ElseIf lvw.Items.Count > 0 Then
                If n1 > 0 Then contextMenu2.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                contextMenu2.Items.Add("Set as last data line", Nothing, AddressOf setobsn)
                n1 = n1 + 1
            End If
        End If

        ' 2.19.10: to allow user to delete everything and read the file all over again
        If lsttxtline.Items.Count > 0 And lvw.Items.Count = 0 And txtfname = "" Then
            If n1 > 0 Then contextMenu2.Items.Add(New System.Windows.Forms.ToolStripSeparator)
            If lsttxtline.SelectedItems.Count > 0 Then
                contextMenu2.Items.Add("Delete selected data lines", Nothing, AddressOf delSltTxtlines)
            End If
            contextMenu2.Items.Add("Clear all data lines", Nothing, AddressOf cleartxtlines)
            n1 = n1 + 1
        End If

        If lvw.Columns.Count = 0 And lsttxtline.Items.Count > 0 Then
            If n1 > 0 Then contextMenu2.Items.Add(New System.Windows.Forms.ToolStripSeparator)
            contextMenu2.Items.Add("Set text delimiter to:", Nothing)
            contextMenu2.Items.Add("    Tab delimited", Nothing, AddressOf setdlm2tab)
            contextMenu2.Items.Add("    Comma delimited", Nothing, AddressOf setdlm2comma)
            contextMenu2.Items.Add("    Space delimited", Nothing, AddressOf setdlm2space)
            contextMenu2.Items.Add("    Other delimited", Nothing, AddressOf setdlm2other)
        End If
        contextMenu2.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub

    Sub delSltTxtlines()            ' starting from below as not change the index if something changed
        For i = lsttxtline.SelectedItems.Count To 1 Step -1
            Dim idx As Integer = lsttxtline.SelectedIndices(i - 1)
            lsttxtline.Items.RemoveAt(idx)
        Next

        ' txtline is rebuilt from the list so indexes match again. Leftover slots past the new
        ' count lie beyond linesRead.
        For i = 0 To lsttxtline.Items.Count - 1
            txtline(i) = lsttxtline.Items(i).ToString()
        Next
        rowChanged = True
        linesRead = lsttxtline.Items.Count - 1              ' 2.16.11 years later found an important bug
        ' Line indexes shifted, so the header, first and last marks and the columns are reset.
        Call initialSave(projAction)
    End Sub

    Sub cleartxtlines()
        lsttxtline.Items.Clear() : Call initialRead(projAction) : Call initialSave(projAction)
    End Sub

    ''' <summary>
    ''' Appends the non-blank clipboard lines to both lsttxtline and txtline, and empties lvw rows
    ''' so showdata rebuilds them.
    ''' </summary>
    Sub pasteText()
        Dim tlines() As String
        tlines = Split(Replace(Clipboard.GetText().ToString.Trim(), vbCrLf, vbLf), vbLf)
        ' Example: 5 items and 3 pasted lines (UBound 2) give an upper bound of 7, which is 8
        ' slots. Skipped blank lines leave unused slots at the end.
        ReDim Preserve txtline(lsttxtline.Items.Count + UBound(tlines))
        For i = 0 To UBound(tlines)
            If Trim(tlines(i)) > "" Then
                lsttxtline.Items.Add(tlines(i))
                txtline(lsttxtline.Items.Count - 1) = tlines(i)
            End If
        Next
        linesRead = lsttxtline.Items.Count - 1
        lvw.Items.Clear()
    End Sub

    Private Sub dlmTab_Click(sender As Object, e As EventArgs) Handles dlmTab.Click
        Call setdlm2tab()
    End Sub
    Private Sub dlmComma_Click(sender As Object, e As EventArgs) Handles dlmComma.Click
        Call setdlm2comma()
    End Sub
    Private Sub dlmSpace_Click(sender As Object, e As EventArgs) Handles dlmSpace.Click
        Call setdlm2space()
    End Sub
    Private Sub dlmOther_Click(sender As Object, e As EventArgs) Handles dlmOther.Click
        Call setdlm2other()
    End Sub

    ''' <summary>
    ''' Delimiter changes apply only before columns exist, since existing columns were split with
    ''' the old delimiter.
    ''' </summary>
    Sub setdlm2tab()
        If lvw.Columns.Count <= 0 Then
            dlmComma.Checked = False : dlmSpace.Checked = False : dlmOther.Checked = False
            dlmTab.Checked = False : txtdelim = vbTab
            dlmTab.Checked = True
        End If
    End Sub

    Sub setdlm2comma()
        If lvw.Columns.Count <= 0 Then
            dlmComma.Checked = False : dlmSpace.Checked = False : dlmOther.Checked = False
            dlmTab.Checked = False : txtdelim = ","
            dlmComma.Checked = True
        End If
    End Sub

    Sub setdlm2space()
        If lvw.Columns.Count <= 0 Then
            dlmComma.Checked = False : dlmSpace.Checked = False : dlmOther.Checked = False
            dlmTab.Checked = False : txtdelim = " "
            dlmSpace.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' An empty reply leaves txtdelim as it was but with no item checked.
    ''' </summary>
    Sub setdlm2other()
        If lvw.Columns.Count <= 0 Then
            dlmComma.Checked = False : dlmSpace.Checked = False : dlmOther.Checked = False
            dlmTab.Checked = False
            Dim s As String = InputBox("Please enter the delimiter ===>", "Read text file").Trim
            If s > "" Then
                txtdelim = s
                dlmOther.Checked = True : dlmOther.Text = "Other: " & s
            End If
        End If
    End Sub
    Private Sub menuPaste_Click(sender As Object, e As EventArgs) Handles menuPaste.Click
        Call pasteText()
    End Sub
    Private Sub menuOfname_Click(sender As Object, e As EventArgs) Handles menuOfname.Click
        Dim s As String = InputBox("Save to new file ==>", "Save file", outxlsname).Trim
        ' Only a non-empty name replaces the output name.
        If s <> "" Then outxlsname = s : menuOfname.Text = "Save to: " & outxlsname
    End Sub
    Private Sub lsttxtline_mouseLeave(sender As Object, e As EventArgs) Handles lsttxtline.MouseLeave
        ToolTip1.Hide(lsttxtline)
    End Sub

    ''' <summary>
    ''' Hints follow the stage: paste first, then choose header or data lines.
    ''' </summary>
    Private Sub lsttxtline_mouseEnter(sender As Object, e As EventArgs) Handles lsttxtline.MouseEnter
        If lsttxtline.Items.Count = 0 Then
            ToolTip1.Show("Copy and Paste text lines here", lsttxtline)
            Exit Sub
        End If
        If lvw.Columns.Count = 0 Then
            ToolTip1.Show("Select a line as variable name, first dataline/last dataline, right click here for menu", lsttxtline)
        End If
    End Sub

    Private Sub lvw_mouseLeave(sender As Object, e As EventArgs) Handles lvw.MouseLeave
        ToolTip1.Hide(lvw)
    End Sub

    ''' <summary>
    ''' Hints go from pasting, to choosing lines, to setting the last line or undoing.
    ''' </summary>
    Private Sub lvw_mouseEnter(sender As Object, e As EventArgs) Handles lvw.MouseEnter
        If lsttxtline.Items.Count = 0 Then
            ToolTip1.Show("Copy and Paste text lines to left, and import the text to data here", lvw)
            Exit Sub
        End If
        If lvw.Columns.Count = 0 Then
            ToolTip1.Show("Select variable name line or first dataline in left, and import the text to data here", lvw)
            Exit Sub
        End If
        If lvw.Items.Count = 0 Then
            ToolTip1.Show("Select first dataline in left, and import the text to data here", lvw)
            Exit Sub
        End If
        ToolTip1.Show("Set last dataline, or right click for undo importing", lvw)
    End Sub

    Private Sub menuSave2_Click(sender As Object, e As EventArgs) Handles menuSave2.Click
        Call save2new()
    End Sub

    Sub save2new()
        ' A file that cannot be written is reported, and nothing is handed on.
        On Error GoTo L1
        ' Deleted columns are skipped, and kept columns are written in their on-screen drag order.
        Dim t0 As String = txtdelim
        Dim dlmrep As String = setDLMrep(t0)

        Dim colsxls() As Integer
        ReDim colsxls(lvw.Columns.Count)            ' 2.14.14 lvw.Columns(0). is columns filled with nothing...not shown
        Dim jsave As Integer = 0
        Dim ptn As String = delColumns & " "
        Dim str0 As String = ""

        ' colsxls maps each display position to its listview column index, with -1 for deleted
        ' columns. str0 collects the kept titles in index order.
        For j = 1 To lvw.Columns.Count - 1
            If InStr(1, ptn, " " & j & " ") = 0 Then
                jsave = jsave + 1
                colsxls(lvw.Columns(j).DisplayIndex) = j
                If str0 > "" Then str0 = str0 & vbTab
                str0 = str0 & lvw.Columns(j).Text.Trim
            Else
                colsxls(lvw.Columns(j).DisplayIndex) = -1
            End If
        Next

        Dim clexls As String = ""
        ' Example: display order 0,3,1,2 with column 2 deleted gives colsxls 0,3,1,-1. That makes
        ' colssave(1)=3, colssave(2)=1 and clexls "title3<tab>title1".
        Dim colssave(jsave) As Integer
        Dim jj As Integer = 0
        For j = 0 To lvw.Columns.Count - 1
            ' Tests > 0, which excludes both the row-label column 0 and deleted entries marked -1.
            If colsxls(j) > 0 Then                 ' this column is in the follow
                jj = jj + 1
                If clexls > "" Then clexls = clexls & vbTab
                clexls = clexls & lvw.Columns(colsxls(j)).Text.Trim
                colssave(jj) = colsxls(j)
            End If
        Next

        ' The leading blank element puts the first title at index 1, matching 1-based column
        ' numbers for getCode4Import.
        Dim txlsi() As String = Split(" " & vbTab & str0, vbTab)
        Dim txlsiub As Integer = UBound(txlsi)
        Dim clexlsp() As String = Split(" " & vbTab & clexls, vbTab)
        Dim clexlsipub As Integer = UBound(clexlsp)     ' print layer 1 of tab delimited

        ' A file is written for pasted or edited text; otherwise only import code for the original
        ' file is built.
        If rowChanged Or fldChange Or txtfname = "" Then                 '' write listview to text 
            Dim outpath As String = ""
            ' Pasted text is written under a0.wkpath, and file text next to its source.
            If txtfname = "" Then
                outpath = a0.wkpath                         ' working directory
            Else
                outpath = fname2path(txtfname)
            End If

            If projAction = 0 Then a1_newproject.txtssdname.Text = outpath & "\" & outxlsname
            menuOfname.Text = "Writing " & outxlsname & "..."

            ' txtfname>"" includes provide text direction to write, if txtfname="" means listview was first readiing and write tab text direction 
            If Not readAll And Not rowChanged And fldChange And txtfname > "" Then
                Dim reader As New IO.StreamReader(txtfname, System.Text.Encoding.GetEncoding(rencode))
                Dim writer As New IO.StreamWriter(outpath & "\" & outxlsname, False, System.Text.Encoding.GetEncoding(rencode))
                Dim i As Integer
                For i = 0 To obs1line - 1
                    reader.ReadLine()
                Next
                writer.WriteLine(clexls)
                i = 0 : Dim str3 As String = ""
                While reader.Peek <> -1
                    i = i + 1
                    Dim str2 As String = removeQuotedDlm(reader.ReadLine(), txtdelim, dlmrep)
                    ' Tabs in the data are dropped so they cannot add cells to the tab-delimited
                    ' output.
                    If txtdelim <> vbTab Then str2 = str2.Replace(vbTab, "")
                    ' Prefixing i puts the record number at dlm(0), so dlm indexes match listview
                    ' columns. Example: "a,b" with i 7 gives dlm(1) "a".
                    Dim dlm() As String = Split(i & txtdelim & str2, txtdelim)  ' i alread exclude the first blank line in the whole
                    ' A short row gets empty cells, so later cells stay under their titles.
                    ReDim Preserve dlm(nInputCol)
                    str3 = dlm(colssave(1))
                    For j = 2 To jsave
                        str3 = str3 & vbTab & dlm(colssave(j))
                    Next
                    writer.WriteLine(str3)
                    ' Status updates every 100 records.
                    If Int(i / 100) * 100 = i Then
                        outRecords.Text = "Output records: " & i : StatusStrip1.Refresh()   ' 20.3.7: update status every 100 records
                    End If
                    ' Stops after lastline - obs1line + 1 records. Example: obs1line 3 and
                    ' lastline 12 give 10.
                    If lastline > 0 Then
                        If i >= lastline - obs1line + 1 Then Exit While
                    End If
                End While

                reader.Close() : writer.Close()
                outRecords.Text = "Output records: " & i
            Else
                Dim writer As New IO.StreamWriter(outpath & "\" & outxlsname, False, System.Text.Encoding.GetEncoding(rencode))
                writer.WriteLine(clexls)
                Dim str4 As String = ""
                For i = 0 To lvw.Items.Count - 1
                    ' Short rows are padded with empty cells so every colssave index exists.
                    Do While lvw.Items(i).SubItems.Count <= nInputCol : lvw.Items(i).SubItems.Add("") : Loop
                    ' .Item(i).SubItems(0) is row number which is not is signing the tab delimited
                    str4 = lvw.Items(i).SubItems(colssave(1)).Text
                    ' Cells are joined by tab in display order; SubItems(0), the row label, is not
                    ' written.
                    For j = 2 To jsave
                        str4 = str4 & vbTab & lvw.Items(i).SubItems(colssave(j)).Text
                    Next
                    If Int((i + 1) / 100) * 100 = i + 1 Then
                        outRecords.Text = "Output records: " & i + 1 : StatusStrip1.Refresh()
                    End If
                    writer.WriteLine(str4)
                Next
                writer.Close()
                outRecords.Text = "Output records: " & lvw.Items.Count                 ' 2.9.23: fininal update the view of number of writing lines
            End If
            menuOfname.Text = "Writing " & outxlsname & ". Done!"

            If projAction = 0 Then a1_newproject.ssdformat = getCode4Import(2, 0, clexlsp, vbTab, clexlsipub, "", vbNullChar, clexlsp)   ' keep the same format
        Else                                                                'lvw not changed
            ' No file is written in this case; import code points at the original, with hidden
            ' columns as "-c(...)". Example: " 2 5" becomes "-c(2,5)".
            Dim dcol As String = Trim(delColumns)   ' 2.13.1: var2keep will caused variables deleted in ssd when exported from SAS
            If dcol > "" Then dcol = "-c(" & Replace(dcol, " ", ",") & ")"
            Dim linecount As Integer = 0
            ' The count is taken when a last line is set; 0 otherwise.
            If lastline > 0 Then linecount = lastline - obs1line + 1
            ' obs1line + 1 turns the zero-based index into a 1-based line number.
            If projAction = 0 Then a1_newproject.ssdformat = getCode4Import(obs1line + 1, linecount, txlsi, txtdelim, txlsiub, dcol, vbNullChar, txlsi)
        End If

        ' Only projAction 0 goes on to close the form and hand the result over.
        If projAction <> 0 Then Exit Sub

        If a1_newproject.ssdformat > "" Then
            Me.Close() : Call a1_newproject.getData2dst()
        Else
            MsgBox("Error in reading the file!")
        End If
        Exit Sub
L1:
        ' The error text is shown on the menu item, and the form stays open.
        menuOfname.Text = "Writing " & outxlsname & " failed: " & Err.Description
    End Sub

    ''' <summary>
    ''' Paste is enabled only when no file is loaded.
    ''' </summary>
    Private Sub menuFile_dropDownOpening(sender As Object, e As EventArgs) _
    Handles menuFile.DropDownOpening
        menuPaste.Enabled = False : menuSave2.Enabled = False
        If txtfname = "" Then menuPaste.Enabled = True
        ' Same condition as menuSave_Click uses to write a file.
        If lvw.Items.Count > 0 And (txtfname = "" Or rowChanged Or fldChange) Then
            menuSave2.Enabled = True
            menuSave2.Text = "Save to: " & outxlsname
        End If
    End Sub

    ''' <summary>
    ''' Shows the output name item under the same condition that makes menuSave write a file.
    ''' </summary>
    Sub enableSave()
        menuOfname.Visible = False
        If lvw.Items.Count > 0 And (rowChanged Or fldChange Or txtfname = "") Then
            menuOfname.Visible = True
            menuOfname.Text = "Save to: " & outxlsname
        End If
    End Sub

    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        allsubs.showHelp(Me.Name.ToString.Trim)
    End Sub
End Class
