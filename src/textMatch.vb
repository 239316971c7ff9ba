''' <summary>
''' Loads two delimited text tables into the list views lvw and lvw2, lets the user edit their
''' columns and rows, combines or matches them, and writes table 1 out as tab-separated text. Data
''' enters through loadTxtFile or the clipboard paste methods, which detect the delimiter with
''' getDelim, build headers with getlvwColumn and add rows with showdataline. Header menus record
''' the clicked column in sltcolumn or sltcolumn2 and the table in curlvw, and the handlers they
''' offer read those fields afterward; row menus do the same with pastIdx. Each table's ID column is
''' kept as its plain title (id, id2) and index (idcol, idcol2), and the match methods pass both
''' tables through SortMyListView on it and walk them together. setColOrder captures column display
''' order into cOrder and cOrder2, which row combining, column combining and save2new index through,
''' so it must run before them.
''' </summary>
Public Class textMatch
    ''' <summary>
    ''' Path of the file loaded into table 1, empty when the table came from the clipboard or was
    ''' cleared; loadTxtFile compares against it to skip reloading the same file, and enableSave
    ''' falls back to the default output name while it is empty.
    ''' </summary>
    Private fname As String
    Private fname2 As String
    ''' <summary>
    ''' Path that save2new writes to; every place that assigns it also resets overwrite, so the
    ''' exists prompt is shown again for a new name.
    ''' </summary>
    Private outxlsname As String
    ''' <summary>
    ''' Plain title of table 1's ID column, without the "*" marker shown in its header; an empty
    ''' value means no ID is set, which is what the menus test before offering the match actions.
    ''' </summary>
    Private id As String
    Private id2 As String
    Private wColStr As String
    Private wColStr2 As String
    ''' <summary>
    ''' Highest field index of table 1 as returned by getlvwColumn, one less than the column count;
    ''' showdataline drops fields beyond it.
    ''' </summary>
    Private ncol As Integer
    Private ncol2 As Integer
    ''' <summary>
    ''' Which table a row menu or File menu action targets: 1 or 2, with 0 making clearData,
    ''' deleteSltLines and the paste methods do nothing.
    ''' </summary>
    Private pastIdx As Integer
    ''' <summary>
    ''' Column index last clicked in table 1's header; deleteColumn, changeName, the sort handlers
    ''' and setColumn2ID read it after the menu closes.
    ''' </summary>
    Private sltcolumn As Integer
    Private sltcolumn2 As Integer
    ''' <summary>
    ''' Table whose header was last clicked, 1 or 2, so the shared column-menu handlers know whether
    ''' to use sltcolumn or sltcolumn2.
    ''' </summary>
    Private curlvw As Integer
    ''' <summary>
    ''' Column index of table 1's ID, -1 when none; deleteColumn shifts it left when a column before
    ''' it is removed.
    ''' </summary>
    Private idcol As Integer
    Private idcol2 As Integer
    Private delColConfirm As Boolean
    Private delRowConfirm As Boolean
    ''' <summary>
    ''' Set once table 1's columns were reordered or deleted, telling rowCombine that rows cannot be
    ''' moved as they are and cells must be copied by display position.
    ''' </summary>
    Private colReorder As Boolean
    Private colReorder2 As Boolean
    ''' <summary>
    ''' True once the user agreed to replace an existing output file, so later saves to the same
    ''' name do not ask again.
    ''' </summary>
    Private overwrite As Boolean
    ''' <summary>
    ''' Maps display position to column index for table 1, filled by setColOrder; cOrder(0) is the
    ''' index of the column shown leftmost.
    ''' </summary>
    Private cOrder() As Integer
    Private cOrder2() As Integer

    ''' <summary>
    ''' Sizes the form to 90% of the primary working area, then raises it to 1050 by 750 where the
    ''' screen allows. For an area 1100 pixels wide the width starts at 990, which is under 1080
    ''' with room for 1050, so it becomes 1050.
    ''' </summary>
    Private Sub mybase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Width = Screen.PrimaryScreen.WorkingArea.Width * 0.9
        Me.Height = Screen.PrimaryScreen.WorkingArea.Height * 0.9
        If Me.Width < 1080 And Screen.PrimaryScreen.WorkingArea.Width >= 1050 Then
            Me.Width = 1050
        End If
        If Me.Height < 750 And Screen.PrimaryScreen.WorkingArea.Height >= 750 Then
            Me.Height = 750
        End If
        refreshme()
    End Sub
    ''' <summary>
    ''' Returns the form to its empty state: default output file in the user's Personal folder, no
    ''' loaded file names, no ID columns, deletion confirmations on, and saving disabled until
    ''' enableSave finds rows.
    ''' </summary>
    Public Sub refreshme()
        outxlsname = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\tmpoutput.xls"
        txtoutfname.Text = "Output to: " + outxlsname
        fname = ""
        fname2 = ""
        idcol = -1
        id = ""
        idcol2 = -1
        id2 = ""
        delColConfirm = True
        delRowConfirm = True
        btnsave.Enabled = False
        txtoutfname.Enabled = False
        overwrite = False
        lineout.Text = ""
    End Sub
    ''' <summary>
    ''' Reads a delimited text file into table 1 or 2, chosen by idx; the first line gives both the
    ''' column titles and the delimiter, and each later line becomes a row. Loading table 1 also
    ''' renames the output file after the loaded path.
    ''' </summary>
    Public Sub loadTxtFile(ByVal thetxtfile As String, ByVal idx As Integer)
        Dim FileOpen As Boolean = False
        Dim txtline As String
        Dim Dlmiter As String
        Dim openFile As System.IO.StreamReader

        ' Any error while opening the reader, such as a file locked by another program, jumps to
        ' L0 with FileOpen still False, so the message below is shown and nothing is loaded.
        On Error GoTo L0

        openFile = New System.IO.StreamReader(thetxtfile, System.Text.Encoding.GetEncoding(rencode))
        FileOpen = True

