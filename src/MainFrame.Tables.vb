' Docks table-setting forms into the main window, writes and runs R code for tables and data
' steps, and builds, opens and zips a small project website. For a table, openTableForm shows its
' form next to the variable list, wrtCode4theTable prepares the table folder and sends the
' settings to a web page in an embedded browser, and runCode4theTable runs the .R script and adds
' the first output file it finds to the tree. Table number is derived as curNode - 1, and
' per-table strings in a0 hold null-character-separated fields. viewProjectHTM and
' updateProjectHTM call writeProjectHTML before writeMenuHTML.
Imports System.IO
Imports System.Web

Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by openTableForm to the form it last docked, so other code can reach it later.
    ''' </summary>
    Public curFormObj As Object

#Region " program steup "
    Public Sub openTableForm(ByVal importTableNumber As Integer, ByRef formObj As Object, ByVal tableidx As Integer)
        a0.checkRpackage4theTable(tableidx, "")
        menuGraph.Visible = False
        ' Setting curNode to 2 makes curNode - 1 in wrtCode4theTable and runCode resolve to table
        ' number 1.
        curNode = 2 : menuVariable.Enabled = False
        On Error Resume Next

        ' All three panels are cleared so the previous form and variable list are removed before
        ' being added again.
        SplitContainer1.Panel2.Controls.Clear()
        SplitContainer2.Panel1.Controls.Clear()
        SplitContainer2.Panel2.Controls.Clear()

        ' SplitContainer2 sits in Panel2 of SplitContainer1, which was just cleared, so it has to
        ' be added back.
        SplitContainer1.Panel2.Controls.Add(SplitContainer2)
        SplitContainer2.Dock = DockStyle.Fill
        ' A form docked in a panel is not top-level (nor an MDI child: Mono keeps those in the MdiClient).
        formObj.TopLevel = False
        formObj.Visible = True
        Dim fname As String = formObj.name.ToString.Trim
        SplitContainer2.Panel1.Controls.Add(formObj)
        SplitContainer2.Panel1.AutoScroll = True
        formObj.autosize = False
        formObj.Dock = DockStyle.Left
        ' loadform runs after the form is docked, and it gets the trimmed form name read just
        ' above.
        formObj.loadform(importTableNumber, fname, tableidx)
        ' The splitter is placed past the form or at half the width, whichever is larger: a
        ' 300-wide form in a 1000-wide container gives max(308, 500) = 500, and a 600-wide form
        ' gives 608.
        SplitContainer2.SplitterDistance = Math.Max(formObj.Width + 8, SplitContainer2.Width / 2)
        curFormObj = formObj
        project_grp.Visible = False

        SplitContainer2.Panel2.Controls.Add(varvw)
        ' A width of 0 hides the first two columns of the variable list.
        varvw.Columns.Item(0).Width = 0
        varvw.Columns.Item(1).Width = 0
        ' The selected variables are shown again only when some rows are selected.
        If varvw.sltrows > 0 Then
            varvw.showSltVars()
        End If
    End Sub

    Public Sub openTableByIndex(ByVal theTableIndex As Integer, ByRef formObj As Object)
        trvw.SelectedNode = trvw.Nodes(0)
        ' Indices below 700 open a local form, and 700 or above open the web tools page.
        If theTableIndex < 700 Then
            openTableForm(0, formObj, theTableIndex)
        Else
            openwebtools(theTableIndex)
        End If
    End Sub

    ''' <summary>
    ''' theTableIndex has no type, so it is an Object.
    ''' </summary>
    Public Sub openwebtools(ByVal theTableIndex)
        webtools.Show() : webtools.Focus()
        webtools.webToolsidx = theTableIndex
        ' The fields are joined with ">>", including the first character of markch, then encoded
        ' by transEmailPassword with 31 and passed as the ss query parameter.
        Dim s As String = allsubs.transEmailPassword(a0.userCatg & ">>EN>>" & theTableIndex & ">>" & a0.ipclient & ">>" & ssid & ">>" & Mid(a0.markch, 1, 1), 31)
        Dim wbstr As String = a0.wb3w & "?p=webtools&ss=" & s
        webtools.wb.Navigate(wbstr)
    End Sub

    Public Sub viewdstvw()
        On Error Resume Next
        view_list.Controls.Add(dstvw)
        dstvw.Dock = DockStyle.Fill
        view_list.Show() : view_list.Focus()
        view_list.Text = "Data distribution"
        ' The distribution is shown only when a variable index above 0 is set.
        If a0.vidx > 0 Then
            dstvw.showSltVarDist(a0.vidx)
        End If
    End Sub

    Public Sub viewtxtfile(ByVal fname As String)
        view_text.Show() : view_text.Focus()
        If File.Exists(fname) Then
            view_text.Text = fname
            ' The file is decoded with the encoding named by rencode.
            Dim tr As New StreamReader(fname, System.Text.Encoding.GetEncoding(rencode))
            ' Line endings are normalized: CRLF first becomes LF and then every LF becomes CRLF,
            ' so "a\r\nb\nc" turns into "a\r\nb\r\nc" with no doubled CR.
            view_text.txt.Text = tr.ReadToEnd().Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            tr.Close()
        Else
            view_text.Text = "File not found"
        End If
    End Sub

    Public Sub wrtCode4theTable0()
        ' RwrtNrun is reset to 0 before the shared writer runs.
        a0.RwrtNrun = 0 : wrtCode4theTable()
    End Sub
    Public Sub wrtCode4theTable()
        Dim theTableNumber As Integer = curNode - 1
        ' Fields 0 to 2 are the name, the folder name and the table index, and an optional field 5
        ' holds an R version.
        Dim strtbdetails As String() = Split(a0.strtbtitle(theTableNumber), vbNullChar)
        Dim fname As String = strtbdetails(0), filename As String = strtbdetails(1), theTableIdx As String = strtbdetails(2)
        Dim strtbsetting As String = a0.strtbvset(theTableNumber)
        ' The default R version is characters 2 to 4 of RdefaultVersion.
        Dim Rversion As String = Mid(a0.RdefaultVersion, 2, 3)
        ' The UBound check makes sure field 5 exists, and only a non-blank value replaces the
        ' default.
        If UBound(strtbdetails) > 4 Then
            If Trim(strtbdetails(5)) > "" Then
                Rversion = strtbdetails(5)
            End If
        End If

        ' Child nodes under the table's tree node (index theTableNumber + 1) are cleared, so
        ' output from earlier runs disappears.
        trvw.Nodes(theTableNumber + 1).Nodes.Clear()
        Dim strproj As String, strhtm As String, strParams As String
        On Error Resume Next
        ' The table folder is created if missing, or else emptied of its files (subfolders stay),
        ' and under On Error Resume Next a file that cannot be deleted is left in place.
        If Not Directory.Exists(a0.wkpath & "\" & filename) Then
            Directory.CreateDirectory(a0.wkpath & "\" & filename)
        Else
            For Each fl In Directory.GetFiles(a0.wkpath & "\" & filename, "*.*")
                File.Delete(fl)
            Next
        End If

        strproj = a0.wkpath & "\" & filename & "\" & filename & ".R"
        all_Rfunction.wrtRDataSteps(filename, strproj, False, True, False, Rversion)

        strhtm = a0.wb3w & "?p=wrtRcode&sr=EN&dd=" & ssid
        strhtm = strhtm & "&idx=" & theTableIdx & "&tbn=" & theTableNumber
        strhtm = strhtm & "&fnm=" & HttpUtility.UrlEncode(filename)
        ' Any "$" is removed first so that "$" can then stand for the null-character separators:
        ' "a\0b$c" becomes "abc"? no, "a$bc".
        strParams = a0.strtbvset(theTableNumber).Replace("$", "") : strParams = strParams.Replace(vbNullChar, "$")
        strhtm = strhtm & "&pm=" & HttpUtility.UrlEncode(strParams)

        wbr.Navigate(strhtm)
    End Sub
    ''' <summary>
    ''' Same steps as wrtCode4theTable, but it uses the data step lists, writes into the shared
    ''' datastep folder without clearing it, passes False where the table version passes True, and
    ''' navigates wbd.
    ''' </summary>
    Public Sub wrtCode4theDtmgNumber(ByVal theDtmgNumber As Integer)
        Dim strtbdetails As String() = Split(a0.strtdtitle(theDtmgNumber), vbNullChar)
        Dim fname As String = strtbdetails(0), filename As String = strtbdetails(1), theTableIdx As String = strtbdetails(2)
        Dim strtbsetting As String = a0.strtdvset(theDtmgNumber)
        Dim Rversion As String = Mid(a0.RdefaultVersion, 2, 3)
        If UBound(strtbdetails) > 4 Then
            If Trim(strtbdetails(5)) > "" Then
                Rversion = strtbdetails(5)
            End If
        End If

        On Error Resume Next
        Dim strproj As String = a0.wkpath & "\datastep\" & filename & ".R"
        all_Rfunction.wrtRDataSteps("datastep", strproj, False, False, False, Rversion)

        Dim strhtm As String = a0.wb3w & "?p=wrtRdtmg&sr=EN&dd=" & ssid
        strhtm = strhtm & "&idx=" & theTableIdx & "&tbn=" & theDtmgNumber
        strhtm = strhtm & "&fnm=" & HttpUtility.UrlEncode(filename)
        Dim strParams As String = a0.strtdvset(theDtmgNumber).Replace("$", "") : strParams = strParams.Replace(vbNullChar, "$")
        strhtm = strhtm & "&pm=" & HttpUtility.UrlEncode(strParams)

        wbd.Navigate(strhtm)
    End Sub
    Public Sub writeProjectHTML()
        On Error Resume Next
        Dim strsubDr As String = a0.wkpath & "\" & a0.projname & "_website"
        ' The website folder is deleted with its contents and recreated, so every file from before
        ' is dropped.
        If Directory.Exists(strsubDr) Then Directory.Delete(strsubDr, True)
        If Not Directory.Exists(strsubDr) Then Directory.CreateDirectory(strsubDr)

        Dim fileIndex As String = a0.wkpath & "\" & a0.projname & "_website\index.html"
        ' The index page starts from the HTML currently loaded in projHTML, and its xx...xx
        ' placeholders are filled in from the project settings.
        Dim strIndexhtml As String = all_Rfunction.projHTML.DocumentText.ToString
        ' The title is set only if the template contains an empty title tag written exactly this
        ' way.
        strIndexhtml = Replace(strIndexhtml, "<title></title>", "<title>" & a0.projname & "</title>")
        strIndexhtml = Replace(strIndexhtml, "xxPROJNAMExx", a0.projname)
        strIndexhtml = Replace(strIndexhtml, "xxPROJDESPxx", a0.projdesp)
        strIndexhtml = Replace(strIndexhtml, "xxPROJSSDNAMExx", a0.ssdname)
        strIndexhtml = Replace(strIndexhtml, "xxPROJSSDPATHxx", a0.ssdpath)

        Dim strIndexStream As New StreamWriter(fileIndex, False, System.Text.Encoding.GetEncoding(rencode))
        strIndexStream.WriteLine(strIndexhtml)
        strIndexStream.Close()

        Dim fname As String = a0.wkpath & "\" & a0.projname & "_website\" & a0.projname & ".htm"
        Dim htmlstream As New StreamWriter(fname, False, System.Text.Encoding.GetEncoding(rencode))
        ' The project name is used as the heading when the description is blank.
        Dim str0 As String = a0.projdesp : If str0.Trim = "" Then str0 = a0.projname
        Dim strSSD As String = a0.ssdpath & "\" & a0.ssdname & ".Rdata"
        Dim strbyHTML As String = a0.username
        ' The "By" row shows "name (email)", or only the email when no user name is set.
        If strbyHTML > "" Then
            strbyHTML = strbyHTML & " (" & a0.useremail & ")"
        Else
            strbyHTML = a0.useremail
        End If
        htmlstream.WriteLine("<!DOCTYPE html><HTML><head><meta http-equiv=Content-Type content=" & Chr(34) & "text/html; charset=gb2312" & Chr(34) & "></head><BODY>")
        htmlstream.WriteLine("<font size=+1>" & str0 & "</font>")
        htmlstream.WriteLine("<table width=99%>")
        htmlstream.WriteLine("<tr><td align=" & Chr(34) & "left" & Chr(34) & ">Data: </td><td>" & strSSD & "</td></tr>")
        htmlstream.WriteLine("<tr><td align=" & Chr(34) & "left" & Chr(34) & ">By: </td><td>" & strbyHTML & "</td></tr>")
        htmlstream.WriteLine("<tr><td align=" & Chr(34) & "left" & Chr(34) & ">Date: </td><td>" & Format(Now, "yyyy-MM-dd") & "</td></tr>")
        htmlstream.WriteLine("<tr><td align=" & Chr(34) & "left" & Chr(34) & ">Software: </td><td>RenvaVex http://www.statsuite.example </td></tr>")
        htmlstream.WriteLine("<tr><td align=" & Chr(34) & "left" & Chr(34) & ">  </td><td>R (https://www.r-project.org/about.html)</td></tr>")
        htmlstream.WriteLine("</table></body></html>")
        htmlstream.Close()
    End Sub

    Public Sub viewProjectHTM()
        Dim projWebsiteFname As String = a0.wkpath & "\" & a0.projname & "_website\index.html"
        Dim projIni As String = a0.wkpath & "\" & a0.projname & ".ini"
        ' The site is rebuilt when index.html is older than the project .ini, and for a missing
        ' index GetLastWriteTime returns a fixed early time, so a missing site is also rebuilt.
        If File.GetLastWriteTime(projWebsiteFname) < File.GetLastWriteTime(projIni) Then
            writeProjectHTML()
            writeMenuHTML()
        End If
        ' Process.Start opens the page with the program associated with .html files.
        If File.Exists(projWebsiteFname) Then Process.Start(projWebsiteFname)
    End Sub

    Public Sub updateProjectHTM()
        writeProjectHTML()
        writeMenuHTML()
        Dim projWebsiteFname As String = a0.wkpath & "\" & a0.projname & "_website\index.html"
        If File.Exists(projWebsiteFname) Then Process.Start(projWebsiteFname)
    End Sub

    Public Sub zipWebsite()
        On Error Resume Next
        Dim zipfname As String = a0.myPath0 & "\zip.exe"
        ' A missing zip.exe is only reported in txtview, and the steps after it still run under On
        ' Error Resume Next.
        If Not File.Exists(zipfname) Then
            txtview.Text = "zip.exe not found!"
        End If
        Dim psi As New ProcessStartInfo
        psi.FileName = zipfname
        ' -r zips the website folder (the working directory ".") recursively into a .zip next to
        ' it in wkpath.
        psi.Arguments = " -r """ & a0.wkpath & "/" & a0.projname & "_website.zip"" ."
        psi.WorkingDirectory = a0.wkpath & "\" & a0.projname & "_website"
        Dim proc As Process = Process.Start(psi)
        ' The method waits for zip to finish so the existence check below sees the finished
        ' archive.
        proc.WaitForExit()
        proc.Close()
        If File.Exists(a0.wkpath & "\" & a0.projname & "_website.zip") Then
            Dim str0 As String = a0.wkpath & "\" & a0.projname & "_website.zip created！"
            ' Upload is offered only when nprojhost is above 0, and the archive size in bytes goes
            ' into the encoded zz parameter.
            If a0.nprojhost > 0 Then
                Dim str As MsgBoxResult = MsgBox(str0 & vbCrLf & "Do you want to upload and publish it?", MsgBoxStyle.YesNo)
                Dim flen = My.Computer.FileSystem.GetFileInfo(a0.wkpath & "\" & a0.projname & "_website.zip").Length
                Dim strzz As String = allsubs.transEmailPassword(a0.empowerUcode & ">>" & a0.projname & ">>" & flen, 31)
                If str = MsgBoxResult.Yes Then
                    ' Process.Start opens the upload URL in the default browser.
                    Process.Start(a0.wb3w & "?p=uploadHtmlZip&zz=" & strzz)
                End If
            Else
                MsgBox(str0)
            End If
        End If
    End Sub
    Public Sub runCode()
        Dim i As Integer = curNode - 1
        ' Only table numbers above 0 run, which means curNode must be at least 2.
        If i > 0 Then runCode4theTable(i)
    End Sub
    Public Sub editCode()
        ' The first child node under the current node names the folder and script, and
        ' chkWrtRprofile runs for the R version read from that script before Rgui is launched with
        ' the script path.
        Dim theNodeName As Object = fname2name(trvw.Nodes(curNode).Nodes(0).Text.ToString.Trim)
        Dim theNodeFname As String = a0.wkpath & "\" & theNodeName & "\" & theNodeName & ".R"
        Dim theRversion As Object = RFname2RVersion(theNodeFname)
        chkWrtRprofile(theRversion)
        Shell(a0.msdpath & "\" & theRversion & "\bin\" & a0.osbitstr & "\Rgui.exe --args " & Chr(34) & theNodeFname & Chr(34), AppWinStyle.MinimizedFocus)
    End Sub
    Public Sub editCode2()
        ' Works like editCode, but it takes child curNodeChild of tree node 1 and uses the
        ' datastep folder.
        Dim theNodeName As Object = fname2name(trvw.Nodes(1).Nodes(curNodeChild).Text.ToString.Trim)
        Dim theNodeFname As String = a0.wkpath & "\datastep\" & theNodeName & ".R"
        Dim theRversion As Object = RFname2RVersion(theNodeFname)
        chkWrtRprofile(theRversion)
        Shell(a0.msdpath & "\" & theRversion & "\bin\" & a0.osbitstr & "\Rgui.exe --args " & Chr(34) & theNodeFname & Chr(34), AppWinStyle.MinimizedFocus)
    End Sub
    Public Sub runCode4theTable(ByVal theTableNumber As Integer)
        ' This runs before On Error Resume Next, so a missing tree node raises an error here.
        Dim theNodeName As Object = fname2name(trvw.Nodes(theTableNumber + 1).Nodes(0).Text.ToString.Trim)
        On Error Resume Next
        Dim strtbdetails As String() = Split(a0.strtbtitle(theTableNumber), vbNullChar)
        Dim tableidx As String = strtbdetails(2)

        ' The old output node (the second child) is removed so that only one output node is shown
        ' after the run.
        If trvw.Nodes(theTableNumber + 1).Nodes(0).NextNode IsNot Nothing Then
            trvw.Nodes(theTableNumber + 1).Nodes(0).NextNode.Remove()
        End If
        wb.Navigate("")
        trvw.SelectedNode = trvw.Nodes(theTableNumber + 1).Nodes(0)

        ' Every file starting with the node name is deleted except those with an R extension, so
        ' results from an earlier run cannot be taken for new ones.
        For Each fl In Directory.GetFiles(a0.wkpath & "\" & theNodeName, theNodeName & "*.*")
            If fname2extension(fl).ToString.ToUpper.Trim <> "R" Then
                File.Delete(fl)
            End If
        Next
        Dim theNodeFname As Object = a0.wkpath & "\" & theNodeName & "\" & theNodeName & ".R"

        Dim tn As Object = runRprogram(theNodeFname, True, "") : Dim t1 As Boolean = True
        ' Outputs are checked in the order htm, html, png, txt, and only the first one found
        ' becomes the second child and is selected.
        If File.Exists(a0.wkpath & "\" & theNodeName & "\" & theNodeName & ".htm") Then
            trvw.Nodes(theTableNumber + 1).Nodes.Add(theNodeName & ".htm")
            trvw.SelectedNode = trvw.Nodes(theTableNumber + 1).Nodes(1)
        ElseIf File.Exists(a0.wkpath & "\" & theNodeName & "\" & theNodeName & ".html") Then
            trvw.Nodes(theTableNumber + 1).Nodes.Add(theNodeName & ".html")
            trvw.SelectedNode = trvw.Nodes(theTableNumber + 1).Nodes(1)
        ElseIf File.Exists(a0.wkpath & "\" & theNodeName & "\" & theNodeName & ".png") Then
            trvw.Nodes(theTableNumber + 1).Nodes.Add(theNodeName & ".png")
            trvw.SelectedNode = trvw.Nodes(theTableNumber + 1).Nodes(1)
        ElseIf File.Exists(a0.wkpath & "\" & theNodeName & "\" & theNodeName & ".txt") Then
            trvw.Nodes(theTableNumber + 1).Nodes.Add(theNodeName & ".txt")
            trvw.SelectedNode = trvw.Nodes(theTableNumber + 1).Nodes(1)
        Else
            t1 = False
            If txtview.Visible Then
                txtview.Text = "Done! but there are errors in input setting, please revise it and run again!"
            End If
        End If

        ' Any output that is not .html is shown in view_webshow.
        If fname2extension(trvw.Nodes(theTableNumber + 1).Nodes(1).Text) <> "html" Then
            view_webshow.Show() : view_webshow.Focus()
            view_webshow.showOutputs(theNodeName, "", "")
        End If

        ' The table index is added to the colon-separated tabl list when the run returned 0 or
        ' output was found, and the ":" padding stops "1" matching "12": with tabl ":3:12" and
        ' index 1, ":1:" is not in ":3:12:", so ":1" is appended.
        If tn = 0 Or t1 = True Then
            If InStr(a0.tabl & ":", ":" & tableidx & ":", CompareMethod.Text) <= 0 Then
                a0.tabl = a0.tabl & ":" & tableidx
            End If
            a0.chkSSID()
        End If
    End Sub

#End Region

End Class
