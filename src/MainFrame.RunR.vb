' Runs R scripts in batch mode from the main form, and shows, opens or deletes the files and tree
' entries that a project produces. runRprogram picks an R build through RFname2RVersion, which
' reads the script's first line, then writes a one-line batch file, waits for it and returns R's
' exit code. runCode4DTMG builds on that to show the data-step output and record the table index
' in a0.tabl. Most methods read shared state on a0 (work path, counts and the parallel
' title/parm/vset arrays) and the trvw tree, so the delete routines must keep arrays, counts and
' tree nodes in step. ShowOutputFile sends an output file to a viewer by its extension, and the
' treeview region saves project settings and removes stray files after asking.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports VB = Microsoft.VisualBasic

Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

#Region " run R subroutines "

    ''' <summary>
    ''' Loads the .log file of the same name from the work-path folder named after the first child
    ''' of the tree node at curNode, and shows it in txtview filling the right panel; Refresh
    ''' repaints the panel before the file is read.
    ''' </summary>
    Public Sub viewCodeLog()
        Dim fname1 As Object
        Dim fname As String
        fname1 = allsubs.fname2name(trvw.Nodes(curNode).Nodes(0).Text.ToString.Trim)
        fname = a0.wkpath & "\" & fname1 & "\" & fname1 & ".log"
        SplitContainer1.Panel2.Controls.Clear()
        SplitContainer1.Panel2.Controls.Add(txtview)
        txtview.Dock = DockStyle.Fill
        Refresh()
        Dim DataReader As System.IO.StreamReader
        DataReader = New System.IO.StreamReader(fname, System.Text.Encoding.GetEncoding(allsubs.rencode))
        ' Each line end, LF or CR LF, becomes CR LF, so the multiline TextBox shows the line breaks.
        txtview.Text = DataReader.ReadToEnd.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        DataReader.Close()

    End Sub

    ''' <summary>
    ''' Reads only the script's first line. A header such as R.Version4RUN &lt;- 3.6.1 # ggplot2 #
    ''' gives the right side ' 3.6.1 # ggplot2 #'; its first three trimmed characters make 'R3.6',
    ''' and splitting it on '#' gives three parts, so pname is 'ggplot2'. A package name needs at
    ''' least two '#' signs and is taken whatever the left side says. A missing file or a first line
    ''' without '&lt;-' keeps a0.RdefaultVersion.
    ''' </summary>
    Public Function RFname2RVersion(ByVal Rfname As String)
        Dim Theversion As String = a0.RdefaultVersion
        Dim pname As String = ""
        Dim numfile As String, i As Integer

        If File.Exists(Rfname) = False Then
            Return (Theversion)
        End If
        Dim DataReader As System.IO.StreamReader
        DataReader = New System.IO.StreamReader(Rfname, System.Text.Encoding.GetEncoding(allsubs.rencode))
        numfile = DataReader.ReadLine
        DataReader.Close()
        Dim astr() As String
        astr = Split(numfile, "<-")
        If UBound(astr) > 0 Then
            If Trim(astr(0)) = "R.Version4RUN" Then
                Theversion = "R" & Mid(Trim(astr(1)), 1, 3)
            End If
            Dim astr21() As String
            astr21 = Split(astr(1), "#")
            If UBound(astr21) > 1 Then
                pname = Trim(astr21(1))   'it is package name
            End If
        End If
        ' The default version runs a0.sasexename; any other version is looked for as Rterm.exe
        ' under a0.msdpath, the version folder, bin and a0.osbitstr.
        Dim sasexecut As String = a0.sasexename
        If Theversion <> a0.RdefaultVersion Then
            sasexecut = a0.msdpath & "\" & Theversion & "\bin\" & a0.osbitstr & "\Rterm.exe"
        End If
        ' A missing executable or any non-empty package name leads to a0.GetRpackage, given the
        ' package and the version without its leading 'R' ('R3.6' gives '3.6').
        If Not File.Exists(sasexecut) Or pname > "" Then 'If not installed
            a0.GetRpackage(pname, "", Mid(Theversion, 2, 3))

        End If
        Return (Theversion)
    End Function

    ''' <summary>
    ''' savetmpini runs first, then the R version chooses which installation's bin folder forms the
    ''' R CMD BATCH command. The log path is fname2pname of the script plus '.log'. Returns the
    ''' batch process's exit code as an Object, which callers compare with 0.
    ''' </summary>
    Public Function runRprogram(ByVal Rfname As String, ByVal refreshme As Boolean, Optional ByVal showtxt As String = "") As Object
        savetmpini()

        Dim theRversion As Object = RFname2RVersion(Rfname)

        Dim sascmd As Object = a0.msdpath & "\" & theRversion & "\bin\" & a0.osbitstr & "\R CMD BATCH --vanilla "
        ' The old batch file and the old log are removed before the run, so a log left from an
        ' earlier run is not shown as this run's output.
        Dim batname As String = a0.myPath0 & "\R.bat"
        If File.Exists(batname) = True Then
            File.Delete(batname)
        End If
        Dim sasbat1 As String = a0.myPath0 & "\mtee"
        Dim saslog As String = allsubs.fname2pname(Rfname) & ".log"
        If File.Exists(saslog) = True Then File.Delete(saslog)
        ' refreshme True puts txtview alone in the panel with a new message; False appends the
        ' waiting line to what txtview already shows.
        If refreshme = True Then
            SplitContainer1.Panel2.Controls.Clear()
            SplitContainer1.Panel2.Controls.Add(txtview)
            txtview.Dock = DockStyle.Fill
            txtview.Text = "R is executing " & Rfname & ",  please wait......"
        Else
            txtview.Text = txtview.Text & vbCrLf & "R is executing " & Rfname & ",  please wait......"
        End If
        ' Refresh paints the message now, because WaitForExit below blocks the UI thread until R
        ' ends.
        Refresh()

        ' The batch file holds one line: the command, then the script and the log path, each in
        ' double quotes so paths with spaces stay single arguments; it is written in the
        ' allsubs.rencode encoding.
        Dim theoutwrite As StreamWriter = New StreamWriter(batname, False, System.Text.Encoding.GetEncoding(allsubs.rencode))
        theoutwrite.WriteLine(sascmd & Chr(34) & Rfname & Chr(34) & " " & Chr(34) & saslog & Chr(34))
        theoutwrite.Close()
        ' The .bat is started through Process.Start, waited for, and its exit code is read before
        ' the handle is closed.
        Dim Proc As Process = System.Diagnostics.Process.Start(batname)
        Proc.WaitForExit()
        Dim exitCode As Integer
        exitCode = Proc.ExitCode
        Proc.Close()

        ' 'Done!' appears whatever the exit code was; callers judge success from the returned
        ' value.
        txtview.Text = "Done!"


        Return (exitCode)

    End Function

    ''' <summary>
    ''' Goes on only after a zero exit code. The output in wkpath\datastep is looked for as
    ''' outfile.htm first, then outfile.txt; if neither exists, a message is shown only when txtview
    ''' is visible.
    ''' </summary>
    Public Sub runCode4DTMG(ByVal theTableRFName As String, ByVal outfile As String, ByVal theTableIndex As String)
        Dim rt As Object = runRprogram(theTableRFName, True)
        If rt = 0 Then
            Dim fname As String = a0.wkpath & "\datastep\" & outfile & ".htm"
            Dim fname1 As String = a0.wkpath & "\datastep\" & outfile & ".txt"
            If File.Exists(fname) Then
                ShowOutputFile(fname)
            ElseIf File.Exists(fname1) Then

                Dim DataReader As System.IO.StreamReader
                DataReader = New System.IO.StreamReader(fname1, System.Text.Encoding.GetEncoding(allsubs.rencode))
                txtview.Text = DataReader.ReadToEnd.Replace(vbLf, vbCrLf & vbLf)
                DataReader.Close()
            Else
                If txtview.Visible Then txtview.Text = "Done! but there are errors in input setting, please revise it and run again!"
            End If
            ' a0.tabl is a colon-separated list of table indexes. Appending ':' to it and wrapping
            ' the index in colons matches whole entries only, case-insensitively: with tabl
            ' ':1:3', index '3' finds ':3:' in ':1:3:' and nothing changes, while index '2' is
            ' appended to give ':1:3:2'.
            If InStr(a0.tabl & ":", ":" & theTableIndex & ":", vbTextCompare) <= 0 Then
                a0.tabl = a0.tabl & ":" & theTableIndex
            End If
            ' a0.chkSSID runs after each successful run, whether or not the index was new.
            a0.chkSSID()
        End If
    End Sub

    ''' <summary>
    ''' After a Yes, deletes each file in the wkpath folder named by fname2name of the selected
    ''' node's text whose name starts with that name; the folder itself stays. The local curNode
    ''' hides the curNode member used by viewCodeLog. Clearing the parent's children removes the
    ''' selected node and all its siblings from the tree.
    ''' </summary>
    Public Sub deleteCode()
        Dim yn As VB.MsgBoxResult
        yn = MsgBox("Do you want to delete it?", vbYesNo)
        If yn = vbNo Then Exit Sub

        Dim curNode As TreeNode
        curNode = trvw.SelectedNode
        Dim fname As String
        fname = allsubs.fname2name(curNode.Text.ToString)

        Dim folders() As String
        folders = Directory.GetFiles(a0.wkpath & "\" & fname, fname & "*.*")
        Dim folder1 As String
        For Each folder1 In folders
            File.Delete(folder1)
        Next
        curNode.Parent.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets any failing step, such as a title without a second Chr(0) part, be
    ''' skipped while the rest still runs. The title at Nodex, one below the node's index, holds the
    ''' output's file stem as its second Chr(0)-separated part, and files matching stem.* are
    ''' deleted.
    ''' </summary>
    Public Sub deleteSelectedDtmg()
        On Error Resume Next
        Dim Nodex As Integer
        Dim curNode As TreeNode = trvw.SelectedNode
        Nodex = curNode.Index - 1  'Index start from 0
        Dim aw(), aws As String
        aw = Split(a0.strtdtitle(Nodex), Chr(0))
        aws = aw(1) & ".*"
        Dim yn As VB.MsgBoxResult
        yn = MsgBox("Do you want to delete this data output?", vbYesNo)
        If yn <> vbYes Then Exit Sub
        Dim i As Integer
        ' Entries above Nodex move down one slot and the top slot is blanked, keeping the three
        ' parallel arrays in step with a0.ndtmg: with ndtmg 3 and Nodex 2, entry 2 takes entry 3,
        ' entry 3 is cleared and ndtmg becomes 2.
        For i = Nodex To a0.ndtmg - 1
            a0.strtdtitle(i) = a0.strtdtitle(i + 1)
            a0.strtdparm(i) = a0.strtdparm(i + 1)
            a0.strtdvset(i) = a0.strtdvset(i + 1)
        Next i
        a0.strtdtitle(a0.ndtmg) = ""
        a0.strtdparm(a0.ndtmg) = ""
        a0.strtdvset(a0.ndtmg) = ""
        a0.ndtmg = a0.ndtmg - 1

        Dim folders() As String = Directory.GetFiles(a0.wkpath & "\" & "datastep", aws)
        Dim folder As String
        ' A matching file is kept when fname2pname of it equals a0.ssdpath plus the name from
        ' a0.ssdname, compared case-insensitively, so the SSD data sharing the stem survives.
        For Each folder In folders
            Dim tss As Object = a0.ssdpath & "\" & allsubs.fname2name(a0.ssdname)
            If StrComp(allsubs.fname2pname(folder), tss, vbTextCompare) <> 0 Then
                File.Delete(folder)
            End If
        Next

        ' Nodex + 1 is the selected node's own index, counted here among the children of the
        ' second top-level node.
        trvw.Nodes(1).Nodes(Nodex + 1).Remove()

    End Sub

    ''' <summary>
    ''' Works like deleteSelectedDtmg on the table arrays and a0.ntable, but deletes the table's
    ''' whole folder wkpath\&lt;stem&gt; with its contents and removes the top-level tree node at
    ''' the selected index.
    ''' </summary>
    Public Sub deleteSelectedTable()
        On Error Resume Next
        Dim Nodex As Integer
        Dim curNode As TreeNode
        curNode = trvw.SelectedNode
        Nodex = curNode.Index - 1  'Index start from 0
        Dim aw(), aws As String
        aw = Split(a0.strtbtitle(Nodex), Chr(0))
        aws = aw(1).Trim
        Dim yn As VB.MsgBoxResult
        yn = MsgBox("Do you want to delete this table?", vbYesNo)
        If yn <> vbYes Then Exit Sub
        Dim i As Integer
        For i = Nodex To a0.ntable - 1
            a0.strtbtitle(i) = a0.strtbtitle(i + 1)
            a0.strtbparm(i) = a0.strtbparm(i + 1)
            a0.strtbvset(i) = a0.strtbvset(i + 1)
        Next i
        a0.strtbtitle(a0.ntable) = ""
        a0.strtbparm(a0.ntable) = ""
        a0.strtbvset(a0.ntable) = ""
        a0.ntable = a0.ntable - 1
        If Directory.Exists(a0.wkpath & "\" & aws) Then
            Directory.Delete(a0.wkpath & "\" & aws, True)
        End If

        trvw.Nodes(Nodex + 1).Remove()

    End Sub

    ''' <summary>
    ''' The clicked menu item's trimmed text is taken as a file name inside wkpath\datastep.
    ''' </summary>
    Public Sub viewdatastepOutputFile(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mnu As ToolStripMenuItem
        mnu = sender
        Dim fname As String
        fname = a0.wkpath & "\datastep\" & mnu.Text.Trim
        ShowOutputFile(fname)
    End Sub

    ''' <summary>
    ''' The folder comes from the second child of the tree node at curNode; the menu item's text
    ''' names the file in it.
    ''' </summary>
    Public Sub viewOutputFile(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mnu As ToolStripMenuItem
        mnu = sender
        Dim fname1 As Object
        Dim fname As Object
        fname1 = allsubs.fname2name(trvw.Nodes(curNode).Nodes(1).Text.ToString)
        fname = a0.wkpath & "\" & fname1 & "\" & mnu.Text.Trim
        ShowOutputFile(fname)
    End Sub

    ''' <summary>
    ''' Picks a viewer from the file's extension, upper-cased and padded with spaces so that only
    ''' whole entries of each space-separated list match: ' LOG ' is found in the text list, while '
    ''' AS ' would not hit SASLOG. A missing file or an unlisted extension does nothing. fpath and
    ''' ftable reach only the image viewer.
    ''' </summary>
    Public Sub ShowOutputFile(ByVal fName As String, Optional ByVal fpath As String = "", Optional ByVal ftable As String = "")
        If File.Exists(fName) = True Then
            Dim theex1 As String
            theex1 = " " & allsubs.fname2extension(fName).ToString.ToUpper & " "
            If InStr(1, " R LST LOG TXT SASLOG SASERR ", theex1, vbTextCompare) > 0 Then
                viewtxtfile(fName)
                Exit Sub
            End If
            If InStr(1, " PNG GIF JPG ", theex1, vbTextCompare) > 0 Then
                view_webshow.Show()
                view_webshow.showPng(fName, fpath, ftable)
                view_webshow.Focus()
                Exit Sub
            End If
            If InStr(1, " HTM HTML ", theex1, vbTextCompare) > 0 Then
                view_webshow.Show()
                view_webshow.showhtmfile(fName)
                view_webshow.Focus()
                Exit Sub
            End If
            If InStr(1, " PDF ", theex1, vbTextCompare) > 0 Then
                Process.Start(fName)
                Exit Sub
            End If
            ' Excel is offered only when excelExe is set; answering No, or having no Excel path,
            ' falls through: files that a1_newproject.chkxlsformat accepts open through the shell,
            ' others load in dataview.
            If InStr(1, " XLS EPD ", theex1, vbTextCompare) > 0 Then
                If excelExe > "" Then
                    Dim Response As Object
                    Response = MsgBox("Open with Excel?", vbYesNo)
                    If Response = vbYes Then    ' User chose YES.
                        ' The path is wrapped in double quotes so a path with spaces reaches Excel
                        ' as one argument.
                        Process.Start(excelExe, """" & fName & """")
                        Exit Sub
                    End If
                End If
                If a1_newproject.chkxlsformat(fName) Then
                    Process.Start(fName)
                Else
                    dataview.Show()
                    dataview.Focus()
                    dataview.formload(fName, False, "")
                End If
            End If
        End If
    End Sub

#End Region

#Region " treeview & others "
    ''' <summary>
    ''' Double-clicking the path box or its label hands the path text to Process.Start, so the shell
    ''' opens it.
    ''' </summary>
    Private Sub txtwkpath_dClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtwkpath.DoubleClick
        Process.Start(txtwkpath.Text.ToString)
    End Sub

    Private Sub lblwkpath_dClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblwkpath.DoubleClick
        Process.Start(txtwkpath.Text.ToString)
    End Sub

    ''' <summary>
    ''' Offers stray files and folders for deletion with one Yes/No/Cancel prompt each; Cancel ends
    ''' the routine before the done message, and On Error Resume Next lets a failed delete pass.
    ''' Name lists are '|'-separated with '|' at both ends so only whole names match: '|t1|' is not
    ''' found in '|t10|'.
    ''' </summary>
    Private Sub cleanProject()
        On Error Resume Next
        Dim tlist As String
        Dim i As Integer
        ' Folders to keep: datastep, the project's _website and _wbtools folders, and each table
        ' stem added below.
        tlist = "|datastep|" & a0.projname & "_website|" & a0.projname & "_wbtools|"
        ' datastep files are checked only when data outputs exist; a file is offered when the name
        ' fname2name gives is none of their stems.
        If a0.ndtmg > 0 And Directory.Exists(a0.wkpath & "\datastep") Then
            Dim stmp, stmp1() As String
            stmp = "|"
            For i = 1 To a0.ndtmg
                stmp1 = Split(a0.strtdtitle(i), Chr(0))
                stmp = stmp & stmp1(1) & "|"
            Next i
            Dim fname As String
            Dim filenames() As String = Directory.GetFiles(a0.wkpath & "\datastep")
            For Each fname In filenames
                If InStr(stmp, "|" & allsubs.fname2name(fname) & "|") <= 0 Then
                    Dim rt As Object
                    rt = MsgBox("Delete " & fname & "？", MsgBoxStyle.YesNoCancel)
                    If rt = vbYes Then File.Delete(fname)
                    If rt = vbCancel Then Exit Sub
                End If
            Next
        End If
        For i = 1 To a0.ntable
            Dim aw() As String
            aw = Split(a0.strtbtitle(i), Chr(0))
            tlist = tlist & aw(1) & "|"
        Next i
        Dim fname1 As String
        Dim filenames1() As String = Directory.GetDirectories(a0.wkpath)
        For Each fname1 In filenames1
            Dim aws As Object
            aws = allsubs.fname2fname(fname1)
            If InStr(tlist, "|" & aws & "|") <= 0 Then
                Dim rt As VB.MsgBoxResult
                rt = MsgBox("Delete directory " & aws & "？", MsgBoxStyle.YesNoCancel)
                If rt = vbYes Then Directory.Delete(fname1, True)
                If rt = vbCancel Then Exit Sub
            End If
        Next

        ' In the work folder itself, only Z_<dstname> and names ending in _ssd_contents are
        ' offered, compared in upper case.
        Dim filenames2() As String = Directory.GetFiles(a0.wkpath)
        For Each fname2 In filenames2
            Dim fnames As Object = allsubs.fname2name(fname2)
            Dim fnames1 = fnames.ToString.ToUpper
            If fnames1 = "Z_" & a0.dstname.ToUpper Or fnames1.EndsWith("_ssd_contents".ToUpper) Then
                Dim rt As Object
                rt = MsgBox("Delete " & fname2 & "？", MsgBoxStyle.YesNoCancel)
                If rt = vbYes Then File.Delete(fname2)
                If rt = vbCancel Then Exit Sub
            End If
        Next
        txtview.Text = "Clean project directory, done！"
    End Sub

    ''' <summary>
    ''' An invalid name restores the stored one and stops. Name and description are stored in a0
    ''' before the SSD check, so a failed check leaves them changed in memory while the path text
    ''' reverts and nothing is written. Only once &lt;ssdname&gt;.Rdata is found in the typed folder
    ''' are ssdpath set, the saved label shown and writemsd called.
    ''' </summary>
    Private Sub btnSaveChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveChange.Click
        If IsValidPName(txtprojname.Text.ToString) <> True Then
            MsgBox("Invalid project name!")
            txtprojname.Text = a0.projname
            Exit Sub
        End If
        a0.projname = txtprojname.Text.Trim
        trvw.Nodes(0).Text = a0.projname
        a0.projdesp = txtprojdesp.Text.Trim
        If File.Exists(txtssdpath.Text.Trim & "\" & a0.ssdname & ".Rdata") = False Then
            MsgBox(a0.ssdname & ".Rdata does not found in " & txtssdpath.Text.Trim)   'if ssd file name changed, revise here
            txtssdpath.Text = a0.ssdpath
            Exit Sub
        End If
        a0.ssdpath = txtssdpath.Text.Trim
        lblsaved.Visible = True

        a1_openproject.writemsd()

    End Sub

    ''' <summary>
    ''' The chosen file is accepted only if its path contains \&lt;ssdname&gt;.Rdata, in any case;
    ''' its folder then goes into the box, which fires TextChanged and hides the saved label.
    ''' </summary>
    Private Sub txtssdpath_dClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtssdpath.DoubleClick
        a0.OpenFileDialog1.FileName = ""
        a0.OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        a0.OpenFileDialog1.ShowDialog()
        Dim filename As String
        filename = a0.OpenFileDialog1.FileName.ToString
        If filename > "" Then
            If InStr(filename, "\" & a0.ssdname & ".Rdata", vbTextCompare) > 0 Then  'default input file extension
                txtssdpath.Text = allsubs.fname2path(filename)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each edit of the three project fields hides lblsaved, which btnSaveChange_Click shows again
    ''' after a successful save.
    ''' </summary>
    Private Sub txtssdpath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtssdpath.TextChanged
        lblsaved.Visible = False
    End Sub

    Private Sub txtprojdesp_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtprojdesp.TextChanged
        lblsaved.Visible = False
    End Sub

    Private Sub txtprojname_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtprojname.TextChanged
        lblsaved.Visible = False
    End Sub

    Private Sub btncleanproject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncleanproject.Click
        cleanProject()
    End Sub


#End Region

End Class
