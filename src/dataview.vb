' Shows a tab-separated text file in a ListView. The file is loaded into the array t, and rows are
' added to the view 1000 at a time. formload reads the file, uses the row at minNum as column
' titles and fills rows up to curNum. When the mouse wheel, keys or scroll messages caught by
' MyListener bring the top row within 200 of curNum, showmorelines adds more rows. Column menus
' can hide, rename or sort columns, and save2xls writes the visible rows and columns. Closing only
' hides the form, so formload can reuse it.
Imports System.IO

Public Class dataview
    Dim curFile As String = ""
    ''' <summary>
    ''' curNum is the index in t of the last line added to the list. maxNum is the last non-blank
    ''' line, and minNum is the index of the header line.
    ''' </summary>
    Dim curNum As Integer = 1000
    Dim maxNum, minNum As Integer
    Dim sltcolumn As Integer
    ''' <summary>
    ''' readAll is true once the whole file is in t. showAll is true once every line up to maxNum is
    ''' in the list.
    ''' </summary>
    Dim readAll, showAll As Boolean
    Dim t() As String
    ''' <summary>
    ''' Space-separated indexes of hidden columns, such as " 2 5". Searches pad both sides with
    ''' spaces, so " 2 " cannot match inside " 12 ".
    ''' </summary>
    Dim delColumns As String
    ''' <summary>
    ''' Returns at once if the file is missing. It also returns if the same path, compared without
    ''' case, is already loaded and reload is False.
    ''' </summary>
    Sub formload(ByVal tdtFilename As String, Optional ByVal reload As Boolean = False, Optional ByVal txtfname As String = "")
        If Not File.Exists(tdtFilename) Then Return
        If StrComp(tdtFilename, curFile, CompareMethod.Text) = 0 And reload = False Then Return
        Dim sucessopenned As Boolean = False
        ' If the StreamReader cannot be created, for example because the file is locked, control
        ' skips to the message and the form is closed, which actually only hides it.
        On Error GoTo L0
        Dim txtstr As New StreamReader(tdtFilename, System.Text.Encoding.GetEncoding(rencode))
        sucessopenned = True
