Imports System.IO
Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tab-separated text is written under an .xls name, with one header row. The menu marker in
    ''' the projMENU template is then filled with a JavaScript array. Every file listed in the menu
    ''' is also copied into the website folder. Failures are skipped under On Error Resume Next, so
    ''' any file that cannot be written or copied is simply left out.
    ''' </summary>
    Sub writeMenuHTML()
        Dim varlstname, menuallstr, menutempstr, fhtmlname, dirstr, menuhtmlfile, fname, menutxt As String
        Dim varstr() As String
        Dim fgroupvar() As String
        Dim m1() As String
        Dim k1, k2 As Integer
        Dim writeto As StreamWriter
        dirstr = a0.wkpath & "\" & a0.projname & "_website\"
        On Error Resume Next
        varlstname = dirstr & a0.projname & "_variables.xls"

        writeto = New StreamWriter(varlstname, False, System.Text.Encoding.GetEncoding(rencode))
        writeto.WriteLine("Variable Name" & vbTab & "Code" & vbTab & "Label")
        ' Each vtxt entry, from 1 to nnv, holds fields separated by null characters. Field 0 is
        ' the name, 4 the label, and 1 is a count of codes. Fields 2 and 5 hold tab-separated
        ' codes and their labels, matched by position. Blank entries are skipped.
        For k1 = 1 To a0.nnv
            If a0.vtxt(k1).Trim > "" Then
                varstr = Split(a0.vtxt(k1), vbNullChar)
                writeto.WriteLine(varstr(0) & vbTab & vbTab & varstr(4))
                ' The string field is compared as a number. For example, field 2 "1<tab>2" and
                ' field 5 "male<tab>female" add the rows "<tab>1<tab>male" and "<tab>2<tab>female"
                ' below the variable row. The variable row itself leaves the Code column empty.
                If varstr(1) > 0 Then
                    fgroupvar = Split(varstr(2), vbTab)
                    m1 = Split(varstr(5), vbTab)
                    For k2 = 0 To UBound(fgroupvar)
                        writeto.WriteLine(vbTab & fgroupvar(k2) & vbTab & m1(k2))
                    Next k2
                End If
            End If
        Next k1
        writeto.Close()

        ' write menu.var
        menuallstr = "var projName=" & Chr(34) & jsStr(a0.projname) & Chr(34) & ";"
        ' jsStr escapes the name and description so that quotes, backslashes or line breaks cannot
        ' end the JavaScript string literal early.
        menuallstr = menuallstr & vbNewLine & "var projDesp = " & Chr(34) & jsStr(a0.projdesp) & Chr(34) & ";"
        ' The menu is an array of groups, and each group is [title, file, file, ...]. The Data
        ' group is left open so that the data files below can be appended to it. It is closed at
        ' the single "]" that follows.
        menuallstr = menuallstr & vbNewLine & "var menu=" & "[[" & Chr(34) & "Data" & Chr(34) & "," & Chr(34) & a0.projname & "_variables.xls" & Chr(34)
        ' The old _datadst.htm is deleted and R is asked to rebuild it. The file is listed only if
        ' it exists afterwards, so a failed R run simply leaves it out of the menu.
        createDataDstHTM()
        fname = a0.wkpath & "\" & a0.projname & "_datadst.htm"
        If File.Exists(fname) Then
            menuallstr = menuallstr & "," & Chr(34) & a0.projname & "_datadst.htm" & Chr(34)
            File.Copy(fname, dirstr & a0.projname & "_datadst.htm", True)
        End If
        fname = a0.wkpath & "\datastep\" & a0.projname & "_datastep.lst"
        If File.Exists(fname) Then
            menuallstr = menuallstr & "," & Chr(34) & a0.projname & "_datastep.lst" & Chr(34)
            File.Copy(fname, dirstr & a0.projname & "_datastep.lst", True)
        End If
        ' Each data step contributes every file in the datastep folder whose name starts with
        ' field 1 of its title.
        If a0.ndtmg > 0 Then
            For k1 = 1 To a0.ndtmg
                Dim tmptitle As String = Split(a0.strtdtitle(k1), vbNullChar)(1).Trim
                For Each fname In Directory.GetFiles(a0.wkpath & "\datastep", tmptitle & "*.*")
                    fhtmlname = fname2fname(fname)
                    Dim mext As Object
                    mext = "." & fname2extension(fhtmlname) & "."
                    ' The extension is wrapped in dots before the search, so only whole extensions
                    ' match. CompareMethod.Text also makes the match case-insensitive. For
                    ' example, "t1.Rdata" gives ".Rdata.", which is not in the list, while "t1.r"
                    ' gives ".r.", which matches ".R.".
                    If InStr(1, ".htm.txt.R.xls.lst.png.", mext, CompareMethod.Text) > 0 Then
                        File.Copy(fname, dirstr & fhtmlname, True)
                        menuallstr = menuallstr & "," & Chr(34) & fhtmlname & Chr(34)
                    End If
                Next
            Next k1
        End If
        menuallstr = menuallstr & "]"
        ' Field 0 of each table title becomes the group heading. Field 1 is both the folder name
        ' and the file-name prefix. A table whose folder does not exist adds no group.
        For k1 = 1 To a0.ntable
            Dim tmptitle() As String = Split(a0.strtbtitle(k1), vbNullChar)
            Dim tableGroup As String = tmptitle(1).Trim

            If Directory.Exists(a0.wkpath & "\" & tableGroup) Then
                menuhtmlfile = ""
                Dim addhtmlfirst As Integer = 0
                For Each fname In Directory.GetFiles(a0.wkpath & "\" & tableGroup, tableGroup & "*.*")
                    fhtmlname = fname2fname(fname)
                    Dim mext = "." & fname2extension(fname) & "."
                    ' The flag is set once any .html output exists. Below, it drops PNG entries
                    ' from this group's menu, although those files are still copied.
                    If mext = ".html." Then
                        addhtmlfirst = 1
                    End If
                    ' .html and .htm names are pushed to the front and all other names to the
                    ' back. For example, if the files come in the order t1.R, t1.htm, t1.png, the
                    ' list grows as "t1.R", then "t1.htm,t1.R", then "t1.htm,t1.R,t1.png".
                    If InStr(1, ".html.htm.txt.R.xls.lst.png.", mext, CompareMethod.Text) > 0 Then
                        If menuhtmlfile = "" Then
                            menuhtmlfile = fhtmlname
                        ElseIf mext = ".html." Or mext = ".htm." Then
                            menuhtmlfile = fhtmlname & "," & menuhtmlfile
                        Else
                            menuhtmlfile = menuhtmlfile & "," & fhtmlname
                        End If
                        File.Copy(fname, dirstr & fhtmlname, True)
                    End If
                Next
                ' A group is written only when at least one file matched, so the menu never holds
                ' a group with a title and no files.
                If menuhtmlfile > "" Then
                    menuallstr = menuallstr & "," & "[" & Chr(34) & tmptitle(0).Trim & Chr(34)
                    Dim fhtmlnamelst() As String = Split(menuhtmlfile, ",")
                    For k2 = 0 To UBound(fhtmlnamelst)
                        If addhtmlfirst = 1 Then
                            ' With the html flag set, the list "t1.html,t1.R,t1.png" gives the
                            ' entries "t1.html" and "t1.R" only.
                            If fname2extension(fhtmlnamelst(k2)).ToString.ToUpper <> "PNG" Then
                                menuallstr = menuallstr & "," & Chr(34) & fhtmlnamelst(k2) & Chr(34)
                            End If
                        Else
                            menuallstr = menuallstr & "," & Chr(34) & fhtmlnamelst(k2) & Chr(34)
                        End If
                    Next
                    menuallstr = menuallstr & "]"
                End If
            End If
        Next
        ' Each subfolder of the _wbtools folder becomes a group named after that folder. All of
        ' its files are considered with no prefix filter, in the same html-first order. PNG files
        ' are always kept here.
        If Directory.Exists(a0.wkpath & "\" & a0.projname & "_wbtools") Then
            Dim dirstr0 As String
            Dim mtitle As Object
            For Each dirstr0 In Directory.GetDirectories(a0.wkpath & "\" & a0.projname & "_wbtools")
                mtitle = fname2fname(dirstr0).Trim
                menuhtmlfile = ""
                For Each fname In Directory.GetFiles(dirstr0)
                    fhtmlname = fname2fname(fname)
                    Dim mext As Object
                    mext = "." & fname2extension(fname) & "."
                    If InStr(1, ".html.htm.txt.R.xls.lst.png.", mext, CompareMethod.Text) > 0 Then
                        If menuhtmlfile = "" Then
                            menuhtmlfile = fhtmlname
                        ElseIf mext = ".html." Or mext = ".htm." Then
                            menuhtmlfile = fhtmlname & "," & menuhtmlfile
                        Else
                            menuhtmlfile = menuhtmlfile & "," & fhtmlname
                        End If
                        File.Copy(fname, dirstr & fhtmlname, True)
                    End If
                Next
                If menuhtmlfile > "" Then
                    menuallstr = menuallstr & "," & "[" & Chr(34) & mtitle & Chr(34)
                    Dim fhtmlnamelst() As String = Split(menuhtmlfile, ",")
                    For k2 = 0 To UBound(fhtmlnamelst)
                        menuallstr = menuallstr & "," & Chr(34) & fhtmlnamelst(k2) & Chr(34)
                    Next
                    menuallstr = menuallstr & "]"
                End If
            Next
        End If
        ' This closes the outer array and the statement. A result could read var
        ' menu=[["Data","p_variables.xls"],["Table 1","t1.htm","t1.R"]];
        menuallstr = menuallstr & "];"
        menutxt = all_Rfunction.projMENU.DocumentText.ToString()
        ' The generated array replaces the //XXXXXX marker. If the template lacks that marker,
        ' _MENU.htm is written without a menu.
        menutxt = menutxt.Replace("//XXXXXX", menuallstr)
        menuhtmlfile = a0.wkpath & "\" & a0.projname & "_website\_MENU.htm"
        writeto = New StreamWriter(menuhtmlfile, False, System.Text.Encoding.GetEncoding(rencode))
        writeto.WriteLine(menutxt)
        writeto.Close()
    End Sub

    ''' <summary>
    ''' The old script and output are deleted first, so a _datadst.htm left by an earlier run cannot
    ''' pass the existence check in writeMenuHTML. The data steps are written with version "0". The
    ''' template text and a call are then appended.
    ''' </summary>
    Private Sub createDataDstHTM()
        Dim rfile, hfile, temprstr, temps1 As String
        rfile = a0.wkpath & "\" & a0.projname & "_datadst.R"
        hfile = a0.wkpath & "\" & a0.projname & "_datadst.htm"
        If File.Exists(rfile) Then File.Delete(rfile)
        If File.Exists(hfile) Then File.Delete(hfile)
        all_Rfunction.wrtRDataSteps("", rfile, False, True, False, "0")
        temps1 = "Data for Project " & a0.projname
        temprstr = ""
        ' tmp.dsp is built from three pairs: a blank with the work path, the title with a blank,
        ' and the date with the output path. Backslashes become forward slashes so that the paths
        ' read correctly inside R strings.
        temprstr = temprstr & vbNewLine & "tmp.dsp<-c(" & Chr(34) & " " & Chr(34) & "," & Chr(34) & a0.wkpath.Replace("\", "/") & Chr(34) & ")"
        temprstr = temprstr & vbNewLine & "tmp.dsp<-c(tmp.dsp," & Chr(34) & temps1 & Chr(34) & "," & Chr(34) & " " & Chr(34) & ")"
        temprstr = temprstr & vbNewLine & "tmp.dsp<-c(tmp.dsp," & Chr(34) & Format(Now, "yyyy-MM-dd") & Chr(34) & "," & Chr(34) & hfile.Replace("\", "/") & Chr(34) & ")"
        temprstr = temprstr & vbNewLine & "tmp.lbl<-vnamevlabel4html(EmpowerStatsR,vname,vlabel)"
        temprstr = temprstr & vbNewLine & "DATADSTHTM(EmpowerStatsR,tmp.dsp,tmp.lbl)"

        ' The file is opened for appending, so whatever wrtRDataSteps wrote to the file stays
        ' ahead of the template and the call.
        Dim writeto As New StreamWriter(rfile, True, System.Text.Encoding.GetEncoding(rencode))
        writeto.WriteLine(all_Rfunction.datadsthtm.Text)
        writeto.WriteLine(temprstr)
        writeto.Close()
        runRprogram(rfile, True, "")
    End Sub

    ''' <summary>
    ''' This runs the same steps as createDataDstHTM and writes to the same _datadst files. It
    ''' differs in building the labels with cbind and in showing the datastep listing afterwards, if
    ''' that file exists.
    ''' </summary>
    Private Sub createDatastepLST()
        If Not Directory.Exists(a0.wkpath & "\datastep") Then
            Directory.CreateDirectory(a0.wkpath & "\datastep")
        End If
        Dim rfile, hfile, lstfile, temprstr, temps1 As String
        rfile = a0.wkpath & "\" & a0.projname & "_datadst.R"
        hfile = a0.wkpath & "\" & a0.projname & "_datadst.htm"
        lstfile = a0.wkpath & "\datastep\" & a0.projname & "_datastep.lst"
        If File.Exists(rfile) Then File.Delete(rfile)
        If File.Exists(hfile) Then File.Delete(hfile)
        all_Rfunction.wrtRDataSteps("", rfile, False, True, False, "0")
        temps1 = "Data for Project " & a0.projname
        temprstr = ""
        temprstr = temprstr & vbNewLine & "tmp.dsp<-c(" & Chr(34) & " " & Chr(34) & "," & Chr(34) & a0.wkpath.Replace("\", "/") & Chr(34) & ")"
        temprstr = temprstr & vbNewLine & "tmp.dsp<-c(tmp.dsp," & Chr(34) & temps1 & Chr(34) & "," & Chr(34) & " " & Chr(34) & ")"
        temprstr = temprstr & vbNewLine & "tmp.dsp<-c(tmp.dsp," & Chr(34) & Format(Now, "yyyy-MM-dd") & Chr(34) & "," & Chr(34) & hfile.Replace("\", "/") & Chr(34) & ")"
        temprstr = temprstr & vbNewLine & "tmp.lbl<-cbind(vname,vlabel)"
        temprstr = temprstr & vbNewLine & "DATADSTHTM(EmpowerStatsR,tmp.dsp,tmp.lbl)"

        Dim writeto As New StreamWriter(rfile, True, System.Text.Encoding.GetEncoding(rencode))
        writeto.WriteLine(all_Rfunction.datadsthtm.Text)
        writeto.WriteLine(temprstr)
        writeto.Close()
        runRprogram(rfile, True, "")
        If File.Exists(lstfile) Then viewtxtfile(lstfile)
    End Sub

    ''' <summary>
    ''' This shows whatever _datadst.htm already exists without rebuilding it. updateDataDstHTM
    ''' rebuilds it first.
    ''' </summary>
    Private Sub viewDataDstHTM()
        webshow.Show()
        webshow.WebBrowser1.Navigate(a0.wkpath & "\" & a0.projname & "_datadst.htm")
    End Sub

    Private Sub updateDataDstHTM()
        createDataDstHTM()
        webshow.Show()
        webshow.WebBrowser1.Navigate(a0.wkpath & "\" & a0.projname & "_datadst.htm")
    End Sub

    ''' <summary>
    ''' Prompting happens only when a project is open and its settings have changed. Yes saves, No
    ''' continues without saving, and Cancel stops the new-project form from opening. openproject
    ''' and exitproject follow the same pattern.
    ''' </summary>
    Sub newproject() Handles project_new.Click
        Dim bb As MsgBoxResult
        If openBlank = False Then
            If iniChanged() Then
                bb = MsgBox("Do you want to save current project?", MsgBoxStyle.YesNoCancel, "New project")
                If bb = vbYes Then saveProject1(False)
                If bb = MsgBoxResult.Cancel Then Exit Sub
            End If
        End If
        a1_newproject.Show()
        a1_newproject.Focus()
    End Sub

    Sub openproject() Handles project_open.Click
        Dim bb As MsgBoxResult
        If openBlank = False Then
            If iniChanged() Then
                bb = MsgBox("Do you want to save current project?", MsgBoxStyle.YesNoCancel, "Open new project")
                If bb = vbYes Then saveProject1(False)
                If bb = MsgBoxResult.Cancel Then Exit Sub
            End If
        End If
        a1_openproject.Show()
        a1_openproject.Focus()
        a1_openproject.formload(0)
    End Sub

    Sub importini() Handles project_importINI.Click
        varvw.openderivedvars()
    End Sub

    ''' <summary>
    ''' An empty file name means the dialog was cancelled, so nothing is read.
    ''' </summary>
    Sub importvlbl()
        Dim dirstr, projfilter As String
        OpenFileDialog1.FileName = ""
        projfilter = "Tab delimited text file(*.csv,*.txt,*.xls,*.xlsx)|*.xls;*.xlsx;*.csv;*.txt"
        OpenFileDialog1.Filter = projfilter
        OpenFileDialog1.ShowDialog()
        dirstr = OpenFileDialog1.FileName.ToString
        If dirstr <> "" Then
            readvlbl(dirstr)
        End If
    End Sub

    ''' <summary>
    ''' The saving routine receives True only when the settings changed. writemsd runs after every
    ''' save.
    ''' </summary>
    Sub saveproject() Handles project_save.Click
        If iniChanged() Then
            saveProject1(True)
        Else
            saveProject1(False)
        End If

        a1_openproject.writemsd()
    End Sub

    Sub exitproject() Handles project_exit.Click
        Dim bb As MsgBoxResult
        If openBlank = False Then
            If iniChanged() Then
                bb = MsgBox("Do you want to save current project?", MsgBoxStyle.YesNoCancel, "Logout Empower(R)")
                If bb = vbYes Then saveProject1(False)
                If bb = MsgBoxResult.Cancel Then Exit Sub
            End If
        End If

        ' The session id is encoded with the same transEmailPassword call used elsewhere. The tabl
        ' list of tables recorded by runCode4theTable is appended unencoded.
        Dim s As String = a0.wb3w & "?p=logout&dd=" & transEmailPassword(ssid, 31) & "&tbl=" & a0.tabl
        a0.wblogin.Navigate(s)


    End Sub

    ''' <summary>
    ''' All items are disabled first, and then some are re-enabled. Type 1 or more enables 0, 1, 3,
    ''' 11 and 12, plus 2 only for type 2. Type 0 enables 4 to 7, 11 and 12. A negative type enables
    ''' none of these. Items 8 and 13 stay disabled in this handler.
    ''' </summary>
    Private Sub menuVariable_dropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuVariable.DropDownOpening
        Dim k1 As Integer
        For k1 = 0 To menuVariable.DropDownItems.Count - 1
            menuVariable.DropDownItems.Item(k1).Enabled = False
        Next k1
        Dim msuvar As Integer = varvw.getVtypeShown()
        If msuvar >= 1 Then
            menuVariable.DropDownItems.Item(0).Enabled = True
            menuVariable.DropDownItems.Item(1).Enabled = True
            If msuvar = 2 Then
                menuVariable.DropDownItems.Item(2).Enabled = True
            End If
            menuVariable.DropDownItems.Item(3).Enabled = True
            menuVariable.DropDownItems.Item(11).Enabled = True
            menuVariable.DropDownItems.Item(12).Enabled = True
        ElseIf msuvar = 0 Then
            menuVariable.DropDownItems.Item(4).Enabled = True
            menuVariable.DropDownItems.Item(5).Enabled = True
            menuVariable.DropDownItems.Item(6).Enabled = True
            menuVariable.DropDownItems.Item(7).Enabled = True
            menuVariable.DropDownItems.Item(11).Enabled = True
            menuVariable.DropDownItems.Item(12).Enabled = True
        End If
        ' Items 9 and 10 are enabled only when exactly one variable is selected.
        If varvw.SelectedItems.Count() = 1 Then
            For k1 = 9 To 10
                menuVariable.DropDownItems.Item(k1).Enabled = True
            Next
        End If
        If varvw.nhideRows > 0 Then
            menuVariable.DropDownItems.Item(14).Enabled = True
        Else
            menuVariable.DropDownItems.Item(14).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Unlike newproject, this saves changed settings without asking.
    ''' </summary>
    Sub updateData()
        If iniChanged() Then
            saveProject1(False)
        End If
        a1_newproject.Show()
        a1_newproject.Focus()
        a1_newproject.updatedataonly()
    End Sub

    Sub openR()
        Dim rnouiname, tempstr As String
        chkWrtRprofile(a0.RdefaultVersion)

        wrtMyCode()
        rnouiname = a0.wkpath & "\mycode" & "\mycode.R"

        ' The Rgui path comes from swapping the Rterm.exe part of sasexename. Shell returns at
        ' once, with mycode.R passed as an argument.
        tempstr = a0.sasexename.Replace("\Rterm.exe", "\Rgui.exe") & " --args " & Chr(34) & rnouiname & Chr(34)
        Shell(tempstr, AppWinStyle.MinimizedFocus)


    End Sub

#Region "WebBrowser"
    ''' <summary>
    ''' The size is read and the bitmap disposed before the page is written, so the image file is
    ''' not held open. Width and height are each the larger of 90% of the browser and the image
    ''' size, computed independently. A 1000x600 browser with an 800x700 image gives 900 by 700.
    ''' </summary>
    Private Sub showPNG2wb(ByVal pngname As String)
        Dim abitmap As New System.Drawing.Bitmap(pngname)
        Dim picX, picY As Integer
        picX = abitmap.Width
        picY = abitmap.Height
        abitmap.Dispose()
        Dim wbwidth As Double = Math.Max(Math.Floor(wb.Width * 0.9), picX)
        Dim wbheight As Double = Math.Max(Math.Floor(wb.Height * 0.9), picY)
        Dim nhtml As String
        nhtml = "<!DOCTYPE html><html><body>" _
                & "<img src=" & Chr(34) & pngname & Chr(34) & " style=" & Chr(34) _
                & "height: " & wbheight & "px; " _
                & "width: " & wbwidth & "px" & Chr(34) & ">" _
                & "</body></html>"
        ' OpenNew(True) replaces the current document instead of adding to it.
        wb.Document.OpenNew(True)
        wb.Document.Write(nhtml)
    End Sub
#End Region

    ''' <summary>
    ''' This handles the page requested by wrtCode4theTable. The response is split on
    ''' "##&lt;-&gt;##": field 1 is the table id, 2 the table number and 3 the table folder name.
    ''' </summary>
    Private Sub wbr_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wbr.DocumentCompleted
        Dim urlstr As String = wbr.Url.ToString()
        If InStr(urlstr, "p=wrtRcode", CompareMethod.Text) > 0 Then
            Dim msg, msg0() As String
            msg = wbr.DocumentText.ToString()
            msg0 = Split(msg, "##<->##")
            ' Fewer than five parts counts as an error. A URL longer than 2083 characters gets the
            ' reduce-variables message. Otherwise the page title is shown; for example,
            ' "<title>Error</title>" yields "Error, please try again!".
            If UBound(msg0) < 4 Then
                On Error Resume Next
                Dim mstr As String = ""
                Dim lenurl As Integer = Len(urlstr)
                If lenurl > 2083 Then
                    mstr = "Please reduce the number of variables and try again!"
                Else
                    mstr = Split(Split(msg0(0), "title>")(1), "<")(0) & ", please try again!"
                End If

                MsgBox(mstr, MsgBoxStyle.OkOnly)
            Else
                If IsNumeric(msg0(1)) = False Then Exit Sub
                Dim tableid As String
                tableid = msg0(1)
                Dim fname0(), fname1(), fname2() As String
                Dim fname3, checkstr As String
                checkstr = "###R code###"
                ' The R code lies between the first two "###R code###" markers. With fewer than
                ' two markers, nothing is written or added.
                fname0 = Split(msg, checkstr)
                If UBound(fname0) < 2 Then Exit Sub

                checkstr = "###Write File###"
                fname1 = Split(msg, checkstr)
                Dim writeto As StreamWriter
                ' Each section between "###Write File###" markers must read
                ' "name###FNAME###content". Its content is written to that name in the table
                ' folder. Sections with any other number of ###FNAME### markers are skipped, as
                ' are paths that resolve outside wkpath.
                If UBound(fname1) > 1 Then
                    For k1 = 1 To UBound(fname1) - 1
                        checkstr = "###FNAME###"
                        fname2 = Split(fname1(k1), checkstr)
                        If UBound(fname2) = 1 Then
                            fname3 = a0.wkpath & "\" & Trim(msg0(3)) & "\" & Trim(fname2(0))
                            If isInsideFolder(a0.wkpath, fname3) Then
                                writeto = New StreamWriter(fname3, False, System.Text.Encoding.GetEncoding(rencode))
                                writeto.WriteLine(Trim(fname2(1)))
                                writeto.Close()
                            End If
                        End If
                    Next k1
                End If
                Dim tmpstr As String
                Dim rPackage() As String
                Dim Rpackagelist As String = ""
                tmpstr = ""
                ' Package names sit between the first two "##R package##" markers, separated by
                ' spaces. Each becomes a library() line, and empty names from repeated spaces are
                ' skipped.
                rPackage = Split(msg, "##R package##")
                msg = ""
                If UBound(rPackage) > 1 Then tmpstr = Trim(rPackage(1))
                If tmpstr > "" Then
                    rPackage = Split(tmpstr, " ")
                    For k1 = 0 To UBound(rPackage)
                        If Trim(rPackage(k1)) > "" Then
                            Rpackagelist = Rpackagelist & vbNewLine & "library(" & rPackage(k1) & ",lib.loc=R.LibLocation)"
                        End If
                    Next
                End If
                ' Line feeds in the returned code become CRLF so that the appended code matches
                ' Windows line endings.
                Rpackagelist = Rpackagelist & vbNewLine & fname0(1).Replace(vbLf, vbNewLine)

                ' The script must already exist, since wrtCode4theTable creates it through
                ' wrtRDataSteps. Appending keeps the data steps ahead of the library lines and the
                ' code.
                tmpstr = a0.wkpath & "\" & Trim(msg0(3)) & "\" & msg0(3) & ".R"
                If Not isInsideFolder(a0.wkpath, tmpstr) Then Exit Sub
                If Not File.Exists(tmpstr) Then Exit Sub
                Dim writeR As StreamWriter
                writeR = New StreamWriter(tmpstr, True, System.Text.Encoding.GetEncoding(rencode))
                writeR.WriteLine(Rpackagelist)
                writeR.Close()

                Dim fname_lst As Object
                fname_lst = fname2name(tmpstr)
                If Not IsNumeric(msg0(2)) Then Exit Sub
                Dim sleafnode As Integer
                sleafnode = msg0(2)
                ' Table N sits at tree node N + 1. wrtCode4theTable cleared that node's children,
                ' so the script becomes child 0. When RwrtNrun is 1, runCode then runs the table
                ' at curNode.
                trvw.Nodes(sleafnode + 1).Nodes.Add(fname_lst & ".R")
                trvw.Nodes(sleafnode + 1).Expand()
                trvw.SelectedNode = trvw.Nodes(sleafnode + 1).Nodes(0)
                If a0.RwrtNrun = 1 Then
                    runCode()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backslashes are doubled first, so that the backslashes added for quotes are not doubled
    ''' again. For example, a"b\c becomes a\"b\\c. A Nothing input returns an empty string.
    ''' </summary>
    Private Function jsStr(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace("\", "\\").Replace(Chr(34), "\" & Chr(34)).Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Private Function isInsideFolder(ByVal basePath As String, ByVal targetPath As String) As Boolean
        Try
            Dim baseDir As String = If(String.IsNullOrEmpty(basePath), Directory.GetCurrentDirectory(), basePath)
            ' The base gets exactly one trailing separator, so "C:\work2\x" does not count as
            ' inside "C:\work". An empty base falls back to the current directory.
            Dim baseFull As String = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim targetFull As String = Path.GetFullPath(targetPath)
            Return targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch
            ' Paths that GetFullPath rejects, such as those with invalid characters, count as
            ' outside the folder.
            Return False
        End Try
    End Function

End Class
