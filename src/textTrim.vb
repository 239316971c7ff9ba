''' <summary>
''' Turns delimited text, pasted from the clipboard or read from files, into a tab-separated output
''' file with chosen columns. Raw lines are kept in the txtline array indexed by line number, and
''' the left list shows each one as "n:&lt;tab&gt;text", so every handler finds the source line
''' again from the number before the first colon. The user marks a variable-name line, a first data
''' line and optionally a last data line; showlvwColumn builds lvw's columns with the current
''' delimiter, and showdata fills the rows between the marked lines. Column deletions, renames and
''' reordering are made on lvw and read back by save2new, which rereads the file from disk when only
''' part of it was loaded and otherwise writes from txtline.
''' </summary>
Public Class textTrim
    Dim txtfname, outxlsname, infilePath As String
    Dim txtfile0 As String          'txtfname may append when more files imported. txtfile0 save the txt file open by menu readTxt
    Dim varline, obs1line, lastline, curlines, maxlines, curitem As Integer  'varline: line number of var name, obs1line: the first data line, lastline: the last data line, 
    'when lastline is non-zero, data in lvw will be different, curlines: lines of lines in lsttxtline, maxlines: number of lines txtline ranging from 0 to maxlines
    Dim txtdelim As String
    ''' <summary>
    ''' Filled from index 1 to nInputCol by showlvwColumn, so index i names input field i and lvw
    ''' column i; index 0 is not used.
    ''' </summary>
    Dim varname(1000) As String        'Variable name arrary
    ''' <summary>
    ''' Indexed by the number shown before the colon in lsttxtline. The loaders skip blank input
    ''' lines, so an index counts only non-blank lines, and delSltTxtlines blanks an entry rather
    ''' than removing it so later numbers keep their meaning.
    ''' </summary>
    Dim txtline() As String
    ''' <summary>
    ''' Space-separated lvw column indexes the user deleted, for example " 3 5". Callers add a
    ''' trailing space and search for " i ", so column 3 does not match 13.
    ''' </summary>
    Dim delColumns As String
    ''' <summary>
    ''' Set True by loadTxtFile and False when the user stops reading at 1000 lines. When a file
    ''' name is recorded but this is False, save2new reads the file from disk instead of using
    ''' txtline.
    ''' </summary>
    Dim readAll As Boolean
    Dim nOutCol As Integer      'Input and output columns
    Dim nInputCol As Integer
    ''' <summary>
    ''' Index of the header last clicked in lvw; deleteColumn and changeName run later from a
    ''' context menu and act on this column.
    ''' </summary>
    Dim sltcolumn As Integer
    ''' <summary>
    ''' Watches lsttxtline's window messages so that scrolling can load more lines through
    ''' sl_MyScroll.
    ''' </summary>
    Private WithEvents sl As MyListener        'listener of scrolling of lsttxtline
    Private Sub me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Takes 90 percent of the working area; the next two lines then set a 1050 by 750 size
        ' when the form is smaller than that and the screen is large enough.
        Me.Width = Screen.PrimaryScreen.WorkingArea.Width * 0.9
        Me.Height = Screen.PrimaryScreen.WorkingArea.Height * 0.9
        If Width < 1080 And Screen.PrimaryScreen.WorkingArea.Width >= 1050 Then Width = 1050
        If Height < (750) And Screen.PrimaryScreen.WorkingArea.Height >= 750 Then Height = 750

        ' The listener is attached to lsttxtline's window handle, so the list must exist before
        ' this runs.
        sl = New MyListener(lsttxtline)           'listener of scrolling of lsttxtline
        initialRead()
        initialSave()
    End Sub

    ''' <summary>
    ''' Clears everything tied to the source text: the list, the line counts, the recorded file
    ''' names and the output file name. It does not touch delimiter or column state, which
    ''' initialSave handles.
    ''' </summary>
    Sub initialRead()
        lsttxtline.Items.Clear()
        nInputCol = 0
        curlines = 0
        maxlines = 0
        readAll = False
        txtfname = ""
        inCols.Text = ""
        outCols.Text = ""
        outRecords.Text = ""
        inFname.Text = ""
        outxlsname = ""
        infilePath = ""
    End Sub

    ''' <summary>
    ''' Clears the parsing and output state while keeping the loaded text. varline and obs1line of
    ''' -1 mean no line is marked, and lastline of 0 means no last line, so showdata runs up to
    ''' curlines.
    ''' </summary>
    Sub initialSave()
        txtdelim = ""
        varline = -1
        obs1line = -1
        lastline = 0
        nOutCol = 0
        delColumns = ""
        curitem = 0
        outRecords.Text = ""
        menuOfname.Text = "Save"
        lvw.Items.Clear()
        lvw.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Appends the clipboard text as new numbered lines after any lines already held.
    ''' </summary>
    Sub pasteText()
        Dim txtstring As String        'Get text from clipboard
        Dim txtlinet() As String        'Temp array to get lines
        Dim i As Integer
        txtstring = Clipboard.GetText.ToString.Trim
        If txtstring <> "" Then

            ' Lines past curlines sit only in txtline; they are moved into the list first so that
            ' the list stays in order before the new lines are numbered after maxlines.
            If curlines < maxlines And maxlines > 0 Then
                For i = curlines + 1 To maxlines
                    lsttxtline.Items.Add(i & ":" & vbTab & txtline(i))
                Next i
            End If

            ' The text is split on CR LF or LF, and blank lines are not stored.
            txtlinet = Split(Replace(txtstring, Chr(13) & Chr(10), Chr(10)), Chr(10))
            ' Makes room for every split piece, even though blank pieces are skipped below.
            ReDim Preserve txtline(maxlines + UBound(txtlinet) + 1)
            ' With an empty list the count starts at -1, so the first stored line gets index 0.
            ' For example, "a", an empty line and "b" store txtline(0)="a" and txtline(1)="b",
            ' leaving maxlines at 1.
            If lsttxtline.Items.Count = 0 Then maxlines = -1
            For i = 0 To UBound(txtlinet)
                If Trim(txtlinet(i)) > "" Then
                    maxlines = maxlines + 1
                    lsttxtline.Items.Add(maxlines & ":" & vbTab & txtlinet(i))
                    txtline(maxlines) = txtlinet(i)
                End If
            Next i
            ' Every pasted line is shown at once, so curlines catches up with maxlines.
            curlines = maxlines
        End If
    End Sub

    ''' <summary>
    ''' Reads a whole file into txtline, skipping blank lines, and shows up to the first 501 lines
    ''' in the list.
    ''' </summary>
    Sub loadTxtFile(ByVal thetxtfile As String)

        Dim ito As Boolean = False
        ' If the reader cannot be opened, control jumps to L0 with ito still False and the user is
        ' told the file is in use.
        On Error GoTo L0
        Dim sr As New System.IO.StreamReader(thetxtfile, System.Text.Encoding.GetEncoding(rencode))          'Open text file
        ito = True
L0:
100:    If Not ito Then
            MsgBox("File is open, please close it and read it again!")
            Exit Sub
        End If

        ' txtfname gathers every file read as "$path" entries; menuOpen and menuAppend search it
        ' to refuse a file already read.
        txtfname = txtfname & "$" & thetxtfile      'More text file could be read by cancelation, thus txtfname incidates all text files read
        txtfile0 = thetxtfile
        inFname.Text = thetxtfile
        infilePath = fname2path(thetxtfile)

        Dim s As String = ""    'One line of the text file
        Dim tl As Boolean
        txtline = Nothing           'Clean the text if user cancel the reading when more than 1000 lines
        readAll = True
        tl = False
        Dim i As Integer
        i = 0
        ReDim txtline(1000)
        While sr.Peek() <> -1
            ' Asks only once, at the 1000th stored line; tl records a Yes so the question does not
            ' come back.
            If i >= 1000 And Not tl Then
                If MsgBox("File is too big, 1000 lines were read, do you want to read all lines?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    readAll = False
                    Exit While
                Else
                    tl = True
                End If
            End If

            s = sr.ReadLine()                '/'Read one line from the text file

            If s.Trim > "" Then

                txtline(i) = s
                i = i + 1
                If i > 100000 Then
                    ReDim Preserve txtline(i)
                ElseIf i > 10000 Then
                    ReDim Preserve txtline(100000)
                ElseIf i > 1000 Then
                    ReDim Preserve txtline(10000)
                End If

                inFname.Text = thetxtfile & " " & i & " lines"
                StatusStrip1.Refresh()
            End If
        End While
        ' maxlines is the index of the last stored line, so it is -1 when the file has no
        ' non-blank lines.
        maxlines = i - 1
        sr.Close()

        curlines = Math.Min(500, maxlines)         'First 500 lines put in listbox, others put into txtline for place space
        lsttxtline.Items.Clear()
        For i = 0 To curlines
            lsttxtline.Items.Add(i & ":" & vbTab & txtline(i))
        Next
        inFname.Text = txtfile0 & " " & maxlines & " lines read "
        StatusStrip1.Refresh()
    End Sub

    ''' <summary>
    ''' Adds a second file's non-blank lines after the current last line, numbering them on from
    ''' maxlines.
    ''' </summary>
    Sub appendTxtFile(ByVal thetxtfile As String)

        Dim ito As Boolean = False
        On Error GoTo L0
        Dim sr As New System.IO.StreamReader(thetxtfile, System.Text.Encoding.GetEncoding(rencode))          'Open text file
        ito = True
L0:
100:    If Not ito Then
            MsgBox("File is open, please close it and read it again!")
            Exit Sub
        End If

        txtfname = txtfname & "$" & thetxtfile      'More text file could be read by cancelation, thus txtfname incidates all text files read
        Dim textAppended As Integer     'Count new lines appended
        Dim s As String = ""    'One line of the text file
        textAppended = 0
        ' Keeps at least 1000 free slots before the growth steps below take over.
        ReDim Preserve txtline(maxlines + 1000)
        Dim maxlinesbak As Integer
        maxlinesbak = maxlines
        While sr.Peek() <> -1
            s = sr.ReadLine()                '/'Read one line from the text file
            If s.Trim > "" Then
                maxlines = maxlines + 1
                textAppended = textAppended + 1
                ' Uses the same growth steps as loadTxtFile, driven by the running line index.
                If maxlines > 100000 Then
                    ReDim Preserve txtline(maxlines)
                ElseIf maxlines > 10000 Then
                    ReDim Preserve txtline(100000)
                ElseIf maxlines > 1000 Then
                    ReDim Preserve txtline(10000)
                End If
                txtline(maxlines) = s
                inFname.Text = thetxtfile & " " & textAppended & " lines added"
                StatusStrip1.Refresh()
            End If
        End While
        sr.Close()
        If CDbl(Split(lsttxtline.Items(lsttxtline.Items.Count - 1).ToString, ":")(0)) >= maxlinesbak Then
            curlines = Math.Min(500 + maxlinesbak, maxlines)         'First 500 lines put in listbox, others put into txtline for place space
            For textAppended = maxlinesbak + 1 To curlines
                lsttxtline.Items.Add(textAppended & ":" & vbTab & txtline(textAppended))
            Next
        End If
        inFname.Text = txtfile0 & " " & maxlines & " lines read "
        StatusStrip1.Refresh()
    End Sub

    Private Sub getVarname_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles getVarname.Click
        setvarname()
    End Sub

    Private Sub getObs1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles getObs1.Click
        setobs1()
    End Sub

    Private Sub getObsn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles getObsn.Click
        setobsn()
    End Sub

    Private Sub clearLines_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearLines.Click
        delAllLines()
    End Sub

    Private Sub delVarname_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delVarname.Click
        clearvarname()
    End Sub

    ''' <summary>
    ''' Marks the selected line as the header row. The first data line and last line are reset, so
    ''' the user has to mark them again.
    ''' </summary>
    Sub setvarname()
        If lsttxtline.SelectedIndex >= 0 Then                   'set var name if a line of lsttxtline selected
            lvw.Items.Clear()
            lvw.Columns.Clear()
            varline = CInt(Split(lsttxtline.SelectedItem.ToString, ":")(0))
            obs1line = -1
            lastline = 0
            showlvwColumn(txtline(varline), False)
        End If
    End Sub

    Sub setobs1()          'Set the first data line

        If lsttxtline.SelectedItems.Count = 1 Then
            ' The first data line must come after the header line; with no header line varline is
            ' -1, so any line passes.
            If CInt(Split(lsttxtline.SelectedItem.ToString, ":")(0)) > varline Then          '1st data line should after variable name line
                lvw.Items.Clear()
                obs1line = CInt(Split(lsttxtline.SelectedItem.ToString, ":")(0))
                lastline = 0
                ' Without a header line, the data line itself sets the column count, and the
                ' titles become V1 to Vn.
                If lvw.Columns.Count = 0 Then           'If variable name not set, set the varname from 1st data line
                    showlvwColumn(txtline(obs1line), True)
                    varline = -1
                End If
                showdata()
            End If
        End If
    End Sub
    Sub setobsn()           'set the last data line

        If lsttxtline.SelectedItems.Count = 1 Then

            ' The last line may not come before the first data line. The number is kept as a
            ' string and compared with lastline below, so choosing the current last line again
            ' does nothing.
            If CInt(Split(lsttxtline.SelectedItem.ToString, ":")(0)) >= obs1line Then
                Dim i As String
                i = Split(lsttxtline.SelectedItem.ToString, ":")(0)
                If i <> lastline Then
                    ' When the file was only partly read, the list does not hold every record, so
                    ' the user is asked before a last line is set.
                    If Not readAll Then
                        If MsgBox("There are more records in the file, do you want to set the last record?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
                    End If
                    ' showdata then adds or removes rows to match the new end.
                    lastline = CInt(i)
                    showdata()
                End If
            End If
        End If
    End Sub

    Sub delAllLines()
        initialSave()
    End Sub

    Sub clearvarname()
        initialSave()
    End Sub

    ''' <summary>
    ''' Guesses the delimiter from a sample line, checking tab, then comma, then space, and ticks
    ''' the matching menu item. "a, b" gives a comma even though it also holds a space. An empty
    ''' reply to the prompt returns "".
    ''' </summary>
    Function getDelim(ByVal txt As String) As String 'Get delimiter from txt 
        Dim i As String
        i = ""
        dlmTab.Checked = False
        dlmComma.Checked = False
        dlmSpace.Checked = False
        dlmOther.Checked = False
        If InStr(txt, vbTab) > 0 Then
            dlmTab.Checked = True
            i = vbTab
        ElseIf InStr(txt, ",") > 0 Then
            dlmComma.Checked = True
            i = ","
        ElseIf InStr(txt, " ") > 0 Then
            dlmSpace.Checked = True
            i = " "
        Else
            Dim in1 As String = InputBox("Please enter the delimiter ===>", "Read text file").Trim
            If in1 > "" Then
                i = in1
                dlmOther.Checked = True
                dlmOther.Text = "Other: " & in1
            End If
        End If
        Return i
    End Function

    ''' <summary>
    ''' Gives the text put in place of a delimiter inside quotes, so quoted fields are not split:
    ''' tab and comma become a space, space becomes "-", and any other delimiter gets "".
    ''' </summary>
    Function setDLMrep(ByVal dlm As String) As String     'Get the delimeter replace string
        setDLMrep = ""
        If dlm = vbTab Or dlm = "," Then setDLMrep = " "             'If vbtab or comma, replace by blank
        If dlm = " " Then setDLMrep = "-"           'If space, replace by minus sign
    End Function

    ''' <summary>
    ''' Removes quote pairs and replaces the delimiter inside each quoted part. With a comma
    ''' delimiter and a space as replacement, 1,"a,b",2 becomes 1,a b,2.
    ''' </summary>
    Function removeQuotedDlm(ByVal txtline As String, ByVal dlm As String, ByVal dlmrep As String) As String 'Remove the string of ""
        Dim i, j As Integer
        Dim s As String
        i = InStr(1, txtline, Chr(34), vbTextCompare)          'chr(34) is quote "
        If i = 0 Then
            removeQuotedDlm = txtline
            Exit Function
        End If
        j = InStr(i + 1, txtline, Chr(34), vbTextCompare)
        s = ""
        Do While i > 0 And j > 0
            ' Two adjacent quotes enclose nothing, so the pair is simply dropped.
            If j - i = 1 Then
                s = ""
            Else
                s = Mid(txtline, i + 1, j - i - 1).Replace(dlm, dlmrep)
            End If

            txtline = Mid(txtline, 1, i - 1) & s & Mid(txtline, j + 1)
            ' The search starts again from the beginning, because the pair just handled has been
            ' removed.
            i = InStr(1, txtline, Chr(34), vbTextCompare)          'chr(34) is quote "
            j = InStr(i + 1, txtline, Chr(34), vbTextCompare)
        Loop
        ' A quote left without a partner becomes the replacement text, and apostrophes are
        ' dropped.
        removeQuotedDlm = txtline.Replace(Chr(34), dlmrep).Replace("'", "")
    End Function

    ''' <summary>
    ''' Builds lvw's columns from one line, splitting it after quote handling. Column 0 is a blank
    ''' column for row numbers, so lvw column i lines up with input field i.
    ''' </summary>
    Sub showlvwColumn(ByVal vnametxt As String, ByVal obs1txt As Boolean)         'obs1txt: show 1st data line
        If vnametxt <> "" Then
            ' A delimiter set from the menu is kept; otherwise it is guessed from this line.
            If txtdelim = "" Then txtdelim = getDelim(vnametxt)
            If txtdelim = "" Then
                MsgBox("Please set delimiter first!")
                Exit Sub
            End If
            Dim dlmReplaced As String = setDLMrep(txtdelim)
            Dim vnametxts() As String = Split(removeQuotedDlm(vnametxt, txtdelim, dlmReplaced), txtdelim)
            nInputCol = UBound(vnametxts) + 1
            nOutCol = nInputCol
            inCols.Text = "Input columns: " & nInputCol
            outCols.Text = "Output columns: " & nOutCol
            For i As Integer = 1 To nInputCol
                If Not obs1txt Then        'For variable name line
                    ' If the cleaned name is empty, the column falls back to "V" with its
                    ' position.
                    varname(i) = str2varname(vnametxts(i - 1), 25, "V", True)
                    If varname(i).Trim = "" Then varname(i) = "V" & i            'If empty varname, set Vi
                Else          'For 1st data line, set Vi as variable name
                    varname(i) = "V" & i
                End If
            Next
            lvw.Columns.Clear()
            lvw.Columns.Add(" ")
            For i As Integer = 1 To nInputCol
                lvw.Columns.Add(varname(i))                 'Show varname in varline if set, otherwise, Vi
            Next
        End If
    End Sub

    ''' <summary>
    ''' Updates lvw step by step instead of rebuilding it. curitem holds the last txtline index
    ''' shown, and rows are added or removed only beyond it.
    ''' </summary>
    Sub showdata()      'After setting varname, 1st data line and last data line, show data between them in lvw

        On Error Resume Next
        Dim dlmrep, warnline As String
        Dim wl, ltg, lsl As Integer
        Dim txtms, dataline() As String
        dlmrep = setDLMrep(txtdelim)
        warnline = ""
        wl = 0

        Dim llst, lvwstrt As Integer
        ' The end is the marked last line if there is one; otherwise it is the last line loaded
        ' into the list.
        If lastline > 0 Then llst = lastline Else llst = curlines

        Dim flst As Boolean = True
        If lvw.Items.Count <= 0 Then
            lvwstrt = obs1line
        ElseIf llst > curitem Then
            lvwstrt = curitem + 1
        Else
            flst = False
            lvwstrt = curitem
        End If

        If flst Then
            For ltg = lvwstrt To llst
                If txtline(ltg).Trim > "" Then
                    txtms = removeQuotedDlm(txtline(ltg), txtdelim, dlmrep)
                    dataline = Split(txtms, txtdelim)
                    ' The first cell is the 1-based row number, which is why input fields start at
                    ' sub-item 1.
                    Dim lvwitem As New ListViewItem(CStr(lvw.Items.Count + 1))
                    For lsl = 0 To UBound(dataline)
                        lvwitem.SubItems.Add(dataline(lsl))
                    Next
                    ' Rows with a different field count are still shown, but their row numbers are
                    ' collected for one warning.
                    If UBound(dataline) + 1 <> nInputCol Then
                        wl = wl + 1
                        warnline = warnline & " " & lvw.Items.Count + 1
                    End If
                    lvw.Items.Add(lvwitem)
                End If
            Next
            If wl > 0 Then
                MsgBox(wl & " lines had different number of fields, line number:" & vbCrLf & warnline)
            End If
        Else
            For ltg = lvwstrt To llst + 1 Step -1
                If txtline(ltg).Trim > "" Then
                    lvw.Items.RemoveAt(lvw.Items.Count - 1)
                End If
            Next
        End If
        curitem = llst

    End Sub

    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        save2new()
    End Sub

    ''' <summary>
    ''' Lists the next 500 lines, or fewer at the end, and extends lvw to match when no last line is
    ''' set.
    ''' </summary>
    Sub showmorelines()         'all input lines more than 500 are put in txtline, added 500 more lines to listbox

        Dim i, cur As Integer
        cur = curlines + 1
        curlines = Math.Min(curlines + 500, maxlines)
        For i = cur To curlines
            If txtline(i).Trim > "" Then lsttxtline.Items.Add(i & ": " & vbTab & txtline(i))
        Next
        inFname.Text = txtfile0 & " " & curlines & " lines read "
        StatusStrip1.Refresh()
        showdata()
    End Sub
    Private Sub sl_MyScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles sl.MyScroll
        ' Loading starts once the top visible entry is within 200 of the last listed line number.
        If lsttxtline.TopIndex > curlines - 200 Then
            showmorelines()         'When scrolling near end, show more lines
        End If
    End Sub

    ''' <summary>
    ''' Column 0 holds row numbers and gets an empty menu; any other column can be deleted or
    ''' renamed.
    ''' </summary>
    Private Sub lvw_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvw.ColumnClick
        sltcolumn = e.Column
        Dim cttp_tp As New ContextMenuStrip
        If sltcolumn > 0 Then

            If lvw.Columns.Count > 1 Then
                cttp_tp.Items.Add("Delete this column", Nothing, AddressOf deleteColumn)
            End If
            cttp_tp.Items.Add("Change column title", Nothing, AddressOf changeName)
        End If
        cttp_tp.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub

    ''' <summary>
    ''' A deleted column keeps its place and is only hidden at width 0, so column indexes stay fixed
    ''' for delColumns and for the mapping in save2new.
    ''' </summary>
    Sub deleteColumn()              'Delete selected column of lvw
        If MsgBox("Do you want to delete: " & lvw.Columns(sltcolumn).Text & "?", MsgBoxStyle.YesNo) <> MsgBoxResult.No Then
            nOutCol = nOutCol - 1
            delColumns = delColumns & " " & sltcolumn
            lvw.Columns(sltcolumn).Width = 0
            outCols.Text = "Output columns: " & nOutCol
        End If
    End Sub

    Sub changeName()
        Dim tp1 As String
        ' A new title is accepted only if it is not empty and differs from the old one other than
        ' by letter case; save2new writes it as the header.
        tp1 = InputBox("Please enter new column title ==>", , lvw.Columns(sltcolumn).Text)
        If tp1 > "" And StrComp(tp1, lvw.Columns(sltcolumn).Text, vbTextCompare) <> 0 Then
            lvw.Columns(sltcolumn).Text = tp1
        End If
    End Sub

    Private Sub lvw_ColumnWidthChange(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles lvw.ColumnWidthChanging
        If Trim(delColumns) <> "" Then
            ' Stops a hidden deleted column from being widened by dragging; the added space lets
            ' the last recorded index match.
            If InStr(1, delColumns & " ", " " & e.ColumnIndex & " ") > 0 And e.NewWidth > 0 Then
                MsgBox(lvw.Columns(e.ColumnIndex).Text & " deleted!")
                e.Cancel = True
                lvw.Columns(e.ColumnIndex).Width = 0
            End If
        End If
    End Sub

    Private Sub lvw_rClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvw.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        If lvw.Items.Count = 0 And lvw.Columns.Count = 0 Then Exit Sub
        Dim cttp_tp As New ContextMenuStrip

        ' Clearing rows resets columns and markers through initialSave; removing titles is offered
        ' only when no rows are shown.
        If lvw.Items.Count > 0 Then            'for right clicking in the top lsttxtline (cttp_tp)
            cttp_tp.Items.Add("Clear all lines", Nothing, AddressOf delAllLines)
        End If

        If lvw.Items.Count = 0 And lvw.Columns.Count > 0 Then
            cttp_tp.Items.Add("Remove variable names (column titles)", Nothing, AddressOf clearvarname)
        End If

        cttp_tp.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub

    Private Sub lsttxtline_rClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lsttxtline.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        If Not Clipboard.ContainsText And lsttxtline.Items.Count = 0 Then Exit Sub
        Dim cttp_top As New ContextMenuStrip
        Dim nitems As Integer
        nitems = 0
        ' Pasting is offered only when no file has been read, since pasted lines would be numbered
        ' among the file's lines.
        If Clipboard.ContainsText And Me.txtfname = "" Then              'Added seperater when more than one menu items
            cttp_top.Items.Add("Paste text", Nothing, AddressOf pasteText)
            nitems = nitems + 1
        End If

        If lsttxtline.SelectedIndex >= 0 And lsttxtline.SelectedItems.Count = 1 Then

            If lvw.Columns.Count = 0 Then            'for right clicking in the top lsttxtline (cttp_tp)
                If nitems > 0 Then cttp_top.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                cttp_top.Items.Add("Set as variable names", Nothing, AddressOf setvarname)
                cttp_top.Items.Add("Set as first data line", Nothing, AddressOf setobs1)
                nitems = nitems + 1
            ElseIf lvw.Items.Count = 0 Then
                If nitems > 0 Then cttp_top.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                cttp_top.Items.Add("Set as first data line", Nothing, AddressOf setobs1)
                nitems = nitems + 1
            ElseIf lvw.Items.Count > 0 Then
                If nitems > 0 Then cttp_top.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                cttp_top.Items.Add("Set as last data line", Nothing, AddressOf setobsn)
                nitems = nitems + 1
            End If

        End If

        ' Line deletion is allowed only before rows are shown and when txtline holds the whole
        ' source; a partial file is reread from disk at save time, so deletions would not reach
        ' the output.
        If lsttxtline.Items.Count > 0 And lvw.Items.Count = 0 And (Me.txtfname = "" Or readAll) Then
            If nitems > 0 Then cttp_top.Items.Add(New System.Windows.Forms.ToolStripSeparator)

            If lsttxtline.SelectedItems.Count > 0 Then
                cttp_top.Items.Add("Delete selected data lines", Nothing, AddressOf delSltTxtlines)
            End If
            cttp_top.Items.Add("Clear all data lines", Nothing, AddressOf cleartxtlines)
            nitems = nitems + 1
        End If

        ' The delimiter can be chosen only before columns exist, because the columns were split
        ' with the current one.
        If lvw.Columns.Count = 0 And lsttxtline.Items.Count > 0 Then
            If nitems > 0 Then cttp_top.Items.Add(New System.Windows.Forms.ToolStripSeparator)             'for right clicking in the top lsttxtline (cttp_tp)
            cttp_top.Items.Add("Set text delimiter to:", Nothing, Nothing)

            cttp_top.Items.Add("    Tab delimited", Nothing, AddressOf setdlm2tab)
            cttp_top.Items.Add("    Comma delimited", Nothing, AddressOf setdlm2comma)
            cttp_top.Items.Add("    Space delimited", Nothing, AddressOf setdlm2space)
            cttp_top.Items.Add("    Other delimited", Nothing, AddressOf setdlm2other)
        End If

        cttp_top.Show(Cursor.Position, ToolStripDropDownDirection.Right)

    End Sub

    ''' <summary>
    ''' Removes selected entries from the end so the remaining selected indices stay valid, and
    ''' blanks their txtline slots so other line numbers do not move. Markers and columns are reset
    ''' after that.
    ''' </summary>
    Sub delSltTxtlines()
        Dim i, itm As Integer
        Dim txt As String
        For i = lsttxtline.SelectedItems.Count - 1 To 0 Step -1
            itm = lsttxtline.SelectedIndices(i)
            txt = Split(lsttxtline.Items(itm).ToString, ":")(0)
            lsttxtline.Items.RemoveAt(itm)
            txtline(CInt(txt)) = ""
        Next
        initialSave()

    End Sub

    ''' <summary>
    ''' Drops all text and every setting, leaving the form as it was after loading.
    ''' </summary>
    Sub cleartxtlines()
        lsttxtline.Items.Clear()
        initialRead()
        initialSave()
    End Sub

    Private Sub dlmTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dlmTab.Click
        setdlm2tab()
    End Sub

    ''' <summary>
    ''' Each delimiter setter clears all four ticks and then ticks its own, so only one shows as
    ''' chosen.
    ''' </summary>
    Sub setdlm2tab()
        If lvw.Columns.Count > 0 Then Exit Sub          'Set the dropdown only if columns deleted
        dlmComma.Checked = False
        dlmSpace.Checked = False
        dlmOther.Checked = False
        dlmTab.Checked = False
        txtdelim = vbTab
        dlmTab.Checked = True
    End Sub

    Private Sub dlmComma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dlmComma.Click
        setdlm2comma()
    End Sub

    Sub setdlm2comma()
        If lvw.Columns.Count > 0 Then Exit Sub          'Set the dropdown only if columns deleted
        dlmComma.Checked = False
        dlmSpace.Checked = False
        dlmOther.Checked = False
        dlmTab.Checked = False
        txtdelim = ","
        dlmComma.Checked = True
    End Sub

    Private Sub dlmSpace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dlmSpace.Click
        setdlm2space()
    End Sub


    Sub setdlm2space()
        If lvw.Columns.Count > 0 Then Exit Sub          'Set the dropdown only if columns deleted
        dlmComma.Checked = False
        dlmSpace.Checked = False
        dlmOther.Checked = False
        dlmTab.Checked = False
        txtdelim = " "
        dlmSpace.Checked = True
    End Sub

    Private Sub dlmOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dlmOther.Click
        setdlm2other()
    End Sub

    ''' <summary>
    ''' If the user leaves the prompt empty, all ticks stay cleared while txtdelim keeps its old
    ''' value.
    ''' </summary>
    Sub setdlm2other()
        If lvw.Columns.Count > 0 Then Exit Sub          'Set the dropdown only if columns deleted
        dlmComma.Checked = False
        dlmSpace.Checked = False
        dlmOther.Checked = False
        dlmTab.Checked = False

        Dim tp1 As String = InputBox("Please enter the delimiter ===>", "Read text file").Trim
        If tp1 = "" Then Exit Sub
        txtdelim = tp1
        dlmOther.Checked = True
        dlmOther.Text = "Other: " & tp1
    End Sub

    Private Sub menuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPaste.Click
        pasteText()
    End Sub


    ''' <summary>
    ''' Uses the open dialog as a save picker by turning off its file-exists check. A first save
    ''' starts in the input file's folder, and a later one starts from the current output name.
    ''' </summary>
    Private Sub setoutputfile()      'Set the output file name

        If lvw.Items.Count <= 0 Then Exit Sub          'Only set output filename after at least 1 line data
        If outxlsname = "" Then
            OpenFileDialog1.Reset()
            OpenFileDialog1.FileName = ""
            If infilePath > "" Then OpenFileDialog1.InitialDirectory = infilePath
            Dim fltr As String = "Tab delimited text file(*.xls)|*.xls"
            OpenFileDialog1.Filter = fltr
            OpenFileDialog1.CheckFileExists = False
            OpenFileDialog1.ValidateNames = True
            OpenFileDialog1.ShowDialog()
            Dim nsv As String = OpenFileDialog1.FileName.ToString.Trim
            ' A name without an extension is given ".xls".
            If nsv <> "" AndAlso fname2extension(nsv) = "" Then nsv = nsv & ".xls"
            If nsv <> "" Then
                If System.IO.File.Exists(nsv) Then
                    ' Declining to overwrite leaves outxlsname as it was.
                    If MsgBox(nsv & " exist" & vbCrLf & "Do you want to overwrite it?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                outxlsname = nsv
            End If
        Else
            OpenFileDialog1.Reset()
            OpenFileDialog1.FileName = outxlsname
            OpenFileDialog1.CheckFileExists = False
            OpenFileDialog1.ValidateNames = True
            OpenFileDialog1.ShowDialog()
            Dim nsv As String = OpenFileDialog1.FileName.ToString.Trim
            If fname2extension(nsv) = "" Then nsv = nsv & ".xls"
            If nsv <> "" Then
                If System.IO.File.Exists(nsv) Then
                    If MsgBox(nsv & " exist" & vbCrLf & "Do you want to overwrite it?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                outxlsname = nsv
            End If
        End If
        If outxlsname > "" Then
            menuOfname.Text = "Save to " & outxlsname
        Else
            menuOfname.Text = "Save"
        End If
L0:
    End Sub

    ''' <summary>
    ''' Asks for a target file each time before saving.
    ''' </summary>
    Private Sub menuOfname_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOfname.Click
        setoutputfile()
        save2new()
    End Sub

    Private Sub lsttxtline_mouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsttxtline.MouseLeave
        ToolTip1.Hide(lsttxtline)
    End Sub
    Private Sub lsttxtline_mouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsttxtline.MouseEnter
        If lsttxtline.Items.Count = 0 Then
            ToolTip1.Show("Copy and Paste text lines here", lsttxtline)
        ElseIf lvw.Columns.Count = 0 Then
            ToolTip1.Show("Select a line as variable name, first dataline/last dataline, right click here for menu", lsttxtline)
        End If
    End Sub

    Private Sub lvw_mouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvw.MouseLeave
        ToolTip1.Hide(lvw)
    End Sub
    Private Sub lvw_mouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvw.MouseEnter
        If lsttxtline.Items.Count = 0 Then
            ToolTip1.Show("Copy and Paste text lines to left, and import the text to data here", lvw)
        ElseIf lvw.Columns.Count = 0 Then
            ToolTip1.Show("Select variable name line or first dataline in left, and import the text to data here", lvw)
        ElseIf lvw.Items.Count = 0 Then
            ToolTip1.Show("Select first dataline in left, and import the text to data here", lvw)
        Else
            ToolTip1.Show("Set last dataline, or right click for undo importing", lvw)
        End If
    End Sub

    Private Sub menuSave2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSave2.Click
        save2new()
    End Sub

    ''' <summary>
    ''' Writes the header of kept column titles in display order, then one tab-separated row per
    ''' record, with only the kept columns in that order.
    ''' </summary>
    Sub save2new()

        If outxlsname = "" Then setoutputfile()
        If outxlsname = "" Then Exit Sub

        ' A file that cannot be written is reported, not shown as done.
        On Error GoTo L1
        Dim writelst As String
        Dim dataline(), dlmrep As String
        Dim do_line As Integer
        Dim outcolindex As Integer

        Dim varnameline As String
        dlmrep = txtdelim
        Dim dlmoutrep As String = setDLMrep(dlmrep)
        writelst = ""
        ' Indexed by DisplayIndex, so columns dragged in lvw keep their dragged order in the
        ' output; deleted columns get -1.
        Dim outcols(lvw.Columns.Count) As Integer       'outcols(i): input columns variable # index in output (if deleted, -1)
        outcolindex = 0
        Dim delCols As String = delColumns & " "
        For i As Integer = 1 To lvw.Columns.Count - 1
            If InStr(1, delCols, " " & i & " ") = 0 Then
                outcolindex = outcolindex + 1
                outcols(lvw.Columns(i).DisplayIndex) = i
                If writelst > "" Then writelst = writelst & vbTab
                writelst = writelst & lvw.Columns(i).Text.Trim
            Else
                outcols(lvw.Columns(i).DisplayIndex) = -1           'outcolumn(i)=-1 if var i deleted
            End If
        Next
        varnameline = ""
        Dim outcolumn(outcolindex) As Integer               'Outcolumn(i): display order of varible in varnameline and output file
        Dim outputCol As Integer
        outputCol = 0
        ' outcolumn(k) becomes the lvw column index of the k-th output column. For example, with C
        ' deleted and B dragged before A, outcols is 2, 1, -1 from position 1, the header is
        ' "B<tab>A" and outcolumn holds 2 then 1.
        For i As Integer = 0 To lvw.Columns.Count - 1
            If outcols(i) > 0 Then
                outputCol = outputCol + 1
                If varnameline > "" Then varnameline = varnameline & vbTab
                varnameline = varnameline & lvw.Columns(outcols(i)).Text.Trim
                outcolumn(outputCol) = outcols(i)
            End If
        Next
        Dim vn() As String = Split(" " & vbTab & writelst, vbTab)
        Dim id As Integer = UBound(vn)
        Dim vnr() As String = Split(" " & vbTab & varnameline, vbTab)
        Dim idr As Integer = UBound(vnr)
        menuOfname.Text = "Writing " & outxlsname
        ' A file that was read only in part is reread from disk so that every record reaches the
        ' output, not just the lines held in memory.
        If Me.txtfname > "" And Not readAll Then
            Dim sr As New System.IO.StreamReader(txtfile0, System.Text.Encoding.GetEncoding(rencode))
            Dim sw As New System.IO.StreamWriter(outxlsname, False, System.Text.Encoding.GetEncoding(rencode))
            ' obs1line counts the non-blank lines above the first data line.
            do_line = 0
            ' Line numbers count only non-blank lines from 0, so skipping obs1line of them leaves
            ' the reader at the first data line.
            Do While do_line < obs1line And sr.Peek() <> -1
                If sr.ReadLine().Trim > "" Then do_line = do_line + 1
            Loop
            sw.WriteLine(varnameline)
            Dim Lst_out As Integer = 0
            Dim s As String = ""
            Do While sr.Peek() <> -1
                Dim txtms As String = removeQuotedDlm(sr.ReadLine(), txtdelim, dlmoutrep)
                If txtms.Trim = "" Then Continue Do
                Lst_out = Lst_out + 1

                ' With a delimiter other than tab, stray tabs would add output cells, so they are
                ' removed.
                If txtdelim <> vbTab Then txtms = txtms.Replace(vbTab, "")
                ' The record number is added as field 0, so dataline(k) is input field k, which
                ' matches lvw column k; outcolumn entries are at least 1, so field 0 is never
                ' written.
                dataline = Split(Lst_out & txtdelim & txtms, txtdelim)
                ' A short row gets empty cells, so later cells stay under their titles.
                ReDim Preserve dataline(nInputCol)
                s = dataline(outcolumn(1))
                For i As Integer = 2 To outcolindex
                    s = s & vbTab & dataline(outcolumn(i))
                Next
                sw.WriteLine(s)
                ' The status bar is refreshed every 100 records to limit redrawing.
                If Int(Lst_out / 100) * 100 = Lst_out Then
                    outRecords.Text = "Output records: " & Lst_out
                    StatusStrip1.Refresh()
                End If
                If lastline > 0 Then        'Write only to last line when lastline was set
                    ' The record count stands in for the line number here. With obs1line 5 and
                    ' lastline 14, output stops after 10 records.
                    If Lst_out >= lastline - obs1line + 1 Then Exit Do
                End If
            Loop
            sr.Close()
            sw.Close()
            outRecords.Text = "Output records: " & Lst_out

        ElseIf Me.txtfname = "" Or readAll Then
            Dim sw As New System.IO.StreamWriter(outxlsname, False, System.Text.Encoding.GetEncoding(rencode))
            sw.WriteLine(varnameline)
            Dim Lst_out As Integer = 0
            Dim s As String = ""
            Dim y As Integer = maxlines
            If lastline > 0 Then y = lastline
            For i As Integer = obs1line To y
                ' Lines deleted from the list are blank and are not output.
                If txtline(i).Trim = "" Then Continue For
                Dim txtms As String = removeQuotedDlm(txtline(i), txtdelim, dlmoutrep)
                If txtdelim <> vbTab Then txtms = txtms.Replace(vbTab, "")
                dataline = Split(Lst_out & txtdelim & txtms, txtdelim)
                ' Short rows get empty cells, and fields past nInputCol are dropped.
                ReDim Preserve dataline(nInputCol)
                s = dataline(outcolumn(1))
                For j As Integer = 2 To outcolindex
                    s = s & vbTab & dataline(outcolumn(j))
                Next
                sw.WriteLine(s)
                Lst_out = Lst_out + 1
                outRecords.Text = "Output records: " & Lst_out
                StatusStrip1.Refresh()
            Next
            sw.Close()
        End If
        menuOfname.Text = menuOfname.Text & " Done!"
        Exit Sub
' Any error while writing lands here, and the message is shown in the save menu text.
L1:
        menuOfname.Text = menuOfname.Text & " Failed: " & Err.Description
    End Sub

    ''' <summary>
    ''' Open is allowed only when the list is empty, paste and append only before rows are shown,
    ''' and save only once rows exist.
    ''' </summary>
    Private Sub menuFile_dropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFile.DropDownOpening

        menuPaste.Enabled = False
        menuAppend.Enabled = False
        menuSave2.Enabled = False
        menuOpen.Enabled = False

        If lsttxtline.Items.Count <= 0 Then
            menuOpen.Enabled = True
        End If
        If lvw.Items.Count <= 0 Then
            If (Me.txtfname = "" Or readAll) And Clipboard.GetText.ToString.Trim > "" Then
                menuPaste.Enabled = True
            End If
            If readAll Then
                menuAppend.Enabled = True
            End If
        Else
            menuSave2.Enabled = True
        End If
        If outxlsname > "" Then
            menuSave2.Text = "Save to: " & fname2fname(outxlsname)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the guard in the delimiter setters, so the menu cannot change the delimiter once
    ''' columns are built.
    ''' </summary>
    Private Sub menuDelimiter_dropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDelimiter.DropDownOpening
        If lvw.Columns.Count > 0 Then
            dlmComma.Enabled = False
            dlmTab.Enabled = False
            dlmOther.Enabled = False
            dlmSpace.Enabled = False
        Else
            dlmComma.Enabled = True
            dlmTab.Enabled = True
            dlmOther.Enabled = True
            dlmSpace.Enabled = True
        End If
    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        showHelp(Me.Name.ToString.Trim)
    End Sub

    ''' <summary>
    ''' Takes over lsttxtline's window handle so it can see every message sent to the list; message
    ''' 277 raises MyScroll, and every message still goes on to the base handler.
    ''' </summary>
    Private Class MyListener
        Inherits NativeWindow

        Private Const WM_MOUSEACTIVATE As Integer = &H21        'Objects and the mouse movement so that the mouse scroll go to the right object
        Private Const WM_MOUSEMOVE As Integer = &H200

        Private ctrl As Control
        Public Sub New(ByVal ctrl As Control)
            AssignHandle(ctrl.Handle)
        End Sub

        Public Event MyScroll(ByVal sender As Object, ByVal e As EventArgs)

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' Listen for operating system messages

            Select Case m.Msg
                Case WM_MOUSEMOVE
                Case WM_MOUSEACTIVATE
                Case 277
                    RaiseEvent MyScroll(ctrl, New System.EventArgs())
                Case Else

            End Select
            ' Passing each message on keeps the list scrolling, painting and taking input as
            ' usual.
            MyBase.WndProc(m)
            Return
        End Sub
    End Class

    ''' <summary>
    ''' Adds another file after the current lines. The "$" around both sides lets the search match
    ''' only a whole recorded path, ignoring letter case.
    ''' </summary>
    Private Sub menuAppend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAppend.Click
        OpenFileDialog1.Reset()
        OpenFileDialog1.FileName = ""
        Dim fltr As String = "Text file(*.csv,*.txt,*.dat,*.xls)|*.xls;*.csv;*.dat;*.txt"
        OpenFileDialog1.Filter = fltr
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.ShowDialog()
        Dim file2open As String = OpenFileDialog1.FileName.ToString
        If file2open <> "" Then

            If Not System.IO.File.Exists(file2open) Then
                MsgBox("File not exist!")
                Exit Sub
            End If
            If InStr(txtfname & "$", "$" & file2open & "$", vbTextCompare) > 0 Then
                MsgBox("File already read!")
                Exit Sub
            End If
            appendTxtFile(file2open)

        End If

    End Sub

    ''' <summary>
    ''' Chooses the first file to read and refuses one already recorded in txtfname.
    ''' </summary>
    Private Sub menuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpen.Click
        OpenFileDialog1.Reset()
        OpenFileDialog1.FileName = ""
        Dim fltr As String = "Text file(*.csv,*.txt,*.dat,*.xls)|*.xls;*.csv;*.dat;*.txt"
        OpenFileDialog1.Filter = fltr
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.ShowDialog()
        Dim file2open As String = OpenFileDialog1.FileName.ToString
        If file2open <> "" Then

            If Not System.IO.File.Exists(file2open) Then
                MsgBox("File not exist!")
                Exit Sub
            End If
            If InStr(txtfname & "$", "$" & file2open & "$", vbTextCompare) > 0 Then
                MsgBox("File already read!")
                Exit Sub
            End If
            loadTxtFile(file2open)

        End If
    End Sub

End Class