L0:
100:
        If sucessopenned = False Then MsgBox("File is open, please close it and read it again!") : Me.Close() : Exit Sub
        ' From here on, any run-time error is ignored and execution continues with the next
        ' statement.
        On Error Resume Next
        curFile = tdtFilename
        If txtfname = "" Then
            Me.Text = fname2fname(tdtFilename)
        Else
            Me.Text = txtfname
        End If
        ToolStripStatusLabel3.Text = tdtFilename
        t = Nothing
        lstdata.Items.Clear()
        lstdata.Columns.Clear()
        minNum = 0
        Dim extenFile As String = fname2extension(tdtFilename).ToString.ToUpper.Trim
        readAll = False
        Dim fi As New FileInfo(tdtFilename)
        If fi.Length > 2000000 Then 'file size bigger than 2Mb
            Dim ln As Integer = 0
            ReDim t(10000)
            While txtstr.Peek <> -1
                t(ln) = txtstr.ReadLine
                ln += 1
                ' The user is asked once, at 10000 lines. Answering No keeps t(0) to t(9999), so
                ' maxNum becomes 9999.
                If ln = 10000 And readAll = False Then
                    If MsgBox("File is too big, 10000 lines had been read, do you want to read all lines?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit While
                    readAll = True
                End If
                If ln > 100000 Then
                    ReDim Preserve t(ln)
                ElseIf ln > 50000 Then
                    ReDim Preserve t(100000)
                ElseIf ln > 10000 Then
                    ReDim Preserve t(50000)
                End If
            End While
            maxNum = ln - 1
        Else
            readAll = True
            ' Smaller files are read whole and split on CR LF or LF.
            t = Split(Replace(txtstr.ReadToEnd, vbNewLine, vbLf), vbLf)
            maxNum = UBound(t)
        End If
        txtstr.Close()
        ' Trailing blank or whitespace-only lines are dropped, so a final newline does not become
        ' an empty record.
        While maxNum >= 0 AndAlso Trim(t(maxNum)) = ""
            maxNum -= 1
        End While

        ' For EPD files, a numeric first line gives the number of lines to skip. If t(0) is "3",
        ' the headers come from t(4) and the data starts at t(5), shown as row 1.
        If extenFile = "EPD" And IsNumeric(t(0)) Then
            minNum = t(0) + 1
        End If
        showAll = False
        ' curNum counts from index 0 of t, not from minNum. With maxNum 250, every line is shown
        ' and showAll becomes True.
        curNum = Math.Min(maxNum, 1000)
        If curNum = maxNum Then showAll = True
        ToolStripStatusLabel1.Text = "Total " & maxNum & " records read"
        lstdata.Columns.Add("#")
        Dim t2() As String = Split(t(minNum), vbTab)
        For numcolumn As Integer = 0 To UBound(t2)
            lstdata.Columns.Add(t2(numcolumn))
        Next
        For line As Integer = minNum + 1 To curNum
            t2 = Split(t(line), vbTab)
            ' The "#" column holds the line's position after the header. Each field becomes a
            ' subitem, so field k lines up with column k+1.
            Dim newLineitem As New ListViewItem(line - minNum)
            For numcolumn As Integer = 0 To UBound(t2)
                newLineitem.SubItems.Add(t2(numcolumn))
            Next
            lstdata.Items.Add(newLineitem)
        Next
        ' A new load starts with no hidden columns.
        delColumns = ""
    End Sub
    ''' <summary>
    ''' Appends t(curNum+1) onward, either the next 1000 lines or everything up to maxNum. Example:
    ''' with curNum 1000 and maxNum 2500, the first call adds 1001 to 2000 and the next adds 2001 to
    ''' 2500 and sets showAll. Once curNum equals maxNum, the loop adds nothing.
    ''' </summary>
    Sub showmorelines(ByVal allshow As Boolean)
        Dim firstshownum As Integer = curNum + 1
        If allshow = False Then
            curNum = Math.Min(curNum + 1000, maxNum)
            If curNum = maxNum Then showAll = True
        Else
            curNum = maxNum
            showAll = True
        End If
        For line As Integer = firstshownum To curNum
            Dim t2() As String = Split(t(line), vbTab)
            Dim newLineitem As New ListViewItem(line - minNum)
            For numcolumn As Integer = 0 To UBound(t2)
                newLineitem.SubItems.Add(t2(numcolumn))
            Next
            lstdata.Items.Add(newLineitem)
        Next
    End Sub
    Private Sub ToolStripStatusLabel2_Click(sender As Object, e As EventArgs)
        showmorelines(False)
    End Sub
    ''' <summary>
    ''' Error resumption covers TopItem being Nothing when the list is empty.
    ''' </summary>
    Private Sub lstdata_mousewheel(sender As Object, e As MouseEventArgs) Handles lstdata.MouseWheel
        On Error Resume Next
        If lstdata.TopItem.Index > curNum - 200 Then showmorelines(False)
    End Sub
    Private Sub lstdata_keydown(sender As Object, e As EventArgs) Handles lstdata.KeyDown
        On Error Resume Next
        If lstdata.TopItem.Index > curNum - 200 Then showmorelines(False)
    End Sub
    ''' <summary>
    ''' Cancelling the close keeps the instance and its loaded data for the next formload.
    ''' </summary>
    Private Sub Me_closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Hide()
        e.Cancel = True
    End Sub
    Private WithEvents sl As MyListener
    Private Sub sl_MyScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles sl.MyScroll
        If lstdata.TopItem.Index > curNum - 200 Then showmorelines(False)
    End Sub
    Private Sub dataview_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The form is sized to 90% of the working area, with at least 1050 by 750 when the screen
        ' is large enough.
        Me.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.9
        Me.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height * 0.9
        If Me.Width < 1080 And System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width >= 1050 Then
            Me.Width = 1050
        End If
        If Me.Height < 750 And System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height >= 750 Then
            Me.Height = 750
        End If
        sl = New MyListener(lstdata)
    End Sub
    ''' <summary>
    ''' The menu is rebuilt on each right click. Saving is offered only when every line is shown, so
    ''' the export is not limited to the first pages.
    ''' </summary>
    Private Sub lstdata_rClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstdata.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then ' Makes right click menu appear
            Dim cm As New ContextMenuStrip
            cm.Items.Add("Refresh", Nothing, AddressOf reloadfile)
            If lstdata.SelectedItems.Count > 0 Then cm.Items.Add("Delete selected data lines", Nothing, AddressOf delSltTxtlines)
            If lstdata.Items.Count > 0 Then cm.Items.Add("Clear all data lines", Nothing, AddressOf cleartxtlines)
            If showAll = True And lstdata.Items.Count > 0 Then
                cm.Items.Add(New ToolStripSeparator)
                cm.Items.Add("Save to .xls file", Nothing, AddressOf save2xls)
            End If
            Dim extention As String = fname2extension(curFile).ToString.ToUpper
            If extention = "XLS" Or extention = "XLSX" Then
                cm.Items.Add(New ToolStripSeparator)
                cm.Items.Add("Open file with Excel", Nothing, AddressOf openwexcel)
            End If
            cm.Show(Cursor.Position, ToolStripDropDownDirection.Right)
        End If
    End Sub
    ''' <summary>
    ''' Clearing curFile defeats the same-file check, so formload rereads the file from disk and
    ''' discards row deletions, hidden columns and renames.
    ''' </summary>
    Sub reloadfile()
        Dim fname As String = curFile
        curFile = ""
        formload(fname, False)
    End Sub
    ''' <summary>
    ''' Rows are removed only from the view. t and curNum are untouched, so Refresh brings the rows
    ''' back.
    ''' </summary>
    Sub delSltTxtlines()
        Dim sl As ListView.SelectedListViewItemCollection = lstdata.SelectedItems
        For Each Itm As Object In sl
            lstdata.Items.Remove(Itm)
        Next
    End Sub
    Sub cleartxtlines()
        lstdata.Items.Clear()
    End Sub
    ''' <summary>
    ''' The clicked column is kept in sltcolumn for the menu handlers. Date sorting is offered only
    ''' when that column's cell in the first row parses as a date.
    ''' </summary>
    Private Sub lstdata_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstdata.ColumnClick
        If lstdata.Items.Count = 0 Then Exit Sub ' no line found, exit
        sltcolumn = e.Column
        Dim ifDate As Boolean = IsDate(lstdata.Items(0).SubItems(sltcolumn).Text)
        Dim cm As New ContextMenuStrip ' Makes right click menu appear
        If sltcolumn >= 0 Then
            cm.Items.Add("Delete this column", Nothing, AddressOf deleteColumn)
            cm.Items.Add("Change column title", Nothing, AddressOf changeName)
            cm.Items.Add(New ToolStripSeparator)
            cm.Items.Add("Sort by this column (as numeric)", Nothing, AddressOf sortColNumeric)
            cm.Items.Add("Sort by this column (as string)", Nothing, AddressOf sortColString)
            If ifDate Then cm.Items.Add("Sort by this column (as date)", Nothing, AddressOf sortColDate)
        End If
        cm.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub
    Sub changeName()
        Dim newname As String = InputBox("Please enter new column title ==>", DefaultResponse:=lstdata.Columns(sltcolumn).Text)
        ' The title is changed only when the new text is non-empty and differs ignoring case.
        If newname > "" And StrComp(newname, lstdata.Columns(sltcolumn).Text, CompareMethod.Text) <> 0 Then
            lstdata.Columns(sltcolumn).Text = newname
        End If
    End Sub
    Sub deleteColumn()
        If MsgBox("Do you want to delete this column?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        ' The column is hidden with zero width instead of being removed, so subitem indexes still
        ' match column indexes.
        lstdata.Columns(sltcolumn).Width = 0
        delColumns = delColumns & " " & sltcolumn
    End Sub
    Sub sortColNumeric()
        ' The remaining lines are loaded first, so the sort covers the whole file and not just the
        ' rows shown so far.
        If Not showAll Then showmorelines(True)
        SortMyListView(lstdata, sltcolumn, True, False, "Numeric")
    End Sub
    Sub sortColString()
        If Not showAll Then showmorelines(True)
        SortMyListView(lstdata, sltcolumn, True, False, "String")
    End Sub
    Sub sortColDate()
        If Not showAll Then showmorelines(True)
        SortMyListView(lstdata, sltcolumn, True, False, "Date")
    End Sub
    Private Sub lstdata_ColumnWidthChange(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles lstdata.ColumnWidthChanging
        If Trim(delColumns) <> "" Then
            ' Stops a hidden column from being dragged back to a non-zero width, and forces it
            ' back to zero.
            If InStr(1, delColumns & " ", " " & e.ColumnIndex & " ", CompareMethod.Binary) > 0 And e.NewWidth > 0 Then
                MsgBox(lstdata.Columns(e.ColumnIndex).Text & " deleted!")
                e.Cancel = True
                lstdata.Columns(e.ColumnIndex).Width = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' The open-file dialog serves as a save picker because CheckFileExists is off. The output is
    ''' tab-separated text in the rencode encoding, whatever extension is chosen.
    ''' </summary>
    Sub save2xls()
        OpenFileDialog1.Reset()
        OpenFileDialog1.CheckFileExists = False
        OpenFileDialog1.ValidateNames = True
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Save to a file"
        OpenFileDialog1.ShowDialog()
        Dim fname As String = OpenFileDialog1.FileName.Trim
        If fname = "" Then Exit Sub
        Me.Text = "Write to " & fname
        Dim maxrow As Integer = lstdata.Items.Count - 1
        Dim maxcol As Integer = lstdata.Columns.Count - 1
        ' colSeq maps display position to column index, with -1 for empty slots. Example: for
        ' columns #, A, B and C, with C dragged before A and B hidden, colSeq is [-1, 3, 1, -1].
        ' That gives " 3 1", so C is written before A.
        Dim colSeq(maxcol) As Integer
        For col As Integer = 0 To maxcol
            colSeq(col) = -1
        Next
        For col As Integer = 1 To maxcol ' first column in list is the line number, start from 1
            If InStr(1, delColumns & " ", " " & col & " ", CompareMethod.Binary) <= 0 Then colSeq(lstdata.Columns(col).DisplayIndex) = col
        Next
        Dim outLine As String = ""
        For col As Integer = 0 To maxcol
            If colSeq(col) >= 0 Then outLine = outLine & " " & colSeq(col)
        Next
        Dim seqColNum() As String = Split(Trim(outLine), " ")
        Dim colnum As Integer = 0
        colnum = seqColNum(0)
        outLine = lstdata.Columns(colnum).Text
        For col As Integer = 1 To UBound(seqColNum)
            colnum = seqColNum(col)
            outLine = outLine & vbTab & lstdata.Columns(colnum).Text
        Next
        ' Any error while writing jumps to L1, which reports it and closes the writer.
        On Error GoTo L1
        Dim sw As New StreamWriter(fname, False, System.Text.Encoding.GetEncoding(rencode))
        sw.WriteLine(outLine)
        For line As Integer = 0 To maxrow
            colnum = seqColNum(0)
            outLine = cellText(lstdata.Items(line), colnum)
            For col As Integer = 1 To UBound(seqColNum)
                colnum = seqColNum(col)
                outLine = outLine & vbTab & cellText(lstdata.Items(line), colnum)
            Next
            sw.WriteLine(outLine)
            ' The title is updated every 100 rows, when line+1 is a multiple of 100.
            If Int((line + 1) / 100) * 100 = line + 1 Then Me.Text = "Write to " & fname & " #" & line
        Next
        sw.Close()
        Me.Text = "Write to " & fname & " #" & maxrow
        MsgBox("Write to " & fname & ", done!")
        Exit Sub
L1:
        MsgBox("Write to " & fname & " failed: " & Err.Description)
        If Not sw Is Nothing Then sw.Close()
    End Sub
    ''' <summary>
    ''' Returns empty text for columns past the end of a row, which happens when a line has fewer
    ''' fields than there are headers.
    ''' </summary>
    Private Function cellText(ByVal itm As ListViewItem, ByVal col As Integer) As String
        If col < itm.SubItems.Count Then Return itm.SubItems(col).Text
        Return ""
    End Function
    Private Sub openwexcel()
        On Error Resume Next
        ' The configured program gets the path in quotes so spaces survive. Without one, the file
        ' opens through its shell association, and any failure is ignored.
        If MainFrame.excelExe > "" Then
            Process.Start(MainFrame.excelExe, """" & curFile & """")
        Else
            Process.Start(curFile)
        End If
    End Sub
    ''' <summary>
    ''' Subclasses the list's window so that scrollbar use, which the ListView does not report as an
    ''' event, can also trigger loading more rows.
    ''' </summary>
    Private Class MyListener
        Inherits NativeWindow
        Public Event MyScroll(ByVal sender As Object, ByVal e As System.EventArgs)
        Private Const WM_MOUSEACTIVATE = &H21
        Private Const WM_MOUSEMOVE As Integer = &H200

        Dim ctrl As Control
        Public Sub New(ByVal ctrl As Control)
            Me.AssignHandle(ctrl.Handle)
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            ' MyScroll is raised for either listed message before the default processing runs.
            If m.Msg = &H114 Or m.Msg = &H115 Then RaiseEvent MyScroll(ctrl, New EventArgs)
            MyBase.WndProc(m)
        End Sub
    End Class

End Class