L0:
100:
        If FileOpen = False Then
            MsgBox("File is open, please close it and read it again!")
            Exit Sub
        End If
        If idx = 1 Then
            ' Picking the same path again, compared without regard to case, leaves the table as it
            ' is.
            If StrComp(thetxtfile, fname, CompareMethod.Text) = 0 And thetxtfile > "" Then
                Exit Sub
            End If
            fname = thetxtfile
            lvw.Items.Clear()
            lvw.Columns.Clear()
            colReorder = False
            id = "" : idcol = -1
            ' The first line is trimmed before use; a blank first line stops the load after the
            ' table has already been cleared.
            txtline = Trim(openFile.ReadLine)
            If txtline = "" Then
                MsgBox(thetxtfile & " is blank")
                openFile.Close()
                Exit Sub
            End If
            Dlmiter = getDelim(txtline)
            If Dlmiter = "" Then
                MsgBox("Undetermined file format!")
                openFile.Close()
                Exit Sub
            End If
            ' The header line sets the column titles, and ncol bounds how many fields each data
            ' line may fill.
            ncol = getlvwColumn(txtline, Dlmiter, 1, False)
            ' Peek returning -1 marks the end of the stream; empty lines are passed over by
            ' showdataline.
            While openFile.Peek <> -1
                showdataline(openFile.ReadLine, Dlmiter, ncol, 1)
            End While
            openFile.Close()
            sltcolumn = -1
            ' The output name is built from the loaded path via fname2pname with "_new.xls"
            ' appended, and the overwrite prompt is re-armed for it.
            outxlsname = fname2pname(fname) & "_new.xls"
            overwrite = False
            txtoutfname.Text = "Output to: " & outxlsname
        ElseIf idx = 2 Then
            If StrComp(thetxtfile, fname2, CompareMethod.Text) = 0 And thetxtfile > "" Then
                Exit Sub
            End If
            fname2 = thetxtfile
            lvw2.Items.Clear()
            lvw2.Columns.Clear()
            colReorder2 = False
            id2 = "" : idcol2 = -1
            txtline = Trim(openFile.ReadLine)
            If txtline = "" Then
                MsgBox(thetxtfile & " is blank")
                openFile.Close()
                Exit Sub
            End If
            Dlmiter = getDelim(txtline)
            If Dlmiter = "" Then
                MsgBox("Undetermined file format!")
                openFile.Close()
                Exit Sub
            End If
            ncol2 = getlvwColumn(txtline, Dlmiter, 2, False)
            While openFile.Peek <> -1
                showdataline(openFile.ReadLine, Dlmiter, ncol2, 2)
            End While
            openFile.Close()
            sltcolumn2 = -1
        End If

    End Sub
    ''' <summary>
    ''' Picks the field separator from a sample line in fixed priority: tab, then comma, then space,
    ''' so "a b,c" yields a comma. An empty result means none was found, which loadTxtFile reports
    ''' as an undetermined format.
    ''' </summary>
    Public Function getDelim(ByVal txt As String) As String
        If InStr(txt, vbTab) > 0 Then
            getDelim = vbTab
        ElseIf InStr(txt, ",") > 0 Then
            getDelim = ","
        ElseIf InStr(txt, " ") > 0 Then
            getDelim = " "
        Else
            getDelim = ""
        End If
    End Function
    ''' <summary>
    ''' Splits the header text with dlm and rebuilds the chosen table's columns, titled by the
    ''' fields or, when line1txt is True, by V1, V2 and so on for a first line that holds data
    ''' rather than titles. It returns the highest field index, so "id,name,age" gives 2; empty text
    ''' gives 0 without touching the columns.
    ''' </summary>
    Public Function getlvwColumn(ByVal vnametxt As String, ByVal dlm As String, ByVal idx As Integer, ByVal line1txt As Boolean) As Integer
        Dim x As Integer
        Dim ncol As Integer

        ncol = 0
        If vnametxt = "" Then
            getlvwColumn = ncol
            Exit Function
        End If
        Dim arr() As String = Split(vnametxt, dlm)
        ncol = UBound(arr)
        If idx = 1 Then
            lvw.Columns.Clear()
            For x = 0 To ncol
                If Not line1txt Then
                    lvw.Columns.Add(CStr(arr(x)))
                Else
                    lvw.Columns.Add(Trim("V" & x + 1))
                End If
            Next
        ElseIf idx = 2 Then
            lvw2.Columns.Clear()
            For x = 0 To ncol
                If Not line1txt Then
                    lvw2.Columns.Add(CStr(arr(x)))
                Else
                    lvw2.Columns.Add(Trim("V" & x + 1))
                End If
            Next
        End If
        getlvwColumn = ncol
    End Function
    ''' <summary>
    ''' Adds one delimited line as a row of table idx, keeping at most nfld + 1 cells: with nfld 2,
    ''' "x,y,z,w" keeps x, y and z, while "x" gives a row of one cell. After each row the line-count
    ''' label is updated and the matching status strip repainted.
    ''' </summary>
    Public Sub showdataline(ByVal datatxt As String, ByVal dlm As String, ByVal nfld As Integer, ByVal idx As Integer)
        Dim itm As ListViewItem
        Dim ncol As Integer
        Dim x As Integer
        ' With Resume Next, a failing step is passed over and the rest of the method still runs.
        On Error Resume Next

        If datatxt = "" Then
            Exit Sub
        End If
        Dim arr() As String = Split(datatxt, dlm)
        ncol = Math.Min(nfld, UBound(arr))
        itm = New ListViewItem(arr(0))
        For x = 1 To ncol
            itm.SubItems.Add(arr(x))
        Next
        If idx = 1 Then
            lvw.Items.Add(itm)
            lines1.Text = lvw.Items.Count & " lines"
            StatusStrip1.Refresh()
        Else
            lvw2.Items.Add(itm)
            lines2.Text = lvw2.Items.Count & " lines"
            StatusStrip2.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Opens the column menu for table 1 and records the clicked column and table in sltcolumn and
    ''' curlvw, which the menu's handlers read when an item is chosen. Nothing happens while the
    ''' table has no rows.
    ''' </summary>
    Private Sub lvw_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvw.ColumnClick
        Dim colmenu As ContextMenuStrip
        Dim columnClicked As Integer = e.Column
        Dim isDateCol As Boolean

        If lvw.Items.Count <= 0 Then Exit Sub

        sltcolumn = columnClicked
        curlvw = 1
        ' The date sort is offered only when the first row has a cell in this column that parses as a date.
        isDateCol = sltcolumn < lvw.Items.Item(0).SubItems.Count AndAlso IsDate(lvw.Items.Item(0).SubItems(sltcolumn).Text)
        colmenu = New ContextMenuStrip

        If sltcolumn >= 0 Then
            ' Deleting is offered only while more than one column remains, so the table always
            ' keeps a column.
            If lvw.Columns.Count > 1 Then
                colmenu.Items.Add("Delete this column", Nothing, AddressOf deleteColumn)
            End If
            colmenu.Items.Add("Change column title", Nothing, AddressOf changeName)
            colmenu.Items.Add("Sort by this column (as numeric)", Nothing, AddressOf sortColNumeric)
            colmenu.Items.Add("Sort by this column (as string)", Nothing, AddressOf sortColString)
            If isDateCol Then
                colmenu.Items.Add("Sort by this column (as date)", Nothing, AddressOf sortColDate)
            End If
            ' Only one ID column is allowed per table: with one set, the menu offers to unset it
            ' instead of setting another.
            If id = "" Then
                colmenu.Items.Add("Set as primary ID", Nothing, AddressOf setColumn2ID)
            Else
                colmenu.Items.Add("Unset as primary ID", Nothing, AddressOf usSetColumn2ID)
            End If
        End If
        colmenu.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub
    ''' <summary>
    ''' Same column menu for table 2, recording sltcolumn2 and setting curlvw to 2.
    ''' </summary>
    Private Sub lvw2_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvw2.ColumnClick
        Dim colmenu As ContextMenuStrip
        Dim columnClicked As Integer = e.Column
        Dim isDateCol As Boolean

        If lvw2.Items.Count <= 0 Then Exit Sub

        sltcolumn2 = columnClicked
        curlvw = 2
        isDateCol = sltcolumn2 < lvw2.Items.Item(0).SubItems.Count AndAlso IsDate(lvw2.Items.Item(0).SubItems(sltcolumn2).Text)
        colmenu = New ContextMenuStrip

        If sltcolumn2 >= 0 Then
            If lvw2.Columns.Count > 1 Then
                colmenu.Items.Add("Delete this column", Nothing, AddressOf deleteColumn)
            End If
            colmenu.Items.Add("Change column title", Nothing, AddressOf changeName)
            colmenu.Items.Add("Sort by this column (as numeric)", Nothing, AddressOf sortColNumeric)
            colmenu.Items.Add("Sort by this column (as string)", Nothing, AddressOf sortColString)
            If isDateCol Then
                colmenu.Items.Add("Sort by this column (as date)", Nothing, AddressOf sortColDate)
            End If
            If id2 = "" Then
                colmenu.Items.Add("Set as primary ID", Nothing, AddressOf setColumn2ID)
            Else
                colmenu.Items.Add("Unset as primary ID", Nothing, AddressOf usSetColumn2ID)
            End If
        End If
        colmenu.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub
    ''' <summary>
    ''' Removes the clicked column from whichever table curlvw names, after a Yes/No confirmation.
    ''' </summary>
    Public Sub deleteColumn()
        If MsgBox("Do you want to delete this column?", vbYesNo) = MsgBoxResult.No Then
            Exit Sub
        End If
        Dim x As Integer

        If curlvw = 1 Then
            ' The same index is removed from every row that has it so the cells stay under their headers.
            ' colReorder is set so row appending takes the mapped path.
            lvw.Columns.RemoveAt(sltcolumn)
            colReorder = True
            ' The ID follows its column: deleting it unsets the ID, deleting one to its left moves it.
            If sltcolumn = idcol Then id = "" : idcol = -1
            If sltcolumn < idcol Then idcol = idcol - 1
            For x = 0 To lvw.Items.Count - 1
                If sltcolumn < lvw.Items(x).SubItems.Count Then lvw.Items(x).SubItems.RemoveAt(sltcolumn)
            Next

        Else
            lvw2.Columns.RemoveAt(sltcolumn2)
            colReorder2 = True
            If sltcolumn2 = idcol2 Then id2 = "" : idcol2 = -1
            If sltcolumn2 < idcol2 Then idcol2 = idcol2 - 1
            For x = 0 To lvw2.Items.Count - 1
                If sltcolumn2 < lvw2.Items(x).SubItems.Count Then lvw2.Items(x).SubItems.RemoveAt(sltcolumn2)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Asks for a new title for the clicked column; an empty answer or one identical to the current
    ''' title, compared with case, changes nothing. Renaming the ID column replaces its "*" title
    ''' while id keeps the old name, which usSetColumn2ID and setColumn2ID write back.
    ''' </summary>
    Public Sub changeName()
        If curlvw = 1 Then
            Dim newName As String
            newName = InputBox("Please enter new column title ==>", Title:="", DefaultResponse:=lvw.Columns(sltcolumn).Text)
            If newName > "" And StrComp(newName, lvw.Columns(sltcolumn).Text, CompareMethod.Binary) <> 0 Then
                lvw.Columns(sltcolumn).Text = newName
            End If
        ElseIf curlvw = 2 Then
            Dim newName2 As String
            newName2 = InputBox("Please enter new column title ==>", Title:="", DefaultResponse:=lvw2.Columns(sltcolumn2).Text)
            If newName2 > "" And StrComp(newName2, lvw2.Columns(sltcolumn2).Text, CompareMethod.Binary) <> 0 Then
                lvw2.Columns(sltcolumn2).Text = newName2
            End If
        End If
    End Sub
    ''' <summary>
    ''' The three sort handlers pass the clicked column of the table in curlvw to SortMyListView
    ''' with a mode string of "Numeric", "String" or "Date".
    ''' </summary>
    Public Sub sortColNumeric()
        If curlvw = 1 Then
            SortMyListView(lvw, sltcolumn, True, False, "Numeric")
        End If
        If curlvw = 2 Then
            SortMyListView(lvw2, sltcolumn2, True, False, "Numeric")
        End If
    End Sub
    Public Sub sortColString()
        If curlvw = 1 Then
            SortMyListView(lvw, sltcolumn, True, False, "String")
        End If
        If curlvw = 2 Then
            SortMyListView(lvw2, sltcolumn2, True, False, "String")
        End If
    End Sub
    Public Sub sortColDate()
        If curlvw = 1 Then
            SortMyListView(lvw, sltcolumn, True, False, "Date")
        End If
        If curlvw = 2 Then
            SortMyListView(lvw2, sltcolumn2, True, False, "Date")
        End If
    End Sub
    ''' <summary>
    ''' Marks the clicked column as the table's ID: its plain title is kept in id or id2, its header
    ''' gets a leading "*" and its index goes to idcol or idcol2. A previous ID header gets its
    ''' plain title back first.
    ''' </summary>
    Public Sub setColumn2ID()
        If curlvw = 1 Then
            If id > "" Then
                lvw.Columns(idcol).Text = id
            End If
            id = lvw.Columns(sltcolumn).Text.ToString
            lvw.Columns(sltcolumn).Text = "*" & id
            idcol = sltcolumn
        ElseIf curlvw = 2 Then
            If id2 > "" Then
                lvw2.Columns(idcol2).Text = id2
            End If
            id2 = lvw2.Columns(sltcolumn2).Text.ToString
            lvw2.Columns(sltcolumn2).Text = "*" & id2
            idcol2 = sltcolumn2
        End If
    End Sub
    ''' <summary>
    ''' Restores the ID column's plain title and clears the ID fields, so the match actions are no
    ''' longer offered.
    ''' </summary>
    Public Sub usSetColumn2ID()

        If curlvw = 1 Then
            lvw.Columns(idcol).Text = id
            id = ""
            idcol = -1
        ElseIf curlvw = 2 Then
            lvw2.Columns(idcol2).Text = id2
            id2 = ""
            idcol2 = -1
        End If
    End Sub

    ''' <summary>
    ''' Dragging a header changes display order but not cell indexes, so the flag makes rowCombine
    ''' copy cells by display position rather than move rows unchanged.
    ''' </summary>
    Private Sub lvw_colReOrdered(ByVal sender As Object, ByVal e As ColumnReorderedEventArgs) Handles lvw.ColumnReordered
        colReorder = True
    End Sub
    Private Sub lvw2_colReOrdered(ByVal sender As Object, ByVal e As ColumnReorderedEventArgs) Handles lvw2.ColumnReordered
        colReorder2 = True
    End Sub
    ''' <summary>
    ''' Builds the right-click menu for table 1's rows; items are added only when their action can
    ''' apply, such as paste when the clipboard holds text, and the combine and match actions when
    ''' both tables qualify.
    ''' </summary>
    Private Sub lvw_rClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvw.MouseUp
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim colmenu As ContextMenuStrip
        Dim k As Integer
        Dim isColCombinable As Boolean

        ' Display order of both tables is captured now because the combinability test below, and
        ' rowCombine and colCombine reached from this menu, index through cOrder and cOrder2.
        Call setColOrder(0)
        colmenu = New ContextMenuStrip
        pastIdx = 1
        If Clipboard.ContainsText() = True Then
            If lvw.Columns.Count = 0 Then
                colmenu.Items.Add("Paste text with column title", Nothing, AddressOf pasteText)
            End If
            colmenu.Items.Add("Paste text without column title", Nothing, AddressOf pasteData)
        End If
        If lvw.SelectedItems.Count > 0 Then
            colmenu.Items.Add("Delete the selected lines", Nothing, AddressOf deleteSltLines)
        End If
        If lvw.Items.Count > 0 Then
            colmenu.Items.Add("Clear all", Nothing, AddressOf clearData)
        End If
        ' Rows can be appended when titles agree position by position in display order, ignoring
        ' case, up to the shorter table: table 1 titled A, B and table 2 titled a, b, C qualify,
        ' and rowCombine then adds C to table 1.
        If lvw.Columns.Count > 0 And lvw2.Columns.Count > 0 And lvw2.Items.Count > 0 Then
            isColCombinable = True
            For k = 0 To Math.Min(UBound(cOrder), UBound(cOrder2))
                If StrComp(lvw.Columns.Item(cOrder(k)).Text, lvw2.Columns.Item(cOrder2(k)).Text, CompareMethod.Text) <> 0 Then
                    isColCombinable = False
                    Exit For
                End If
            Next
            If isColCombinable = True Then
                colmenu.Items.Add(New ToolStripSeparator)
                colmenu.Items.Add("Add lines from File 2 to File 1", Nothing, AddressOf rowCombine)
            End If
        End If
        ' Columns can be appended only when both tables hold the same number of rows, since
        ' colCombine pairs rows by position.
        If lvw.Items.Count = lvw2.Items.Count And lvw.Items.Count > 0 Then
            colmenu.Items.Add(New ToolStripSeparator)
            colmenu.Items.Add("Add columns from File 2 to File 1", Nothing, AddressOf colCombine)
        End If
        ' The match actions need an ID column in each table.
        If id > "" And id2 > "" Then
            colmenu.Items.Add(New ToolStripSeparator)
            colmenu.Items.Add("Match " & id & " with " & id2 & " in File 2, keep the matched lines", Nothing, AddressOf matchkeep)
            colmenu.Items.Add("Match " & id & " with " & id2 & " in File 2, drop the matched lines", Nothing, AddressOf matchdrop)
            colmenu.Items.Add("Match " & id & " with " & id2 & " in File 2, add columns from File 2", Nothing, AddressOf matchCombine)
        End If
        colmenu.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub
    ''' <summary>
    ''' Right-click menu for table 2's rows, limited to paste, delete and clear; combining and
    ''' matching are offered only from table 1.
    ''' </summary>
    Private Sub lvw2_rClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvw2.MouseUp
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim colmenu As ContextMenuStrip

        colmenu = New ContextMenuStrip
        pastIdx = 2
        If Clipboard.ContainsText() = True Then
            If lvw2.Columns.Count = 0 Then
                colmenu.Items.Add("Paste text with column title", Nothing, AddressOf pasteText)
            End If
            colmenu.Items.Add("Paste text without column title", Nothing, AddressOf pasteData)
        End If
        If lvw2.SelectedItems.Count > 0 Then
            colmenu.Items.Add("Delete the selected lines", Nothing, AddressOf deleteSltLines)
        End If
        If lvw2.Items.Count > 0 Then
            colmenu.Items.Add("Clear all", Nothing, AddressOf clearData)
        End If

        colmenu.Show(Cursor.Position, ToolStripDropDownDirection.Right)
    End Sub
    ''' <summary>
    ''' Appends table 2's rows to table 1, then empties table 2 and forgets its file. Needs cOrder
    ''' and cOrder2 from setColOrder, which both menus that reach this method run when they open.
    ''' </summary>
    Public Sub rowCombine()
        Dim i As Integer
        Dim max As Integer
        Dim itmHolder As ListViewItem
        Dim newItm As ListViewItem
        Dim k As Integer


        ' Titles at table 2's extra display positions are added to table 1, and cOrder is
        ' refreshed so the copy loop below sees the new columns.
        If lvw2.Columns.Count > lvw.Columns.Count Then
            max = lvw.Columns.Count

            For i = max To lvw2.Columns.Count - 1
                lvw.Columns.Add(lvw2.Columns(cOrder2(i)).Text)
            Next
            setColOrder(1)
        End If
        ' When either table's column positions were changed, each row is rebuilt cell by cell: the
        ' template has one empty cell per table-1 column, and display position k of table 2 fills
        ' display position k of table 1.
        If colReorder2 = True Or colReorder = True Then
            itmHolder = New ListViewItem("")
            For k = 1 To lvw.Columns.Count - 1
                itmHolder.SubItems.Add("")
            Next
            For i = 0 To lvw2.Items.Count - 1
                newItm = itmHolder.Clone
                For k = 0 To UBound(cOrder2)
                    newItm.SubItems(cOrder(k)).Text = lvw2.Items(i).SubItems(cOrder2(k)).Text
                Next
                lvw.Items.Add(newItm)
            Next
            lvw2.Items.Clear()
        Else
            ' With columns unchanged in both tables, cell indexes already line up, so rows are
            ' moved as they are.
            For Each itm In New ArrayList(lvw2.Items)
                ' A ListViewItem can belong to only one ListView, so it is removed from table 2
                ' before being added to table 1. The loop runs over a copy of the list.
                lvw2.Items.Remove(itm)
                lvw.Items.Add(itm)
            Next
        End If
        lvw2.Columns.Clear()
        id2 = ""
        idcol2 = -1
        txtfname2.Text = ""
        fname2 = ""
        colReorder2 = False
    End Sub
    ''' <summary>
    ''' Appends table 2's columns, in display order, to table 1 and adds each table-2 row's cells to
    ''' the table-1 row at the same position, then empties table 2. The menus offer it only when
    ''' both tables have the same number of rows.
    ''' </summary>
    Public Sub colCombine()
        Dim i As Integer
        Dim square As Boolean
        Dim k As Integer
        Dim ii As Integer

        ' square stays False here, so table 2's ID column, when one is set, is left out of both
        ' the new titles and the copied cells; with no ID set idcol2 is -1 and every column is
        ' copied.
        square = False
        If id.ToUpper <> id2.ToUpper Then
            square = False
        End If
        For i = 0 To lvw2.Columns.Count - 1
            If square Or idcol2 <> cOrder2(i) Then
                lvw.Columns.Add(lvw2.Columns.Item(cOrder2(i)).Text)
            End If
        Next
        For k = 0 To lvw.Items.Count - 1
            For ii = 0 To lvw2.Columns.Count - 1
                If square = True Or idcol2 <> cOrder2(ii) Then
                    lvw.Items.Item(k).SubItems.Add(lvw2.Items.Item(k).SubItems.Item(cOrder2(ii)).Text)
                End If
            Next
        Next
        lvw2.Items.Clear()
        lvw2.Columns.Clear()
        id2 = ""
        idcol2 = -1
        colReorder2 = False
        txtfname2.Text = ""
        fname2 = ""
    End Sub
    ''' <summary>
    ''' Keeps only the rows of table 1 whose ID also appears in table 2, by sorting both tables on
    ''' their ID column and walking them together like a merge. lvwhide holds one flag row per
    ''' table-1 row: "0" to drop, "1" to keep.
    ''' </summary>
    Public Sub matchkeep()
        Dim i As Integer, ii As Integer, k As Integer
        Dim max As Integer
        Dim msg As String
        Dim item1Vl As String, item2Vl As String
        Dim itm As ListViewItem

        lvwhide.Items.Clear()
        max = lvw.Items.Count
        msg = "0 of " & max & " done"
        lineout.Text = msg
        StatusStrip1.Refresh()
        ' The walk below requires both tables in ascending order of ID text, agreeing with the =,
        ' < and > tests on the trimmed values; these sorts come first for that reason.
        SortMyListView(lvw, idcol, True, False, "String")
        SortMyListView(lvw2, idcol2, True, False, "String")
        For i = 0 To lvw.Items.Count - 1
            itm = New ListViewItem("0")
            lvwhide.Items.Add(itm)
        Next

        i = 0
        ii = 0
        ' Trace with table 1 IDs a, b, b, d and table 2 IDs b, c: a is below b so i moves on; both
        ' b rows match and are flagged; d is above b and then c, so ii runs out. Only i advances
        ' on a match, so duplicate IDs in table 1 all match the same table-2 row.
        Do While i < lvw.Items.Count And ii < lvw2.Items.Count
            k = i
            item1Vl = lvw.Items.Item(i).SubItems.Item(idcol).Text.Trim
            item2Vl = lvw2.Items.Item(ii).SubItems.Item(idcol2).Text.Trim
            If item2Vl = item1Vl Then
                lvwhide.Items.Item(i).SubItems(0).Text = "1"
                i = i + 1
            ElseIf item2Vl > item1Vl Then
                i = i + 1
            ElseIf item2Vl < item1Vl Then
                ii = ii + 1
            End If
            If i > k Then
                msg = (max - i) & " of " & max & " done"
                lineout.Text = msg
                StatusStrip1.Refresh()
            End If
        Loop
        ' Rows are removed from the end so the indexes of rows not yet checked stay aligned with
        ' lvwhide.
        For i = lvwhide.Items.Count - 1 To 0 Step -1
            If lvwhide.Items.Item(i).SubItems(0).Text = "0" Then
                lvw.Items.RemoveAt(i)
            End If
        Next
        ' An emptied table also loses its columns and ID, the same rule deleteSltLines applies.
        If lvw.Items.Count = 0 Then
            lvw.Columns.Clear()
            idcol = -1 : id = "" : colReorder = False
        End If
        lines1.Text = lvw.Items.Count & " lines"
        lineout.Text = ""
        StatusStrip1.Refresh()

        enableSave()
    End Sub
    ''' <summary>
    ''' Removes the rows of table 1 whose ID appears in table 2, walking both sorted tables from
    ''' their last rows down so a removal never shifts a row still to be visited.
    ''' </summary>
    Public Sub matchdrop()
        Dim i As Integer, ii As Integer, k As Integer
        Dim max As Integer
        Dim msg As String
        Dim item1Vl As String, item2Vl As String

        max = lvw.Items.Count
        msg = "0 of " & max & " done"
        lineout.Text = msg
        StatusStrip1.Refresh()
        SortMyListView(lvw, idcol, True, False, "String")
        SortMyListView(lvw2, idcol2, True, False, "String")

        i = lvw.Items.Count - 1
        ii = lvw2.Items.Count - 1
        Do While i >= 0 And ii >= 0
            k = i
            item1Vl = lvw.Items.Item(i).SubItems.Item(idcol).Text.Trim
            item2Vl = lvw2.Items.Item(ii).SubItems.Item(idcol2).Text.Trim
            ' On a match only i moves, so every table-1 row with that ID is removed: with table 1
            ' a, b, b, c and table 2 b, the result is a, c.
            If item2Vl = item1Vl Then
                lvw.Items.RemoveAt(i)
                i = i - 1
            ElseIf item2Vl < item1Vl Then
                i = i - 1
            ElseIf item2Vl > item1Vl Then
                ii = ii - 1
            End If
            If i < k Then
                msg = (max - i) & " of " & max & " done"
                lineout.Text = msg
                StatusStrip1.Refresh()
            End If
        Loop
        If lvw.Items.Count = 0 Then
            lvw.Columns.Clear()
            idcol = -1 : id = "" : colReorder = False
        End If
        lines1.Text = lvw.Items.Count & " lines"
        lineout.Text = ""
        StatusStrip1.Refresh()
        enableSave()
    End Sub
    ''' <summary>
    ''' Adds table 2's columns to table 1 and, for each table-1 row whose ID matches a table-2 row,
    ''' appends that row's cells in display order. Rows without a match get no new cells, and
    ''' save2new writes a space for each missing cell. Table 2 is left as it is.
    ''' </summary>
    Public Sub matchCombine()
        Dim matchMethod As Integer = 1
        ' The method comes from matchsetting's checkbox, which matchcombine1_Click shows just
        ' before calling this; method 2 is used when it is checked.
        If matchsetting.chkdup2.Checked = True Then matchMethod = 2
        Dim i As Integer, ii As Integer, k As Integer
        Dim max As Integer
        Dim msg As String
        Dim item1Vl As String, item2Vl As String
        Dim square As Boolean

        max = lvw.Items.Count
        msg = "0 of " & max & " done"
        lineout.Text = msg
        StatusStrip1.Refresh()
        SortMyListView(lvw, idcol, True, False, "String")
        SortMyListView(lvw2, idcol2, True, False, "String")
        ' When both ID titles are equal, ignoring case, square turns False and table 2's ID column
        ' is not copied, as it would repeat table 1's; otherwise every column is copied.
        square = True
        If id.ToUpper = id2.ToUpper Then
            square = False
        End If
        For i = 0 To lvw2.Columns.Count - 1
            If square Or idcol2 <> cOrder2(i) Then
                lvw.Columns.Add(lvw2.Columns.Item(cOrder2(i)).Text)
            End If
        Next
        i = 0
        ii = 0
        Do While i < lvw.Items.Count And ii < lvw2.Items.Count
            k = i
            item1Vl = lvw.Items.Item(i).SubItems.Item(idcol).Text.Trim
            item2Vl = lvw2.Items.Item(ii).SubItems.Item(idcol2).Text.Trim
            If item2Vl = item1Vl Then
                For x As Integer = 0 To lvw2.Columns.Count - 1
                    If square Or idcol2 <> cOrder2(x) Then
                        lvw.Items.Item(i).SubItems.Add(lvw2.Items.Item(ii).SubItems.Item(cOrder2(x)).Text)
                    End If
                Next
                ' Method 1 pairs rows one to one: with table 1 IDs a, b, b and table 2 b, only the
                ' first b gets cells. Method 2 advances only i, so both b rows receive the same
                ' table-2 cells.
                If matchMethod = 1 Then
                    i = i + 1
                    ii = ii + 1
                End If
                If matchMethod = 2 Then
                    i = i + 1
                End If
            ElseIf item2Vl > item1Vl Then
                i = i + 1
            ElseIf item2Vl < item1Vl Then
                ii = ii + 1
            End If
            If i > k Then
                msg = (max - i) & " of " & max & " done"
                lineout.Text = msg
                StatusStrip1.Refresh()
            End If
        Loop
        If lvw.Items.Count = 0 Then
            lvw.Columns.Clear()
            idcol = -1 : id = "" : colReorder = False
        End If
        lines1.Text = lvw.Items.Count & " lines"
        lineout.Text = ""
        StatusStrip1.Refresh()
        enableSave()
    End Sub
    ''' <summary>
    ''' Empties the table named by pastIdx along with its columns, ID and file name; 0 does nothing.
    ''' Only table 1 refreshes the save state, which also resets the output name because fname is
    ''' now empty.
    ''' </summary>
    Public Sub clearData()
        If pastIdx = 0 Then Exit Sub
        If pastIdx = 1 Then
            lvw.Items.Clear()
            lvw.Columns.Clear()
            id = "" : idcol = -1
            txtfname.Text = "" : fname = ""
            enableSave()
        ElseIf pastIdx = 2 Then
            lvw2.Items.Clear()
            lvw2.Columns.Clear()
            id2 = "" : idcol2 = -1 : txtfname2.Text = "" : fname2 = ""
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected rows of the table named by pastIdx; a table left with no rows also
    ''' loses its columns and ID.
    ''' </summary>
    Public Sub deleteSltLines()
        Dim itemCollection As ListView.SelectedListViewItemCollection

        If pastIdx = 0 Then Exit Sub
        If pastIdx = 1 Then
            itemCollection = lvw.SelectedItems
            For Each item In itemCollection
                lvw.Items.Remove(item)
            Next
            If lvw.Items.Count = 0 Then
                lvw.Columns.Clear()
                idcol = -1 : id = "" : colReorder = False
            End If
            enableSave()
        ElseIf pastIdx = 2 Then
            itemCollection = lvw2.SelectedItems
            For Each item In itemCollection
                lvw2.Items.Remove(item)
            Next
            If lvw2.Items.Count = 0 Then
                lvw2.Columns.Clear()
                idcol2 = -1 : id2 = "" : colReorder2 = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pastes clipboard text whose first line holds the titles. Lines are split on CR LF or LF, and
    ''' the delimiter is detected on the first line.
    ''' </summary>
    Public Sub pasteText()
        Dim txt As String
        Dim arrtxt() As String
        Dim delm As String
        Dim x As Integer

        If pastIdx = 0 Then Exit Sub
        txt = Clipboard.GetText().ToString.Trim
        If txt = "" Then Exit Sub
        ' Trimming the clipboard text first drops blank leading and trailing lines before the
        ' split.
        arrtxt = Split(Replace(txt, vbCrLf, vbLf), vbLf)
        delm = getDelim(arrtxt(0))
        If pastIdx = 1 Then
            lvw.Columns.Clear()
            colReorder = False
            ' Columns are rebuilt from the title line while existing rows stay; the menus offer
            ' this action only when the table has no columns.
            ncol = getlvwColumn(arrtxt(0), delm, 1, False)
            For x = 1 To UBound(arrtxt)
                showdataline(arrtxt(x), delm, ncol, 1)
            Next
            enableSave()
        ElseIf pastIdx = 2 Then
            lvw2.Columns.Clear()
            colReorder2 = False
            ncol2 = getlvwColumn(arrtxt(0), delm, 2, False)
            For x = 1 To UBound(arrtxt)
                showdataline(arrtxt(x), delm, ncol2, 2)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Pastes clipboard lines as data rows, first line included. A table with no columns first gets
    ''' titles V1, V2 and so on sized to the first line, so "1,2,3" creates V1 to V3; a table with
    ''' columns keeps them and its current field limit.
    ''' </summary>
    Public Sub pasteData()
        Dim txt As String
        Dim arrtxt() As String
        Dim delm As String
        Dim x As Integer

        If pastIdx = 0 Then Exit Sub
        txt = Clipboard.GetText().ToString.Trim
        If txt = "" Then Exit Sub
        arrtxt = Split(Replace(txt, vbCrLf, vbLf), vbLf)
        delm = getDelim(arrtxt(0))
        If pastIdx = 1 Then
            If lvw.Columns.Count = 0 Then
                ncol = getlvwColumn(arrtxt(0), delm, 1, True)
            End If
            For x = 0 To UBound(arrtxt)
                showdataline(arrtxt(x), delm, ncol, 1)
            Next
            enableSave()
        ElseIf pastIdx = 2 Then
            If lvw2.Columns.Count = 0 Then
                ncol2 = getlvwColumn(arrtxt(0), delm, 2, True)
            End If
            For x = 0 To UBound(arrtxt)
                showdataline(arrtxt(x), delm, ncol2, 2)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Lets the user pick a file for table 1, loads it and updates the save state; a cancelled
    ''' dialog leaves an empty name and nothing changes.
    ''' </summary>
    Private Sub btnopen1_Click(sender As Object, e As EventArgs) Handles btnopen1.Click
        Dim selFname As String
        Dim filter As String

        OpenFileDialog1.Reset()
        OpenFileDialog1.FileName = ""
        filter = "Text file(*.csv,*.txt,*.dat,*.xls)|*.xls;*.csv;*.dat;*.txt"
        OpenFileDialog1.Filter = filter
        OpenFileDialog1.ShowDialog()
        selFname = OpenFileDialog1.FileName.ToString
        If selFname = "" Then Exit Sub
        txtfname.Text = selFname
        lineout.Text = ""
        loadTxtFile(selFname, 1)
        enableSave()
    End Sub
    ''' <summary>
    ''' Same as btnopen1_Click for table 2, which has no save state to update.
    ''' </summary>
    Private Sub btnopen2_Click(sender As Object, e As EventArgs) Handles btnopen2.Click
        Dim selFname As String
        Dim filter As String

        OpenFileDialog1.Reset()
        OpenFileDialog1.FileName = ""
        filter = "Text file(*.csv,*.txt,*.dat,*.xls)|*.xls;*.csv;*.dat;*.txt"
        OpenFileDialog1.Filter = filter
        OpenFileDialog1.ShowDialog()
        selFname = OpenFileDialog1.FileName.ToString
        If selFname = "" Then Exit Sub
        txtfname2.Text = selFname
        lineout.Text = ""
        loadTxtFile(selFname, 2)
    End Sub
    ''' <summary>
    ''' Captures each table's column display order: idx 1 does table 1, 2 does table 2, 0 does both.
    ''' Columns A, B, C shown as B, C, A have DisplayIndex 2, 0, 1, which gives cOrder = 1, 2, 0.
    ''' </summary>
    Public Sub setColOrder(ByVal idx As Integer)
        Dim x As Integer

        If idx = 1 Or idx = 0 Then
            ReDim cOrder(0 To lvw.Columns.Count - 1)
            For x = 0 To lvw.Columns.Count - 1
                cOrder(lvw.Columns(x).DisplayIndex) = x
            Next
        End If
        If idx = 2 Or idx = 0 Then
            ReDim cOrder2(0 To lvw2.Columns.Count - 1)
            For x = 0 To lvw2.Columns.Count - 1
                cOrder2(lvw2.Columns(x).DisplayIndex) = x
            Next
        End If
    End Sub
    ''' <summary>
    ''' Lets the user choose the output path through an open dialog that accepts names of files not
    ''' yet present, then saves at once.
    ''' </summary>
    Private Sub txtoutfname_click(sender As Object, e As EventArgs) Handles txtoutfname.Click
        OpenFileDialog1.Reset()
        OpenFileDialog1.CheckFileExists = False
        OpenFileDialog1.ValidateNames = True
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Save to a file"
        OpenFileDialog1.ShowDialog()
        ' A cancelled dialog keeps the current output name.
        If OpenFileDialog1.FileName.Trim = "" Then Exit Sub
        outxlsname = OpenFileDialog1.FileName.Trim
        ' A name for which fname2extension returns nothing gets ".xls", and overwrite is reset so
        ' save2new asks before replacing an existing file.
        If fname2extension(outxlsname) = "" Then
            outxlsname = outxlsname & ".xls"
        End If
        txtoutfname.Text = "Output to: " & outxlsname
        overwrite = False
        save2new()

    End Sub
    ''' <summary>
    ''' Turns the save button and output name on only while table 1 has rows. With no file loaded in
    ''' table 1 the output goes back to tmpoutput.xls in the Personal folder.
    ''' </summary>
    Public Sub enableSave()
        If fname = "" Then
            outxlsname = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\tmpoutput.xls"
            txtoutfname.Text = "Output to: " + outxlsname
            overwrite = False
        End If
        If lvw.Items.Count > 0 Then
            btnsave.Enabled = True
            txtoutfname.Enabled = True
        Else
            btnsave.Enabled = False
            txtoutfname.Enabled = False
        End If
    End Sub
    Private Sub btnsave_Click(sender As Object, e As EventArgs) Handles btnsave.Click
        save2new()
    End Sub
    Private Sub pastetext1_Click(sender As Object, e As EventArgs) Handles pastetext1.Click
        pastIdx = 1 : pasteText()
    End Sub
    Private Sub pastetext2_Click(sender As Object, e As EventArgs) Handles pastetext2.Click
        pastIdx = 2 : pasteText()
    End Sub
    Private Sub pastedata1_Click(sender As Object, e As EventArgs) Handles pastedata1.Click
        pastIdx = 1 : pasteData()
    End Sub
    Private Sub pastedata2_Click(sender As Object, e As EventArgs) Handles pastedata2.Click
        pastIdx = 2 : pasteData()
    End Sub
    ''' <summary>
    ''' Enables File 1 menu items by the same tests as table 1's right-click menu, and shows the
    ''' current output file name on the save item.
    ''' </summary>
    Private Sub menuFile1_dropDownOpening(sender As Object, e As EventArgs) Handles menuFile1.DropDownOpening
        Dim k As Integer
        Dim isColCombinable As Boolean

        ' Captures both tables' display order for the title comparison below and for rowCombine
        ' and colCombine run from this menu.
        Call setColOrder(0)
        paste1.Enabled = False : pastetext1.Enabled = False : pastedata1.Enabled = False
        If Clipboard.ContainsText() = True Then
            paste1.Enabled = True
            If lvw.Columns.Count = 0 Then pastetext1.Enabled = True
            pastedata1.Enabled = True
        End If
        Delete1.Enabled = False : delslt1.Enabled = False : delall1.Enabled = False
        If lvw.Items.Count > 0 Then
            Delete1.Enabled = True
            If lvw.SelectedItems.Count > 0 Then delslt1.Enabled = True
            delall1.Enabled = True
        End If
        add1.Enabled = False : addline1.Enabled = False : addcolumn1.Enabled = False
        If lvw.Columns.Count > 0 And lvw2.Columns.Count > 0 And lvw2.Items.Count > 0 Then
            'check if file is combinable
            isColCombinable = True
            For k = 0 To Math.Min(UBound(cOrder), UBound(cOrder2))
                If StrComp(lvw.Columns.Item(cOrder(k)).Text, lvw2.Columns.Item(cOrder2(k)).Text, CompareMethod.Text) <> 0 Then
                    isColCombinable = False
                    Exit For
                End If
            Next
            If isColCombinable = True Then
                add1.Enabled = True
                addline1.Enabled = True
            End If
        End If
        If lvw.Items.Count = lvw2.Items.Count And lvw.Items.Count > 0 Then
            add1.Enabled = True
            addcolumn1.Enabled = True
        End If
        match1.Enabled = False : matchcombine1.Enabled = False : matchdrop1.Enabled = False : matchkeep1.Enabled = False
        If id > "" And id2 > "" Then
            match1.Enabled = True
            matchcombine1.Enabled = True : matchdrop1.Enabled = True : matchkeep1.Enabled = True
        End If

        menuSaveFile1.Text = "Save to: " & fname2fname(outxlsname)
        menuSaveFile1.Enabled = False
        If lvw.Items.Count > 0 Then
            menuSaveFile1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enables File 2 menu items for paste, delete and clear by the same tests as table 2's
    ''' right-click menu.
    ''' </summary>
    Private Sub menuFile2_dropDownOpening(sender As Object, e As EventArgs) Handles menufile2.DropDownOpening
        paste2.Enabled = False : pastetext2.Enabled = False : pastedata2.Enabled = False
        If Clipboard.ContainsText() = True Then
            paste2.Enabled = True
            If lvw2.Columns.Count = 0 Then pastetext2.Enabled = True
            pastedata2.Enabled = True
        End If

        Delete2.Enabled = False : delslt2.Enabled = False : delall2.Enabled = False
        If lvw2.Items.Count > 0 Then
            Delete2.Enabled = True
            If lvw2.SelectedItems.Count > 0 Then delslt2.Enabled = True
            delall2.Enabled = True
        End If

    End Sub
    Private Sub delslt1_Click(sender As Object, e As EventArgs) Handles delslt1.Click
        pastIdx = 1 : deleteSltLines()
    End Sub
    Private Sub delall1_Click(sender As Object, e As EventArgs) Handles delall1.Click
        pastIdx = 1 : clearData()
    End Sub
    Private Sub delslt2_Click(sender As Object, e As EventArgs) Handles delslt2.Click
        pastIdx = 2 : deleteSltLines()
    End Sub
    Private Sub delall2_Click(sender As Object, e As EventArgs) Handles delall2.Click
        pastIdx = 2 : clearData()
    End Sub
    Private Sub addline1_Click(sender As Object, e As EventArgs) Handles addline1.Click
        rowCombine()
    End Sub
    Private Sub addcolumn1_Click(sender As Object, e As EventArgs) Handles addcolumn1.Click
        colCombine()
    End Sub
    Private Sub matchkeep1_Click(sender As Object, e As EventArgs) Handles matchkeep1.Click
        matchkeep()
    End Sub
    Private Sub matchdrop1_Click(sender As Object, e As EventArgs) Handles matchdrop1.Click
        matchdrop()
    End Sub
    ''' <summary>
    ''' The match settings dialog runs first so matchCombine reads the duplicate option the user
    ''' just chose.
    ''' </summary>
    Private Sub matchcombine1_Click(sender As Object, e As EventArgs) Handles matchcombine1.Click
        matchsetting.ShowDialog()
        matchCombine()
    End Sub
    Private Sub menuSaveFile1_Click(sender As Object, e As EventArgs) Handles menuSaveFile1.Click
        save2new()
    End Sub
    ''' <summary>
    ''' Writes table 1 as tab-separated text in its display order: one title line, then one line per
    ''' row. Cells a row lacks, such as the columns matchCombine added to unmatched rows, are
    ''' written as a single space. Nothing happens when table 1 is empty.
    ''' </summary>
    Public Sub save2new()
        Dim outf As System.IO.StreamWriter
        Dim txtline As String
        Dim i As Integer
        Dim ii As Integer

        If lvw.Items.Count <= 0 Then Exit Sub
        ' An existing file is replaced only after a Yes; the answer is remembered in overwrite
        ' until the output name changes.
        If System.IO.File.Exists(outxlsname) And overwrite = False Then
            If MsgBox(outxlsname & " exist! do you want to overwrite it?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
            overwrite = True
        End If
        ' cOrder is refreshed here because columns may have been dragged since the last menu
        ' opened.
        setColOrder(1)
        txtline = ""
        outf = New System.IO.StreamWriter(outxlsname, False, System.Text.Encoding.GetEncoding(rencode))
        txtline = lvw.Columns.Item(cOrder(0)).Text
        For i = 1 To lvw.Columns.Count - 1
            txtline = txtline & vbTab & lvw.Columns.Item(cOrder(i)).Text
        Next
        outf.WriteLine(txtline)
        For i = 0 To lvw.Items.Count - 1
            txtline = lvw.Items.Item(i).SubItems.Item(cOrder(0)).Text
            For ii = 1 To lvw.Columns.Count - 1
                If cOrder(ii) < lvw.Items.Item(i).SubItems.Count Then
                    txtline = txtline & vbTab & lvw.Items.Item(i).SubItems.Item(cOrder(ii)).Text
                Else
                    txtline = txtline & vbTab & " "
                End If
            Next
            outf.WriteLine(txtline)
        Next
        outf.Close()
        MsgBox(outxlsname & " save!")
    End Sub

    ''' <summary>
    ''' Passes the form's trimmed Name to showHelp.
    ''' </summary>
    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        showHelp(Me.Name.ToString.Trim)
    End Sub
End Class
