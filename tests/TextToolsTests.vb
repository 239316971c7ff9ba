Imports System.Reflection
Imports RenvaVex

'The text tools (textTools, textTrim, textMatch with matchsetting), the data viewer and the import
'formatting of a delimited file (dlm2Data), on small files the tests write.
Public Class TextToolsTests

    '--- helpers

    Private Shared Function NewDir() As String
        ' Each call makes its own folder under the temp path, named with the first 8 hex digits of
        ' a new GUID (the "N" format has no dashes), so tests never share files.
        Dim d As String = Path.Combine(Path.GetTempPath(), "rvtext-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Returns the full path, so the result can go straight into a queued dialog reply.
    ''' </summary>
    Private Shared Function Write(ByVal d As String, ByVal name As String, ByVal text As String) As String
        File.WriteAllText(Path.Combine(d, name), text)
        Return Path.Combine(d, name)
    End Function

    'rows with "|" for the tab
    Private Shared Function T(ByVal ParamArray rows() As String) As String()
        ' T turns each "|" into a tab, so T("id|v") gives "id" & vbTab & "v", the form
        ' File.ReadAllLines returns for the saved tab-delimited files.
        Return rows.Select(Function(r) Replace(r, "|", vbTab)).ToArray()
    End Function

    ''' <summary>
    ''' Walks depth-first, putting each control before its own children, so every nested box and
    ''' button of a form is searched.
    ''' </summary>
    Private Shared Function Descendants(ByVal c As Control) As List(Of Control)
        Dim l As New List(Of Control)
        For Each k As Control In c.Controls
            l.Add(k)
            l.AddRange(Descendants(k))
        Next
        Return l
    End Function

    'the next dialogs, in order: an InputBox gets the text, a file dialog the file name; each closes with
    'OK, or with Cancel for Nothing
    Private Shared Sub Reply(ByVal ParamArray texts() As String)
        ' The queue holds the texts in the order the dialogs will appear. seen makes sure each
        ' form is answered only once, even if it is passed in again.
        Dim q As New Queue(Of String)(texts), seen As New List(Of Form)
        UI.OnDialog = Function(fm As Form)
                          ' A form already answered, or any dialog that comes after the texts run
                          ' out, is declined with False.
                          If seen.Contains(fm) OrElse q.Count = 0 Then Return False
                          seen.Add(fm)
                          Dim all As List(Of Control) = Descendants(fm)
                          ' An editable combo box (DropDown style, and exactly a ComboBox, not a
                          ' subclass) is taken first as the name box. Without one, the form's
                          ' first TextBox gets the text.
                          Dim box As Control = all.FirstOrDefault(Function(c) c.GetType Is GetType(ComboBox) AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)
                          If box Is Nothing Then box = all.OfType(Of TextBox).First()
                          Dim text As String = q.Dequeue()
                          ' A Nothing in the queue presses the button titled Cancel, so a test can
                          ' refuse a dialog in its turn.
                          If text Is Nothing Then
                              all.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                              Return True
                          End If
                          box.Text = text
                          ' Otherwise the text goes into the box and the button titled OK or Open
                          ' is pressed; First throws if neither button is there.
                          all.OfType(Of Button).First(Function(b) b.Text = "OK" OrElse b.Text = "Open").PerformClick()
                          Return True
                      End Function
    End Sub

    'a click on a column title, then an item of its menu
    Private Shared Sub ClickColumn(ByVal lv As ListView, ByVal col As Integer, ByVal item As String)
        ' OnColumnClick is protected, so reflection raises the click on column col as a click on
        ' its title would.
        GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {New ColumnClickEventArgs(col)})
        Choose(item)
    End Sub

    'a right click on a control, then an item of its menu
    Private Shared Sub RightClick(ByVal c As Control, ByVal item As String)
        ' OnMouseUp is protected on Control. The call gives one right-button release at (5, 5)
        ' inside the control.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
        Choose(item)
    End Sub

    'an item of a menu of the form's menu bar, as the user opens the menu and clicks it
    Private Shared Sub Menu(ByVal top As ToolStripMenuItem, ByVal item As ToolStripMenuItem)
        ' The drop-down is opened first so the item is clicked in an open menu, and it is closed
        ' again afterwards.
        top.ShowDropDown()
        item.PerformClick()
        top.HideDropDown()
    End Sub

    Private Shared Sub Pick(ByVal lst As ListBox, ByVal i As Integer)
        ' ClearSelected runs first so that line i is the only selected line, even in a list that
        ' allows several.
        lst.ClearSelected()
        lst.SelectedIndex = i
    End Sub

    '--- 21. textTools and textTrim

    <Fact>
    Public Sub TextToolsOpensTheTrimAndTheMatchTools()
        UI.Run(Sub()
                   SignIn()
                   F.textTrim = Nothing : F.textMatch = Nothing
                   Dim tools As textTools = CType(OpenByMenu("textTools"), textTools)
                   ' Each button must bring up its tool as a visible form.
                   tools.btntrim.PerformClick()
                   Assert.True(F.textTrim.Visible)
                   tools.btnmatch.PerformClick()
                   Assert.True(F.textMatch.Visible)
                   F.textTrim.Close() : F.textMatch.Close() : tools.Close()
               End Sub)
    End Sub

    Private Shared Function OpenTrim(ByVal file As String) As textTrim
        F.textTrim = Nothing
        Dim tt As textTrim = F.textTrim
        ' The form is shown before the reply is queued and Open is clicked, so the file dialog the
        ' menu raises receives the file name.
        tt.Show()
        Reply(file)
        Menu(tt.menuFile, tt.menuOpen)
        Return tt
    End Function

    Private Shared Function SaveTrim(ByVal tt As textTrim, ByVal out As String) As String()
        ' The name is queued before menuOfname is clicked, because the click asks for the output
        ' name and then writes the file that is read back here.
        Reply(out)
        tt.menuOfname.PerformClick()
        Return File.ReadAllLines(out)
    End Function

    <Fact>
    Public Sub TrimKeepsTheChosenLinesTakesQuotesOutRenamesAndSaves()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   ' The input has a title, a header, a quoted field containing a comma, a blank
                   ' line and a footer line.
                   Dim tt As textTrim = OpenTrim(Write(d, "trim_in.txt", "Report title" & vbCrLf & "id,name,score" & vbCrLf & "1,""Smith,J"",90" & vbCrLf & "2,Lee,85" & vbCrLf & vbCrLf & "3,Wong,77" & vbCrLf & "Total 3 rows" & vbCrLf))
                   ' The blank line is not listed, so seven lines give six items, numbered 0 to 5.
                   Assert.Equal(6, tt.lsttxtline.Items.Count)
                   Assert.Equal("5:" & vbTab & "Total 3 rows", tt.lsttxtline.Items(5))
                   Pick(tt.lsttxtline, 1) : tt.getVarname.PerformClick()
                   Assert.Equal({" ", "id", "name", "score"}, tt.lvw.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
                   Assert.Equal("Input columns: 3", tt.inCols.Text)
                   Pick(tt.lsttxtline, 2) : tt.getObs1.PerformClick()
                   Assert.Contains("1 lines had different number of fields, line number:" & vbCrLf & " 4", UI.Messages)
                   Pick(tt.lsttxtline, 4) : tt.getObsn.PerformClick()
                   Assert.Equal(3, tt.lvw.Items.Count)
                   Reply("pts")
                   ' Column 3 (score) is renamed through its column menu, with the new title taken
                   ' from the queued reply.
                   ClickColumn(tt.lvw, 3, "Change column title")
                   ' The quotes are removed and the comma inside them becomes a space, so
                   ' "Smith,J" is saved as Smith J.
                   Assert.Equal(T("id|name|pts", "1|Smith J|90", "2|Lee|85", "3|Wong|77"), SaveTrim(tt, Path.Combine(d, "out.xls")))
                   Assert.Equal("Output records: 3", tt.outRecords.Text)
                   'a file that cannot be made is reported
                   Reply(Path.Combine(d, "no", "out.xls"))
                   tt.menuOfname.PerformClick()
                   Assert.StartsWith("Writing " & Path.Combine(d, "no", "out.xls") & " Failed", tt.menuOfname.Text)
                   tt.Close()
               End Sub)
    End Sub

    'without a header line the columns are V1..Vn; with no last line the footer is written too
    <Fact>
    Public Sub TrimNamesTheColumnsWithoutAHeaderLine()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tt As textTrim = OpenTrim(Write(d, "trim_in.txt", "Report title" & vbLf & "id,name,score" & vbLf & "1,""Smith,J"",90" & vbLf & "2,Lee,85" & vbLf & "3,Wong,77" & vbLf & "Total 3 rows" & vbLf))
                   Pick(tt.lsttxtline, 2) : tt.getObs1.PerformClick()
                   ' No header line was picked, so the titles are V1 to V3. No last line was
                   ' picked, so the footer is saved as a record too, padded with two empty cells
                   ' to three columns.
                   Assert.Equal(T("V1|V2|V3", "1|Smith J|90", "2|Lee|85", "3|Wong|77", "Total 3 rows||"), SaveTrim(tt, Path.Combine(d, "out.xls")))
                   tt.Close()
               End Sub)
    End Sub

    'a deleted column is left out, a column dragged to the far left comes first, a short row gets empty cells
    <Fact>
    Public Sub TrimWritesTheColumnsInTheirShownOrder()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tt As textTrim = OpenTrim(Write(d, "in.txt", "id,name,score" & vbLf & "1,Lee,85" & vbLf & "2,Kim" & vbLf))
                   Pick(tt.lsttxtline, 0) : tt.getVarname.PerformClick()
                   Pick(tt.lsttxtline, 1) : tt.getObs1.PerformClick()
                   ' Column 2 is name, since column 0 is the blank-titled one, so name is dropped
                   ' from the output.
                   ClickColumn(tt.lvw, 2, "Delete this column")
                   ' Setting score's DisplayIndex to 0 puts it first in the saved file.
                   tt.lvw.Columns(3).DisplayIndex = 0
                   ' The name has no extension; the file is written as out.xls.
                   Reply(Path.Combine(d, "out"))
                   tt.menuOfname.PerformClick()
                   ' The row "2,Kim" has no score, so its first saved cell is empty.
                   Assert.Equal(T("score|id", "85|1", "|2"), File.ReadAllLines(Path.Combine(d, "out.xls")))
                   tt.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub TrimPastesTextWithLfLineEndsAfterALineAlreadyPasted()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   F.textTrim = Nothing
                   Dim tt As textTrim = F.textTrim
                   tt.Show()
                   Clipboard.SetText("x,y")
                   Menu(tt.menuFile, tt.menuPaste)
                   ' The second paste, with LF line ends, is split into its two lines, which are
                   ' numbered after the line already pasted.
                   Clipboard.SetText("1,2" & vbLf & "3,4")
                   Menu(tt.menuFile, tt.menuPaste)
                   Assert.Equal({"0:" & vbTab & "x,y", "1:" & vbTab & "1,2", "2:" & vbTab & "3,4"}, tt.lsttxtline.Items.Cast(Of String).ToArray())
                   Pick(tt.lsttxtline, 0) : tt.getVarname.PerformClick()
                   Pick(tt.lsttxtline, 1) : tt.getObs1.PerformClick()
                   Assert.Equal(T("x|y", "1|2", "3|4"), SaveTrim(tt, Path.Combine(d, "out.xls")))
                   tt.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub TrimAppendsAFileAndLeavesDeletedLinesOut()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tt As textTrim = OpenTrim(Write(d, "a.txt", "id,v" & vbLf & "1,a" & vbLf & "2,b"))
                   ' The appended file's lines follow the first file's, so its header line becomes
                   ' item 3.
                   Reply(Write(d, "b.txt", "id,v" & vbLf & "3,c"))
                   Menu(tt.menuFile, tt.menuAppend)
                   Assert.Equal("3:" & vbTab & "id,v", tt.lsttxtline.Items(3))
                   Pick(tt.lsttxtline, 3) : RightClick(tt.lsttxtline, "Delete selected data lines")
                   Pick(tt.lsttxtline, 0) : tt.getVarname.PerformClick()
                   Pick(tt.lsttxtline, 1) : tt.getObs1.PerformClick()
                   Assert.Equal(T("id|v", "1|a", "2|b", "3|c"), SaveTrim(tt, Path.Combine(d, "out.xls")))
                   Assert.Equal("Output records: 3", tt.outRecords.Text)
                   tt.Close()
               End Sub)
    End Sub

    'after a line above is deleted, the header and data lines are those whose numbers were picked
    <Fact>
    Public Sub TrimTakesTheLinesPickedAfterALineAboveWasDeleted()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tt As textTrim = OpenTrim(Write(d, "in.txt", "Title" & vbLf & "id,v" & vbLf & "1,a" & vbLf))
                   ' After the title line is deleted the list renumbers, and id,v is now item 0.
                   Pick(tt.lsttxtline, 0) : RightClick(tt.lsttxtline, "Delete selected data lines")
                   Pick(tt.lsttxtline, 0) : tt.getVarname.PerformClick()
                   Assert.Equal({" ", "id", "v"}, tt.lvw.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
                   Pick(tt.lsttxtline, 1) : tt.getObs1.PerformClick()
                   Assert.Equal(T("id|v", "1|a"), SaveTrim(tt, Path.Combine(d, "out.xls")))
                   tt.Close()
               End Sub)
    End Sub

    'a file read only in part is saved from the disk, from its first data line on, without blank lines
    <Fact>
    Public Sub TrimSavesAPartlyReadFileFromTheDisk()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   ' The file has a title, a blank line and the header, then 1100 records: more
                   ' than the 1000 lines read at first.
                   Dim text As New System.Text.StringBuilder("Title" & vbLf & vbLf & "id,v" & vbLf)
                   For k As Integer = 1 To 1100
                       text.Append(k & ",x" & vbLf)
                   Next
                   ' The answer is queued before the file opens, because the too-big question is
                   ' asked while it loads; No keeps only the first 1000 lines.
                   UI.Answers.Enqueue(DialogResult.No)
                   Dim tt As textTrim = OpenTrim(Write(d, "big.txt", text.ToString))
                   Assert.Contains("File is too big, 1000 lines were read, do you want to read all lines?", UI.Messages)
                   ' The blank line is not listed, so the header is item 1 and the first record is
                   ' item 2.
                   Pick(tt.lsttxtline, 1) : tt.getVarname.PerformClick()
                   Pick(tt.lsttxtline, 2) : tt.getObs1.PerformClick()
                   Dim out() As String = SaveTrim(tt, Path.Combine(d, "out.xls"))
                   ' The output is the header plus all 1100 records, read from the disk rather
                   ' than from the 1000 listed lines.
                   Assert.Equal(1101, out.Length)
                   Assert.Equal(T("id|v", "1|x"), out.Take(2).ToArray())
                   ' The last record written is 1100, beyond what the list holds.
                   Assert.Equal("1100" & vbTab & "x", out.Last())
                   Assert.Equal("Output records: 1100", tt.outRecords.Text)
                   tt.Close()
               End Sub)
    End Sub

    '--- 22. textMatch and matchsetting

    Private Shared Function OpenMatch(ByVal f1 As String, ByVal f2 As String) As textMatch
        F.textMatch = Nothing
        Dim tm As textMatch = F.textMatch
        tm.Show()
        Reply(f1)
        Menu(tm.menuFile1, tm.btnopen1)
        Reply(f2)
        Menu(tm.menufile2, tm.btnopen2)
        Return tm
    End Function

    Private Shared Sub SetIds(ByVal tm As textMatch)
        ' Column 0 holds the IDs in both files for the match tests below.
        ClickColumn(tm.lvw, 0, "Set as primary ID")
        ClickColumn(tm.lvw2, 0, "Set as primary ID")
    End Sub

    Private Shared Function Rows(ByVal lv As ListView) As String()
        ' Joins each row's cells with "|"; the first cell is the item's own text.
        Return lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray()
    End Function

    'every ID is found whatever its case: the sort and the walk order IDs alike
    <Fact>
    Public Sub MatchKeepsTheRowsWhoseIdIsInFileII()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tm As textMatch = OpenMatch(Write(d, "f1.txt", "ID" & vbTab & "age" & vbLf & "a1" & vbTab & "30" & vbLf & "B2" & vbTab & "41" & vbLf & "c3" & vbTab & "25" & vbLf),
                                                   Write(d, "f2.txt", "ID" & vbTab & "score" & vbLf & "B2" & vbTab & "7" & vbLf & "c3" & vbTab & "9" & vbLf & "D4" & vbTab & "5" & vbLf))
                   SetIds(tm)
                   Menu(tm.menuFile1, tm.matchkeep1)
                   tm.btnsave.PerformClick()
                   ' The saved ID column is titled with a leading "*", and the file name is File
                   ' I's base name plus "_new.xls".
                   Assert.Equal(T("*ID|age", "B2|41", "c3|25"), File.ReadAllLines(Path.Combine(d, "f1_new.xls")))
                   Assert.Contains(Path.Combine(d, "f1_new.xls") & " save!", UI.Messages)
                   'the ID follows its column when a column to its left is deleted
                   Reply(Write(d, "h1.txt", "n" & vbTab & "ID" & vbTab & "age" & vbLf & "1" & vbTab & "a1" & vbTab & "30" & vbLf & "2" & vbTab & "c3" & vbTab & "25" & vbLf))
                   Menu(tm.menuFile1, tm.btnopen1)
                   ClickColumn(tm.lvw, 1, "Set as primary ID")
                   ClickColumn(tm.lvw, 0, "Delete this column")
                   Menu(tm.menuFile1, tm.matchkeep1)
                   tm.btnsave.PerformClick()
                   Assert.Equal(T("*ID|age", "c3|25"), File.ReadAllLines(Path.Combine(d, "h1_new.xls")))
                   tm.Close()
               End Sub)
    End Sub

    'a file opened again into File I comes without the former file's ID
    <Fact>
    Public Sub MatchDropsTheRowsWhoseIdIsInFileII()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tm As textMatch = OpenMatch(Write(d, "g1.txt", "ID" & vbTab & "x" & vbLf & "A1" & vbTab & "0" & vbLf),
                                                   Write(d, "f2.txt", "ID" & vbTab & "score" & vbLf & "A2" & vbTab & "7" & vbLf & "A3" & vbTab & "9" & vbLf & "A4" & vbTab & "5" & vbLf))
                   SetIds(tm)
                   Reply(Write(d, "f1.txt", "ID" & vbTab & "age" & vbLf & "A1" & vbTab & "30" & vbLf & "A2" & vbTab & "41" & vbLf & "A3" & vbTab & "25" & vbLf))
                   Menu(tm.menuFile1, tm.btnopen1)
                   ' The ID must be set again on the new File I, since the former file's ID is not
                   ' carried over.
                   ClickColumn(tm.lvw, 0, "Set as primary ID")
                   ' Drop-matched keeps only the rows whose ID is not in File II: A2 and A3 go,
                   ' and A1 stays.
                   Menu(tm.menuFile1, tm.matchdrop1)
                   Menu(tm.menuFile1, tm.menuSaveFile1)
                   Assert.Equal(T("*ID|age", "A1|30"), File.ReadAllLines(Path.Combine(d, "f1_new.xls")))
                   tm.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub MatchCombinesFileIIColumnsById()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tm As textMatch = OpenMatch(Write(d, "f1.txt", "ID" & vbTab & "age" & vbLf & "A1" & vbTab & "30" & vbLf & "A2" & vbTab & "41" & vbLf & "A3" & vbTab & "25" & vbLf),
                                                   Write(d, "f2.txt", "ID" & vbTab & "score" & vbLf & "A0" & vbLf & "A2" & vbTab & "7" & vbLf & "A3" & vbTab & "9" & vbLf & "A4" & vbTab & "5" & vbLf))
                   SetIds(tm)
                   UI.OnDialog = Function(fm As Form)
                                     ' matchsetting is confirmed with OK and its default settings;
                                     ' other forms are declined.
                                     If TypeOf fm IsNot matchsetting Then Return False
                                     CType(fm, matchsetting).OK_Button.PerformClick()
                                     Return True
                                 End Function
                   Menu(tm.menuFile1, tm.matchcombine1)
                   tm.btnsave.PerformClick()
                   ' A1 has no partner, so its score cell is a single space. A2 and A3 take their
                   ' File II scores, and File II's ID column is not added again.
                   Assert.Equal(T("*ID|age|score", "A1|30| ", "A2|41|7", "A3|25|9"), File.ReadAllLines(Path.Combine(d, "f1_new.xls")))
                   'the unmatched row is short: its missing cell sorts last and is passed over when the column goes
                   ClickColumn(tm.lvw, 2, "Sort by this column (as string)")
                   ' The numeric sort puts 7 and 9 first and A1's missing cell last.
                   ClickColumn(tm.lvw, 2, "Sort by this column (as numeric)")
                   ClickColumn(tm.lvw, 2, "Delete this column")
                   tm.btnsave.PerformClick()
                   Assert.Equal(T("*ID|age", "A2|41", "A3|25", "A1|30"), File.ReadAllLines(Path.Combine(d, "f1_new.xls")))
                   ' In File II, row A0 has only its ID. Deleting column 1 passes over that short
                   ' row and leaves every row's ID.
                   ClickColumn(tm.lvw2, 1, "Delete this column")
                   Assert.Equal({"A0", "A2", "A3", "A4"}, Rows(tm.lvw2))
                   tm.Close()
               End Sub)
    End Sub

    'method 1 pairs repeated IDs line by line; method 2 (matchsetting's second box) gives each the same File II line
    <Fact>
    Public Sub MatchCombinesRepeatedIdsByTheChosenMethod()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim f1 As String = Write(d, "f1.txt", "ID" & vbTab & "x" & vbLf & "D1" & vbTab & "p" & vbLf & "D1" & vbTab & "q" & vbLf)
                   Dim f2 As String = Write(d, "f2.txt", "ID" & vbTab & "y" & vbLf & "D1" & vbTab & "7" & vbLf)
                   ' The test runs once with each method, on new forms opened from the same two
                   ' files.
                   For Each second As Boolean In {False, True}
                       Dim tm As textMatch = OpenMatch(f1, f2)
                       SetIds(tm)
                       UI.OnDialog = Function(fm As Form)
                                         If TypeOf fm IsNot matchsetting Then Return False
                                         ' chkdup2 is the box for the second method.
                                         CType(fm, matchsetting).chkdup2.Checked = second
                                         CType(fm, matchsetting).OK_Button.PerformClick()
                                         Return True
                                     End Function
                       Menu(tm.menuFile1, tm.matchcombine1)
                       ' The choice made in the dialog is still on matchsetting after the dialog
                       ' closes.
                       Assert.Equal(second, F.matchsetting.chkdup2.Checked)
                       tm.btnsave.PerformClick()
                       Dim out() As String = File.ReadAllLines(Path.Combine(d, "f1_new.xls"))
                       Assert.Equal("*ID" & vbTab & "x" & vbTab & "y", out(0))
                       Assert.Equal(If(second, 2, 1), out.Count(Function(l) l.EndsWith(vbTab & "7")))
                       Assert.Equal(If(second, 0, 1), out.Count(Function(l) l.EndsWith(vbTab & " ")))
                       tm.Close()
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub MatchAddsTheLinesOfFileII()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tm As textMatch = OpenMatch(Write(d, "f1.txt", "ID" & vbTab & "age" & vbLf & "A1" & vbTab & "30" & vbLf & "A2" & vbTab & "41" & vbLf),
                                                   Write(d, "f2.txt", "id" & vbTab & "age" & vbLf & "B1" & vbTab & "50" & vbLf & "B2" & vbTab & "60" & vbLf & "B3" & vbTab & "70" & vbLf))
                   ' Add-lines moves File II's rows under File I's columns and empties File II's
                   ' list. File I's titles are kept, so the header reads ID, not id.
                   Menu(tm.menuFile1, tm.addline1)
                   Assert.Equal(0, tm.lvw2.Items.Count)
                   tm.btnsave.PerformClick()
                   Assert.Equal(T("ID|age", "A1|30", "A2|41", "B1|50", "B2|60", "B3|70"), File.ReadAllLines(Path.Combine(d, "f1_new.xls")))
                   tm.Close()
               End Sub)
    End Sub

    'after a column of File I is deleted, File II's further columns are added behind the matching ones
    <Fact>
    Public Sub MatchAddsLinesWithMoreColumnsAfterAColumnWasDeleted()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tm As textMatch = OpenMatch(Write(d, "f1.txt", "ID" & vbTab & "age" & vbTab & "x" & vbLf & "A1" & vbTab & "30" & vbTab & "1" & vbLf),
                                                   Write(d, "f2.txt", "ID" & vbTab & "age" & vbTab & "z" & vbTab & "w" & vbLf & "B1" & vbTab & "50" & vbTab & "2" & vbTab & "3" & vbLf))
                   ClickColumn(tm.lvw, 2, "Delete this column")
                   Menu(tm.menuFile1, tm.addline1)
                   tm.btnsave.PerformClick()
                   ' File II's extra columns z and w are added after ID and age, and A1 gets a
                   ' space in each of them.
                   Assert.Equal(T("ID|age|z|w", "A1|30| | ", "B1|50|2|3"), File.ReadAllLines(Path.Combine(d, "f1_new.xls")))
                   tm.Close()
               End Sub)
    End Sub

    'pasted with LF line ends: File I with its titles, File II without (V1, V2); no ID is set
    <Fact>
    Public Sub MatchAddsTheColumnsOfPastedFileII()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   F.textMatch = Nothing
                   Dim tm As textMatch = F.textMatch
                   tm.Show()
                   Clipboard.SetText("ID" & vbTab & "age" & vbLf & "A1" & vbTab & "30" & vbLf & "A2" & vbTab & "41")
                   Menu(tm.menuFile1, tm.pastetext1)
                   Clipboard.SetText("7" & vbTab & "x" & vbLf & "9" & vbTab & "y")
                   Menu(tm.menufile2, tm.pastedata2)
                   ' Add-columns places File II's columns beside File I's, row by row, without
                   ' using an ID.
                   Menu(tm.menuFile1, tm.addcolumn1)
                   ' The name has no extension and is saved as out.xls.
                   Reply(Path.Combine(d, "out"))
                   tm.txtoutfname.PerformClick()
                   Assert.Equal(T("ID|age|V1|V2", "A1|30|7|x", "A2|41|9|y"), File.ReadAllLines(Path.Combine(d, "out.xls")))
                   'a cancelled output name keeps the one before
                   Reply(New String() {Nothing})
                   tm.txtoutfname.PerformClick()
                   tm.btnsave.PerformClick()
                   Assert.Contains(Path.Combine(d, "out.xls") & " save!", UI.Messages)
                   tm.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub MatchSortsRenamesAndSavesFileI()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim tm As textMatch = OpenMatch(Write(d, "f1.txt", "ID" & vbTab & "age" & vbLf & "A1" & vbTab & "30" & vbLf & "A2" & vbTab & "4" & vbLf & "A3" & vbTab & "25" & vbLf),
                                                   Write(d, "f2.txt", "ID" & vbTab & "score" & vbLf & "A2" & vbTab & "7" & vbLf))
                   ' As numbers the ages sort 4, 25, 30; as strings they would sort 25, 30, 4.
                   ClickColumn(tm.lvw, 1, "Sort by this column (as numeric)")
                   Reply("years")
                   ClickColumn(tm.lvw, 1, "Change column title")
                   ' menuSaveFile1 writes to f1_new.xls beside File I, with the new title years.
                   Menu(tm.menuFile1, tm.menuSaveFile1)
                   Assert.Equal(T("ID|years", "A2|4", "A3|25", "A1|30"), File.ReadAllLines(Path.Combine(d, "f1_new.xls")))
                   tm.Close()
               End Sub)
    End Sub

    '--- 23. dataview

    <Fact>
    Public Sub DataviewShowsSortsDeletesRenamesAndSaves()
        UI.Run(Sub()
                   SignIn()
                   F.dataview = Nothing
                   Dim d As String = NewDir()
                   'the line ends the program's own files have here
                   F.MainFrame.ShowOutputFile(Write(d, "dv.xls", "id" & vbTab & "name" & vbTab & "score" & vbLf & "1" & vbTab & "Lee" & vbTab & "85" & vbLf & "2" & vbTab & "Wong" & vbTab & "77" & vbLf & "3" & vbTab & "Ann" & vbTab & "90" & vbLf))
                   Dim dv As dataview = F.dataview
                   ' A "#" column holding the record number is added in front.
                   Assert.Equal({"#", "id", "name", "score"}, dv.lstdata.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
                   Assert.Equal({"1|1|Lee|85", "2|2|Wong|77", "3|3|Ann|90"}, Rows(dv.lstdata))
                   Assert.Equal("Total 3 records read", dv.ToolStripStatusLabel1.Text)
                   ' Column 3 is score, so the numeric sort orders the rows 77, 85, 90.
                   ClickColumn(dv.lstdata, 3, "Sort by this column (as numeric)")
                   ' Column 2 (name) is deleted; column 1 (id) is then renamed to pid.
                   ClickColumn(dv.lstdata, 2, "Delete this column")
                   Reply("pid")
                   ClickColumn(dv.lstdata, 1, "Change column title")
                   ' The first save is cancelled, so nothing is written and no "Write to" message
                   ' appears.
                   Reply(New String() {Nothing})
                   RightClick(dv.lstdata, "Save to .xls file")
                   Assert.DoesNotContain(UI.Messages, Function(m) m.StartsWith("Write to"))
                   Reply(Path.Combine(d, "out.xls"))
                   RightClick(dv.lstdata, "Save to .xls file")
                   ' The "#" column is not saved.
                   Assert.Equal(T("pid|score", "2|77", "1|85", "3|90"), File.ReadAllLines(Path.Combine(d, "out.xls")))
                   Assert.Contains("Write to " & Path.Combine(d, "out.xls") & ", done!", UI.Messages)
                   dv.Close()
                   'lines loaded in batches can be saved too, a short row with empty cells; a file that cannot be made is reported
                   F.dataview = Nothing
                   ' The file has 1000 full records, then a record 1001 with no score.
                   F.MainFrame.ShowOutputFile(Write(d, "long.xls", "id" & vbTab & "score" & vbLf & String.Join(vbLf, Enumerable.Range(1, 1000).Select(Function(i) i & vbTab & "85")) & vbLf & "1001" & vbLf))
                   dv = F.dataview
                   ' showmorelines(False) is called before saving; the saved file then holds all
                   ' 1001 records.
                   dv.showmorelines(False)
                   Reply(Path.Combine(d, "long.out"))
                   RightClick(dv.lstdata, "Save to .xls file")
                   ' Skip(1000) passes the header and records 1 to 999, leaving records 1000 and
                   ' 1001; the short row gets an empty cell.
                   Assert.Equal(T("1000|85", "1001|"), File.ReadAllLines(Path.Combine(d, "long.out")).Skip(1000))
                   Reply(Path.Combine(d, "no", "long.out"))
                   RightClick(dv.lstdata, "Save to .xls file")
                   ' A path inside a folder that does not exist gives a "failed" message.
                   Assert.Contains(UI.Messages, Function(m) m.StartsWith("Write to " & Path.Combine(d, "no", "long.out") & " failed"))
                   dv.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub DataviewFindsTheHeaderOfAnEpdFile()
        UI.Run(Sub()
                   F.dataview = Nothing
                   F.dataview.Show()
                   ' Two lines come before the tab-delimited header, and neither is shown as data
                   ' or as titles.
                   F.dataview.formload(Write(NewDir(), "x.epd", "1" & vbCrLf & "meta" & vbCrLf & "id" & vbTab & "v" & vbCrLf & "1" & vbTab & "a" & vbCrLf))
                   Assert.Equal({"#", "id", "v"}, F.dataview.lstdata.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
                   Assert.Equal({"1|1|a"}, Rows(F.dataview.lstdata))
                   F.dataview.Close()
               End Sub)
    End Sub

    'an empty file shows no rows, a file that cannot be read gives the message; neither hangs
    <Fact>
    Public Sub DataviewStopsOnAnEmptyOrUnreadableFile()
        UI.Run(Sub()
                   F.dataview = Nothing
                   Dim d As String = NewDir()
                   F.dataview.Show()
                   ' An empty file shows no rows.
                   F.dataview.formload(Write(d, "empty.xls", ""))
                   Assert.Equal(0, F.dataview.lstdata.Items.Count)
                   ' rencode is saved here and restored in Finally, so later tests read with the
                   ' right encoding even if formload throws.
                   Dim enc As String = allsubs.rencode
                   Try
                       ' An unknown encoding name makes the read fail; the form reports the file
                       ' as open and is hidden.
                       allsubs.rencode = "no-such-encoding"
                       F.dataview.Show()
                       F.dataview.formload(Write(d, "dv.xls", "id" & vbLf & "1" & vbLf))
                   Finally
                       allsubs.rencode = enc
                   End Try
                   Assert.Contains("File is open, please close it and read it again!", UI.Messages)
                   Assert.False(F.dataview.Visible)
               End Sub)
    End Sub

    '--- 9. dlm2Data

    Private Shared Function Dlm(ByVal file As String, ByVal action As Integer) As dlm2Data
        F.dlm2Data = Nothing
        Dim dd As dlm2Data = F.dlm2Data
        ' The form is shown, then loadTxtFile reads the file with the given action: 0 for a new
        ' project, and 1 in the other tests here.
        dd.Show()
        dd.loadTxtFile(file, action)
        Return dd
    End Function

    <Fact>
    Public Sub Dlm2DataWritesTheCleanedTabDelimitedFile()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   ' As in the trim test, the file has a title, a header, a quoted comma, three
                   ' records and a footer.
                   Dim dd As dlm2Data = Dlm(Write(d, "dl_in.csv", "Survey 2020" & vbLf & "id,name,score" & vbLf & "1,""Lee,A"",85" & vbLf & "2,Wong,77" & vbLf & "3,Ann,90" & vbLf & "Source: test" & vbLf), 1)
                   Assert.Equal(6, dd.lsttxtline.Items.Count)
                   Pick(dd.lsttxtline, 1) : dd.getVarname.PerformClick()
                   Assert.Equal({" ", "id", "name", "score"}, dd.lvw.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
                   Pick(dd.lsttxtline, 2) : dd.getObs1.PerformClick()
                   Assert.Contains("1 lines had different number of fields, line number:" & vbCrLf & " 4", UI.Messages)
                   Pick(dd.lsttxtline, 4) : dd.getObsn.PerformClick()
                   Assert.Equal(3, dd.lvw.Items.Count)
                   ' menuSave needs no name: it writes the input's base name plus "_new.xls"
                   ' beside the input.
                   dd.menuSave.PerformClick()
                   Assert.Equal(T("id|name|score", "1|Lee A|85", "2|Wong|77", "3|Ann|90"), File.ReadAllLines(Path.Combine(d, "dl_in_new.xls")))
                   Assert.Equal("Output records: 3", dd.outRecords.Text)
                   dd.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Dlm2DataWritesPastedText()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   ' Pasted text has no file of its own, so the output goes to the work folder and
                   ' is named from the project name plus "_tmpadd.xls".
                   F.a0.wkpath = d : F.a0.projname = "p"
                   Dim dd As dlm2Data = Dlm("", 1)
                   ' The last row has one field and is saved with an empty second cell.
                   Clipboard.SetText("a" & vbTab & "b" & vbLf & "1" & vbTab & "2" & vbLf & "3" & vbTab & "4" & vbLf & "5")
                   Menu(dd.menuFile, dd.menuPaste)
                   Assert.Equal(4, dd.lsttxtline.Items.Count)
                   Pick(dd.lsttxtline, 0) : dd.getVarname.PerformClick()
                   Pick(dd.lsttxtline, 1) : dd.getObs1.PerformClick()
                   Menu(dd.menuFile, dd.menuSave2)
                   Assert.Equal(T("a|b", "1|2", "3|4", "5|"), File.ReadAllLines(Path.Combine(d, "p_tmpadd.xls")))
                   'a file that cannot be made is reported
                   Reply("no/x.xls")
                   dd.menuOfname.PerformClick()
                   Menu(dd.menuFile, dd.menuSave2)
                   Assert.StartsWith("Writing no/x.xls failed", dd.menuOfname.Text)
                   dd.Close()
               End Sub)
    End Sub

    'for a new project (action 0) the cleaned file and its format go to a1_newproject before getData2dst
    '(R, not here): the test takes them when dlm2Data closes and empties the name so that getData2dst stops
    <Fact>
    Public Sub Dlm2DataHandsTheCleanedFileAndItsFormatOn()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim dd As dlm2Data = Dlm(Write(d, "in.csv", "h1,h2,h3" & vbLf & "1,a,x" & vbLf & "2,b,y" & vbLf), 0)
                   Pick(dd.lsttxtline, 0) : dd.getVarname.PerformClick()
                   Pick(dd.lsttxtline, 1) : dd.getObs1.PerformClick()
                   ' Column 2 (h2) is dropped and h3 is moved first.
                   ClickColumn(dd.lvw, 2, "Delete this column")
                   dd.lvw.Columns(3).DisplayIndex = 0
                   Dim handedName As String = "", handedFormat As String = ""
                   AddHandler dd.FormClosing, Sub(s, e)
                                                  handedName = F.a1_newproject.txtssdname.Text
                                                  handedFormat = F.a1_newproject.ssdformat
                                                  F.a1_newproject.txtssdname.Text = ""
                                              End Sub
                   ' menuSave writes in_new.xls and closes the form, which runs the handler above.
                   dd.menuSave.PerformClick()
                   Assert.Equal(T("h3|h1", "x|1", "y|2"), File.ReadAllLines(Path.Combine(d, "in_new.xls")))
                   Assert.Equal(d & "\in_new.xls", handedName)
                   ' The format handed on is TAB, matching the tab-delimited cleaned file.
                   Assert.Equal("TAB", handedFormat)
               End Sub)
    End Sub

    'rows are kept by their line: a blank line inside the range neither shifts nor repeats rows
    <Fact>
    Public Sub Dlm2DataMovesTheLastLineAcrossABlankLine()
        UI.Run(Sub()
                   ' Here the blank line is listed, as item 2.
                   Dim dd As dlm2Data = Dlm(Write(NewDir(), "in.csv", "h1,h2" & vbLf & "1,a" & vbLf & vbLf & "2,b" & vbLf & "3,c" & vbLf), 1)
                   Pick(dd.lsttxtline, 0) : dd.getVarname.PerformClick()
                   Pick(dd.lsttxtline, 1) : dd.getObs1.PerformClick()
                   Assert.Contains("1 blank lines removed", UI.Messages)
                   Assert.Equal(3, dd.lvw.Items.Count)
                   Pick(dd.lsttxtline, 3) : dd.getObsn.PerformClick()
                   Assert.Equal({"1|1|a", "3|2|b"}, Rows(dd.lvw))
                   Pick(dd.lsttxtline, 4) : dd.getObsn.PerformClick()
                   Assert.Equal({"1|1|a", "3|2|b", "4|3|c"}, Rows(dd.lvw))
                   dd.Close()
               End Sub)
    End Sub

    'a file over 1 MB read only in part is written from the disk, up to the last data line
    <Fact>
    Public Sub Dlm2DataWritesAPartlyReadFileUpToTheLastLine()
        UI.Run(Sub()
                   Dim d As String = NewDir()
                   Dim text As New System.Text.StringBuilder("Big file" & vbLf & "id,txt" & vbLf)
                   For k As Integer = 1 To 21000
                       ' Each record has a quoted 40-character text, except record 3, which has
                       ' only its number.
                       text.Append(k & If(k = 3, "", ",""" & New String("a"c, 40) & """") & vbLf)
                   Next
                   ' Answering No keeps the partial read, so only 1000 lines are listed.
                   UI.Answers.Enqueue(DialogResult.No)
                   Dim dd As dlm2Data = Dlm(Write(d, "big.csv", text.ToString), 1)
                   Assert.Equal(1000, dd.lsttxtline.Items.Count)
                   Pick(dd.lsttxtline, 1) : dd.getVarname.PerformClick()
                   Pick(dd.lsttxtline, 2) : dd.getObs1.PerformClick()
                   Pick(dd.lsttxtline, 6) : dd.getObsn.PerformClick()
                   Assert.Equal(5, dd.lvw.Items.Count)
                   dd.menuSave.PerformClick()
                   Dim out() As String = File.ReadAllLines(Path.Combine(d, "big_new.xls"))
                   Assert.Equal({"id", "1", "2", "3", "4", "5"}, out.Select(Function(l) l.Split(vbTab)(0)).ToArray())
                   ' Record 3's missing field is written as an empty cell after the tab.
                   Assert.Equal("3" & vbTab, out(3))
                   Assert.Equal("Output records: 5", dd.outRecords.Text)
                   dd.Close()
               End Sub)
    End Sub
End Class
