''' <summary>
''' A form hosting the WebBrowser wb pulls an R program out of a page whose URL contains
''' "p=webtpost". It writes the program to a .R file with a generated header, runs it through
''' MainFrame.runRprogram and shows the results in the same browser. wrtRcode sets theFile, thePath
''' and theTitle, and runRcode, the output-file menu and the edit command all reuse them, so writing
''' must succeed before anything runs. bfClick marks a load caused by Back or Forward, so revisiting
''' a post page does not regenerate and rerun the program.
''' </summary>
Public Class webtools
    Private theFile As String
    Private thePath As String
    Private theTitle As String
    ''' <summary>
    ''' Set to 1 by Back and Forward and cleared in wb_DocumentCompleted; while it is 1, a loaded
    ''' post page skips the write-and-run step once.
    ''' </summary>
    Dim bfClick As Integer
    Dim spath As String
    ''' <summary>
    ''' Appended to a0.tabl after a successful run, and used to build the help topic name.
    ''' </summary>
    Public webToolsidx As Integer

    Private Sub webtools_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Default output root; it is used when the page gives an empty save path, or gives "."
        ' while a0.wkpath is blank.
        spath = My.Computer.FileSystem.SpecialDirectories.MyDocuments.ToString & "\" & "EmpowerStats\"
        If Not IO.Directory.Exists(spath) Then IO.Directory.CreateDirectory(spath)
        Me.Width = 900
        Me.Height = CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.9)
        ' The height is 90% of the working area, raised to 750 when the screen allows it; for
        ' example, a working area of 800 gives 720, which becomes 750.
        If Me.Height < 750 And Screen.PrimaryScreen.WorkingArea.Height >= 750 Then Me.Height = 750
        theFile = "" : thePath = "" : theTitle = ""
        bfClick = 0
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnback.Click
        bfClick = 1
        wb.GoBack()
    End Sub

    Private Sub btnForward_Click(sender As Object, e As EventArgs) Handles btnforward.Click
        bfClick = 1
        wb.GoForward()
    End Sub
    Private Sub runRcode()
        ' Does nothing until wrtRcode has set both the file name and the folder.
        If theFile = "" Or thePath = "" Then Exit Sub
        Dim mainf As String = thePath & "\" & theFile & ".R"
        Dim logf As String = thePath & "\" & theFile & ".log"
        ' AndAlso skips runRprogram when the .R file is missing; output is listed and shown only
        ' when the run returns 0.
        If IO.File.Exists(mainf) AndAlso MainFrame.runRprogram(mainf, False, "") = 0 Then
            menuOutFiles.Text = thePath & "\"
            menuOutFiles.DropDownItems.Clear()
            ' Lists every file starting with theFile. Mid with Len(thePath)+2 drops the folder and
            ' its backslash, while the menu text keeps the folder so the click handler can rebuild
            ' full paths.
            Dim flist() As String = IO.Directory.GetFiles(thePath, theFile & "*.*")
            For Each f As String In flist
                menuOutFiles.DropDownItems.Add(Mid(f, Len(thePath) + 2))
            Next
            txt2htmlShow(thePath, theFile, theTitle)
            ' Adds the index only once, padding both sides with colons; for example, with tabl
            ' ":12", ":1:" is not found in ":12:", so tabl becomes ":12:1".
            If InStr(a0.tabl + ":", ":" & webToolsidx & ":", CompareMethod.Text) <= 0 Then
                a0.tabl = a0.tabl & ":" & webToolsidx
            End If
            a0.chkSSID()
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 on success, or 1 to 7 for the step that failed. Both names are cleared first, so
    ''' any failure before thePath is set leaves runRcode a no-op.
    ''' </summary>
    Private Function wrtRcode() As Integer
        Dim tdstr(), rstt, tpath, tstt, vstr() As String
        theFile = "" : thePath = ""
        Dim sections(), myversion, myRpackage As String
        ' Piece 1 is the R code and piece 2 a trailer, so the page needs at least two markers.
        tdstr = Split(wb.DocumentText.ToString, "###R code###")
        If UBound(tdstr) < 2 Then Return 1
        rstt = tdstr(1)
        ' The trailer is decoded by revx and split on ">>". It needs six or more fields, and field
        ' 4 must match ssid.
        vstr = Split(revx(Trim(tdstr(2)), 0), ">>")
        If UBound(vstr) < 5 Then Return 2
        If vstr(4) <> ssid Then Return 3
        tstt = rstt
        ' Each tag must occur at least twice, and the value is the text between the first two
        ' occurrences; for example, "##Output## res ##Output##" gives "res".
        sections = Split(tstt, "##Output##")
        If UBound(sections) < 2 Then Return 4
        theFile = sections(1).Trim

        sections = Split(rstt, "##Save2path##")
        If UBound(sections) < 2 Then Return 5
        tpath = sections(1).Trim
        ' An empty path falls back to spath; "." means a projname_wbtools folder under a0.wkpath
        ' when one is set.
        If tpath = "" Then tpath = spath & theFile
        If tpath = "." Then
            If Trim(a0.wkpath) > "" Then
                tpath = a0.wkpath + "\" + a0.projname + "_wbtools\" + theFile
            Else
                tpath = spath & theFile
            End If
        End If
        If Not IO.Directory.Exists(tpath) Then IO.Directory.CreateDirectory(tpath)
        If Mid(tpath, Len(tpath), 1) <> "\" Then tpath = tpath & "\"
        ' After confirmation, deletes theFile.* and theFile_*.png so stale output is neither
        ' listed nor shown. Answering No returns 6 with thePath still empty.
        If IO.File.Exists(tpath & theFile & ".R") Or IO.File.Exists(tpath & theFile & ".htm") Then
            If MsgBox("R program and output file exist, do you want to overwrite it?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return 6
            For Each tstr As String In IO.Directory.GetFiles(tpath, theFile & ".*")
                IO.File.Delete(tstr)
            Next
            For Each tstr As String In IO.Directory.GetFiles(tpath, theFile & "_*.png")
                IO.File.Delete(tstr)
            Next

        End If
        ' thePath is kept without a trailing backslash, and rtpath uses forward slashes for R's
        ' setwd.
        thePath = Mid(tpath, 1, Len(tpath) - 1)
        Dim rtpath As String = thePath.Replace("\", "/")

        sections = Split(rstt, "##Title##")
        If UBound(sections) < 2 Then Return 7
        theTitle = sections(1).Trim
        myRpackage = ""
        sections = Split(rstt, "##R package##")
        If UBound(sections) > 1 Then myRpackage = Trim(sections(1))
        ' The R version defaults to characters 2 to 4 of a0.RdefaultVersion unless the page
        ' supplies one.
        myversion = Mid(a0.RdefaultVersion, 2, 3)
        sections = Split(rstt, "##R version##")
        If UBound(sections) > 1 Then myversion = Trim(sections(1))


        ' The header sets the version variable with the packages as a comment, then a library
        ' folder under a0.myPath. It loads doBy and each space-separated package from there, and
        ' runs setwd so the page's relative file names land in the output folder.
        Dim swtr As New IO.StreamWriter(tpath & theFile & ".R", False, System.Text.Encoding.GetEncoding(rencode))
        swtr.WriteLine("R.Version4RUN<-" & myversion & "; #" & myRpackage & " #;")
        Dim myRlib As String = a0.myPath & "/R" & myversion & "/library"
        swtr.WriteLine("R.LibLocation <- """ & myRlib & """")
        swtr.WriteLine("library(doBy,lib.loc=R.LibLocation)")
        If myRpackage > "" Then
            Dim tmype() As String = Split(myRpackage, " ")
            For i As Integer = 0 To UBound(tmype)
                If Trim(tmype(i)) > "" Then swtr.WriteLine("library(" & tmype(i) & ",lib.loc=R.LibLocation)")
            Next
        End If
        swtr.WriteLine("setwd(""" & rtpath & """);")
        swtr.WriteLine(rstt)
        swtr.Close()
        Return 0
    End Function

    Private Sub wb_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wb.DocumentCompleted
        On Error Resume Next
        menuRunRcode.Enabled = False
        Dim urlstr As String = wb.Url.ToString
        ' Run stays enabled only on post pages.
        If InStr(urlstr, "p=webtpost", CompareMethod.Text) > 0 Then
            menuRunRcode.Enabled = True
            ' A post page reached through history is shown again without rewriting or rerunning.
            If bfClick = 1 Then
                bfClick = 0 : Exit Sub
            End If
            Dim iw As Integer = -1
            iw = wrtRcode()
            If iw = 0 Then
                runRcode()
                bfClick = 0
            Else
                MsgBox("Error code: " & iw)
            End If
        End If
        If InStr(urlstr, "p=webtools&", CompareMethod.Text) > 0 Then
            menuRunRcode.Enabled = False
            bfClick = 0
        End If
    End Sub

    Private Sub menuOutFiles_itemClick(sender As Object, e As ToolStripItemClickedEventArgs) Handles menuOutFiles.DropDownItemClicked
        ' The menu text holds the folder with its trailing backslash, and the item text holds the
        ' relative name.
        Dim outimage As String = menuOutFiles.Text.ToString.Trim & e.ClickedItem.Text.ToString.Trim
        MainFrame.ShowOutputFile(outimage, thePath, theFile)
    End Sub

    Private Sub txt2htmlShow(fpath As String, fname As String, title As String)
        If Mid(fpath, Len(fpath), 1) <> "\" Then fpath = fpath & "\"
        ' An existing .htm is shown first, then a .png; only when neither exists is a page built
        ' from the .txt.
        If IO.File.Exists(fpath & fname & ".txt") Or IO.File.Exists(fpath & fname & ".htm") Or IO.File.Exists(fpath & fname & ".png") Then

            If IO.File.Exists(fpath & fname & ".htm") Then
                wb.Navigate(fpath & fname & ".htm")
                Exit Sub
            End If
            If IO.File.Exists(fpath & fname & ".png") Then
                wb.Navigate(fpath & fname & ".png")
                Exit Sub
            End If
            Dim sr1 As New IO.StreamReader(fpath & fname & ".txt", System.Text.Encoding.GetEncoding(rencode))
            Dim restr As String = ""
            Dim readstr As String = ""
            While sr1.Peek <> -1
                readstr = sr1.ReadLine()
                ' Each line is HTML-encoded and preceded by a break tag.
                restr = restr & "</br>" & System.Net.WebUtility.HtmlEncode(readstr)
            End While
            sr1.Close()

            'Write the HTML temp files'_menu.htm'
            Dim tempfile As String = fpath & fname & "_menu.htm"
            ' The page shows the title, the text, 180-pixel thumbnails linking to each matching
            ' .png, and links to each matching .htm, including this page itself.
            Dim writer As New IO.StreamWriter(tempfile, False, System.Text.Encoding.GetEncoding(rencode))
            writer.WriteLine("<!DOCTYPE html><html><head><meta http-equiv=Content-Type content=""text/html; charset=gb2312""></head>")
            writer.WriteLine("<BODY>")
            If Trim(title) > "" Then writer.WriteLine("<h1>" & title & "</h1>")
            writer.WriteLine(restr)
            writer.WriteLine("</br>")
            For Each f As String In IO.Directory.GetFiles(fpath, fname & "*.png")
                writer.WriteLine("<a href=""" & f & """><img src=""" & f & """ width=""180"" height=""180""></a>")
            Next
            For Each f As String In IO.Directory.GetFiles(fpath, fname & "*.htm")
                writer.WriteLine("</br><a href=""" & f & """ target=_blank>" & f & "</a>")
            Next
            writer.WriteLine("</body></html>")
            writer.Close()
            wb.Navigate(tempfile)
        End If
    End Sub

    Private Sub menuHelp_Click(sender As Object, e As EventArgs) Handles menuHelp.Click
        allsubs.showHelp(Trim("wbtools" & webToolsidx))
    End Sub

    Private Sub menuReRunRcode_Click(sender As Object, e As EventArgs) Handles menuReRunRcode.Click
        Call runRcode()
    End Sub

    Private Sub menuEditRcode_Click(sender As Object, e As EventArgs) Handles menuEditRcode.Click
        On Error Resume Next
        ' Reopens the last written program in Rgui, using the R version that RFname2RVersion
        ' derives from the file, after chkWrtRprofile has been called with it.
        Dim mainf As String = thePath & "\" & theFile & ".R"
        Dim RVersion As Object = MainFrame.RFname2RVersion(mainf)
        Call chkWrtRprofile(RVersion)
        Dim rgui As Object = a0.msdpath & "\" & RVersion & "\bin\" & a0.osbitstr & "\Rgui.exe"
        Call Shell(rgui & " --args """ & mainf & """", AppWinStyle.MinimizedFocus)
    End Sub
End Class
