' Lets the user choose a data file, a working directory and a project name, then turns the data
' into a project .dst file and opens it in MainFrame. Opening goes from btnopen_Click through
' getData2dst: getssdFormat sets ssdformat and may convert the file, createDSTprogram writes an R
' script, MainFrame.runRprogram runs it, and openProject loads the result. Settings pass to the
' rest of the program through the shared a0 fields. updatedata switches between creating a new
' project and replacing the source data of the current one, which locks the name, description and
' path boxes.
Partial Public Class a1_newproject
    ''' <summary>
    ''' Counts up from 1 and returns the first "PROJ" &amp; N that matches no name taken with
    ''' fname2name from a0.oldproject(1 To a0.noldproject), ignoring case. If the derived names are
    ''' proj1 and PROJ2 the result is PROJ3; if only PROJ2 is taken the result is PROJ1.
    ''' </summary>
    Public Function getProjName()
        Dim maxProjNumber As Integer = 1
        Dim duplicate As Boolean = True
        Do While duplicate
            duplicate = False
            For inum As Integer = 1 To a0.noldproject
                If StrComp("PROJ" & maxProjNumber, fname2name(a0.oldproject(inum)), CompareMethod.Text) = 0 Then
                    duplicate = True
                    Exit For
                End If
            Next
            If duplicate = False Then Exit Do
            maxProjNumber = maxProjNumber + 1
        Loop
        getProjName = "PROJ" & maxProjNumber
    End Function
    ''' <summary>
    ''' Puts the form in create mode. It resets updatedata and the project name, so updatedataonly
    ''' has to run after Load for its settings to last.
    ''' </summary>
    Private Sub a1_newproject_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblRrun.Visible = False
        txtprojname.Text = getProjName()
        btntxtformat.Enabled = False
        btncreate.Enabled = True
        btnbrowsedata.Enabled = True
        lblprojdesp.Enabled = True
        txtprojdesp.Enabled = True
        lblprojname.Enabled = True
        txtprojname.Enabled = True
        btnbrowsewkpath.Enabled = True
        txtwkpath.Enabled = True
        lblwkpath.Enabled = True
        updatedata = False
    End Sub
    ''' <summary>
    ''' Switches the form to update mode: the project fields show the current a0 values and are
    ''' locked, so only the data file can change.
    ''' </summary>
    Public Sub updatedataonly()
        txtprojname.Text = a0.projname
        txtprojdesp.Text = a0.projdesp
        txtwkpath.Text = a0.wkpath
        lblprojdesp.Enabled = False
        txtprojdesp.Enabled = False
        lblprojname.Enabled = False
        txtprojname.Enabled = False
        btnbrowsewkpath.Enabled = False
        txtwkpath.Enabled = False
        lblwkpath.Enabled = False
        Me.Text = "Update source data"
        updatedata = True
    End Sub
    Private Sub txtprojname_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtprojname.LostFocus
        ' Puts the cursor at the end of the reworked name, so the box shows its end rather than
        ' its start.
        txtprojname.Text = str2ssdname(txtprojname.Text.Trim, "P")
        txtprojname.Select(txtprojname.Text.Length, 0)
    End Sub
    Private Sub btnbrowsewkpath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbrowsewkpath.Click
        Dim thefile() As String
        Dim temp As String
        ' The dialog result is not checked; if the user cancels, SelectedPath keeps its earlier
        ' value, which may be empty.
        FolderBrowserDialog1.ShowDialog()
        temp = FolderBrowserDialog1.SelectedPath.ToString
        '------check for weird name:'-------------
        If temp > "" Then
            If Not IsValidString(temp, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789.:\/_-") Then
                MsgBox("Invalid data file path: " & temp)
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        txtwkpath.Text = temp
        txtwkpath.Select(txtwkpath.Text.Length, 0)
        ' The list is rebuilt from scratch and grouped by extension in the order below, so the
        ' first entry is the first .epd file if the folder has one.
        txtssdname.Items.Clear()
        '------EPD file----------------------
        thefile = IO.Directory.GetFiles(temp, "*.epd")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '-----R data file-------------------
        thefile = IO.Directory.GetFiles(temp, "*.Rdata")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '------xls file----------------------
        thefile = IO.Directory.GetFiles(temp, "*.xls*")
        ' The pattern *.xls* returns both .xls and .xlsx files, once each.
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '------csv file----------------------
        thefile = IO.Directory.GetFiles(temp, "*.csv")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '------txt file-----------------------
        thefile = IO.Directory.GetFiles(temp, "*.txt")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '------dat file-----------------------
        thefile = IO.Directory.GetFiles(temp, "*.dat")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '------SPSS file----------------------
        thefile = IO.Directory.GetFiles(temp, "*.sav")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '------SAS sas7bdat file-----------------------
        thefile = IO.Directory.GetFiles(temp, "*.sas7bdat")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        '------SAS xpt file-----------------------
        thefile = IO.Directory.GetFiles(temp, "*.xpt")
        For Each filename As String In thefile
            txtssdname.Items.Add(filename)
        Next
        ' Fills the data box only when it is empty, so a file the user already chose is kept.
        If txtssdname.Items.Count > 0 And txtssdname.Text.Trim = "" Then txtssdname.Text = txtssdname.Items(0).ToString
    End Sub
    Sub getData2dst()
        Dim dstfile2105 As String
        '----------------------------------------
        getssdFormat(txtssdname.Text.Trim)
        If ssdformat = "" Then  ' cancel
            Exit Sub
        End If
        a0.ssdname = str2ssdname(fname2name(Me.txtssdname.Text.Trim), "D")
        a0.dstname = a0.ssdname & ".dst"
        ' Shared with createDSTprogram, which writes the script under this name, and with the log
        ' lookup below.
        dstprogramfname = a0.ssdname & "_dst.R"
        a0.wkpath = txtwkpath.Text.Trim
        a0.projname = txtprojname.Text.Trim
        a0.projdesp = txtprojdesp.Text.Trim

        a0.ssdpath = fname2path(Me.txtssdname.Text.Trim)
        dstfile2105 = a0.wkpath & "\" & a0.dstname
        ' Removes any old .dst, so the existence checks below show only what this R run produced.
        IO.File.Delete(dstfile2105)
        If createDSTprogram() Then
            lblRrun.Visible = True
            Me.Refresh()
            Dim rrunResult As Integer = MainFrame.runRprogram(a0.wkpath & "\" & dstprogramfname, True, "")
            ' The script is deleted only on success; if it fails the script stays so it can be
            ' shown when no log exists.
            If IO.File.Exists(a0.wkpath & "\" & a0.dstname) Then IO.File.Delete(a0.wkpath & "\" & dstprogramfname)
        End If
        lblRrun.Visible = False
        Me.Refresh()
        If IO.File.Exists(a0.wkpath & "\" & a0.dstname) Then
            openProject()
        Else
            '-----view log file---------------------------------------
            Dim logfile As String = ""
            ' The log is looked for next to the script, under the script's name with a .log
            ' extension.
            Dim tmpname As String = a0.wkpath & "\" & fname2name(dstprogramfname) & ".log"
            Dim filestream2 As IO.TextReader
            If IO.File.Exists(tmpname) Then
                filestream2 = New System.IO.StreamReader(tmpname, System.Text.Encoding.GetEncoding(rencode))
                logfile = filestream2.ReadToEnd
                filestream2.Close()
            Else
                filestream2 = New System.IO.StreamReader(a0.wkpath & "\" & dstprogramfname, System.Text.Encoding.GetEncoding(rencode))
                logfile = filestream2.ReadToEnd
                filestream2.Close()
            End If
            view_text.Show()
            view_text.Focus()
            ' R writes bare line feeds; they become CR/LF so the text box breaks the lines.
            view_text.txt.Text = logfile.Replace(vbLf, vbCrLf)
        End If
    End Sub
    Private Sub btnopen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnopen.Click
        removeCRLF(txtprojdesp)
        Dim dstfile2105 As String
        '------------------------------------------------
        If Not IO.File.Exists(txtssdname.Text.Trim) Then
            MsgBox("Data file not exist!")
            txtssdname.Text = ""
            Exit Sub
        ElseIf IO.Directory.Exists(txtwkpath.Text.Trim) Then
            a0.wkpath = txtwkpath.Text.Trim
        Else
            MsgBox("Working directory not exist!")
            txtwkpath.Text = ""
            Exit Sub
        End If
        dstfile2105 = txtwkpath.Text.Trim & "\" & str2ssdname(fname2name(txtssdname.Text.Trim), "D") & ".dst"
        ' In update mode an existing .dst is always rebuilt, with no question asked.
        If IO.File.Exists(dstfile2105) And Not updatedata Then
            ' Answering No keeps the old .dst and opens it with the same a0 settings getData2dst
            ' would have set, skipping the R run.
            If MsgBox(dstfile2105 & " exist, do you want to overwrite it?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                '-------open project directly------------
                a0.ssdname = str2ssdname(fname2name(Me.txtssdname.Text.Trim), "D")
                a0.dstname = a0.ssdname & ".dst"
                a0.wkpath = txtwkpath.Text.Trim
                a0.projname = txtprojname.Text.Trim
                a0.projdesp = txtprojdesp.Text.Trim

                a0.ssdpath = fname2path(Me.txtssdname.Text.Trim)
                openProject()
                Exit Sub
            End If
        End If
        TopMost = False
        getData2dst()
    End Sub
    ''' <summary>
    ''' Set in getData2dst before createDSTprogram reads it.
    ''' </summary>
    Dim dstprogramfname As String
    Public Function createDSTprogram()
        ' A failing step is skipped and the function still returns True. getData2dst decides
        ' success by whether the .dst file appears.
        On Error Resume Next
        If a0.ssdpath = "" Then a0.ssdpath = a0.wkpath
        ' R string literals need forward slashes, so Windows paths are quoted and converted here
        ' and below.
        Dim tmpssdpath As String = """" & Replace(a0.ssdpath, "\", "/") & """"
        Dim sh2 As String = """" & a0.ssdname & ".Rdata" & """"

        Dim RDstfile As New System.IO.StreamWriter(a0.wkpath & "\" & dstprogramfname, False, System.Text.Encoding.GetEncoding(rencode))
        '-----new update to support multiple R versions---------
        Dim rversionused As String = Mid(a0.RdefaultVersion, 2, 3)
        Dim R_LibLocation As String = a0.myPath & "/" & "R" & rversionused & "/library"
        Dim RversionString As String = "R.Version4RUN<-" & rversionused & "; #doBy R.oo#;"
        RDstfile.WriteLine(RversionString)
        RDstfile.WriteLine("R.LibLocation <- """ & R_LibLocation & """")

        RDstfile.WriteLine("#***************** Regarding ALL Following R Functions ********************")
        RDstfile.WriteLine("#***** COPYRIGHT (c) 2010 GALBEFEN Solutions, ALL RIGHT RESERVED ***************")
        RDstfile.WriteLine("#**************************************************************************")

        RDstfile.WriteLine("library(doBy,lib.loc=R.LibLocation)")
        RDstfile.WriteLine("library(R.oo,lib.loc=R.LibLocation)")
        RDstfile.WriteLine("library(foreign,lib.loc=R.LibLocation)")
        RDstfile.WriteLine("library(Hmisc,lib.loc=R.LibLocation)")
        RDstfile.WriteLine("library(stringi,lib.loc=R.LibLocation)")
        ' R's working directory becomes the data file's folder, so the relative .Rdata names below
        ' resolve there and not in the project working directory.
        RDstfile.WriteLine("setwd(" & tmpssdpath & ")")
        If ssdformat = "RDATA" Then
            RDstfile.WriteLine("load(""" & Replace(a0.ssdname & ".Rdata", "\", "/") & """)")
            ' Binds the object that load put into the workspace to the name the later script
            ' blocks use.
            RDstfile.WriteLine("EmpowerStatsR<-get(ls())")
        Else
            RDstfile.WriteLine(all_Rfunction.readEPD.Text)
            RDstfile.WriteLine("inFile<-" & """" & Replace(txtssdname.Text.Trim, "\", "/") & """")
            RDstfile.WriteLine("EmpowerStatsR<-readEPD(inFile," & """" & ssdformat & """" & ")")
            ' Converted data is saved as <ssdname>.Rdata in the data folder, the same file the
            ' RDATA branch loads when that file is picked.
            RDstfile.WriteLine("save(EmpowerStatsR, file=" & sh2 & ")")
        End If
        RDstfile.WriteLine(all_Rfunction.datadst.Text)

        Dim DST_outfilewithpath As String = Replace(a0.wkpath & "\" & a0.dstname, "\", "/")

        Dim sh7 As Object = fname2fname(txtssdname.Text.ToString)
        Dim sh8 As String = Replace(a0.wkpath, "\", "/")

        RDstfile.WriteLine("outfile<-""" & DST_outfilewithpath & """")
        RDstfile.WriteLine("datatxt<-""" & sh7 & """")
        RDstfile.WriteLine("pathtxt<-""" & sh8 & """")
        RDstfile.WriteLine(all_Rfunction.createDST.Text)

        RDstfile.Close()
        createDSTprogram = True
        Exit Function
    End Function
    ''' <summary>
    ''' Empty means no usable format was found or the user declined a conversion; getData2dst stops
    ''' in that case.
    ''' </summary>
    Public ssdformat As String
    ''' <summary>
    ''' True once updatedataonly has run. It skips the overwrite prompt and, in openProject, keeps
    ''' the last-date controls and imports new variables.
    ''' </summary>
    Public updatedata As Boolean
    ''' <summary>
    ''' Opens only when a0.dstname is set and the file exists in a0.wkpath. If readdst fails the
    ''' form stays open so the user can try again.
    ''' </summary>
    Sub openProject()
        If a0.dstname <> "" Then
            If (IO.File.Exists(a0.wkpath & "\" & a0.dstname)) Then
                a0.a0_refresh(True)
                If a0.readdst(True) = True Then
                    If Not updatedata Then
                        MainFrame.lbllastdate.Hide()
                        MainFrame.txtlastdate.Hide()
                    End If
                    MainFrame.formload(1)
                    If updatedata Then
                        ' Update mode then reads <projname>.ini from the working directory and
                        ' adds its variables to the variable view.
                        MainFrame.varvw.importNewVariables(a0.wkpath & "\" & a0.projname & ".ini")
                    End If
                    Me.Close()
                End If
            End If
        End If
    End Sub
    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Me.Close()
        MainFrame.Focus()
    End Sub
    ''' <summary>
    ''' Returns False, with a message and focus on the path box, when the path is blank or not an
    ''' existing folder; a missing folder also clears the box.
    ''' </summary>
    Public Function chkWKpath()
        If txtwkpath.Text.ToString.Trim = "" Then
            MsgBox("Please select working directory!")
            txtwkpath.Focus()
            chkWKpath = False
            Exit Function
        End If

        If Not IO.Directory.Exists(txtwkpath.Text.ToString.Trim) Then
            MsgBox("Working directory not exist!")
            txtwkpath.Text = ""
            txtwkpath.Focus()
            chkWKpath = False
            Exit Function
        End If
        chkWKpath = True
    End Function
    ''' <summary>
    ''' Checks whether a file with an Excel extension is really plain delimited text. It reads the
    ''' first non-blank line, trimmed, and the line after it, then splits both on space, tab and
    ''' comma. If any delimiter gives the same count of more than one field on both lines, it
    ''' returns False. For "a,b,c" and "1,2,3" both splits end at index 2, so the result is False
    ''' and getssdFormat skips conversion.
    ''' </summary>
    Public Function chkxlsformat(ByVal theXLSfilename As String)
        Dim filestream As IO.TextReader
        Dim inputstring As String
        Dim tmpstring As String
        chkxlsformat = True
        '--------------read data file-------------------------------------
        filestream = New System.IO.StreamReader(theXLSfilename, System.Text.Encoding.GetEncoding(rencode))
        inputstring = Trim(filestream.ReadLine())
        Do While inputstring = "" And filestream.Peek <> -1
            inputstring = Trim(filestream.ReadLine())
        Loop
        tmpstring = ""
        If filestream.Peek() <> -1 Then tmpstring = filestream.ReadLine
        filestream.Close()
        '--------------check for consistent numbers of line1 and line2-----------
        Dim temp1 As String() = Split(inputstring, " ")
        Dim temp2 As String() = Split(tmpstring, " ")
        Dim temp1a As String() = Split(inputstring, vbTab)
        Dim temp2a As String() = Split(tmpstring, vbTab)
        Dim temp1b As String() = Split(inputstring, ",")
        Dim temp2b As String() = Split(tmpstring, ",")
        If UBound(temp1) = UBound(temp2) And UBound(temp1) > 0 Then chkxlsformat = False
        If UBound(temp1a) = UBound(temp2a) And UBound(temp1a) > 0 Then chkxlsformat = False
        If UBound(temp1b) = UBound(temp2b) And UBound(temp1b) > 0 Then chkxlsformat = False
    End Function
    '--------------SUB to create,open,delete-------------------------------------
    Private Sub btntxtformat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btntxtformat.Click
        If IO.File.Exists(txtssdname.Text.Trim) Then
            dlm2Data.Show()
            dlm2Data.Focus()
            dlm2Data.loadTxtFile(txtssdname.Text.Trim, 0)
        End If
    End Sub
    Private Sub btnbrowsedata_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbrowsedata.Click
        Dim oldFname As String = txtssdname.Text.Trim
        OpenFileDialog1.FileName = ""
        Dim tmpstr As String = "Text file(*.csv,*.txt,*.dat,*.xls,*.xlsx)|*.xls;*.xlsx;*.csv;*.dat;*.txt"
        tmpstr = tmpstr & "|SPSS data(*.sav)|*.sav|Empower data(*.epd)|*.epd|R data (*.Rdata)|*.Rdata"
        tmpstr = tmpstr & "|SAS dataset(*.sas7bdat,*.xpt)|*.sas7bdat;*.xpt"
        tmpstr = tmpstr & "|epidata (*.rec)|*.rec"
        tmpstr = tmpstr & "|All file (*.*)|*.*"
        OpenFileDialog1.Filter = tmpstr '-------2.05.08b-------------------
        OpenFileDialog1.ShowDialog()
        Dim tmpfname As String
        tmpfname = OpenFileDialog1.FileName.ToString
        ' FileName is cleared before the dialog, so an empty result means Cancel. Choosing the
        ' same file again changes nothing.
        If tmpfname = "" Or tmpfname = oldFname Then Exit Sub
        '------check for weird name:'-------------
        Dim tmpname As Object
        tmpname = fname2name(tmpfname)

        ' The whole path may hold only the listed characters, and the base name only letters,
        ' digits and underscores.
        If Not IsValidString(tmpfname, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789.:\/_-") Or Not IsValidString(tmpname, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789_") Then
            MsgBox("Invalid data file name: " & tmpfname)
            Exit Sub
        End If
        '------------------------------------
        txtssdname.Text = tmpfname
        If txtwkpath.Text.Trim = "" Then
            ' A blank working directory defaults to the data file's own folder.
            txtwkpath.Text = fname2path(txtssdname.Text)
        End If
        If StrComp(fname2extension(tmpfname), "Rdata", CompareMethod.Text) <> 0 And StrComp(fname2extension(tmpfname), "epd", CompareMethod.Text) <> 0 Then
            btntxtformat.Enabled = True
            btncreate.Enabled = False
        Else
            btntxtformat.Enabled = False
        End If
    End Sub
    Private Sub txtssdname_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtssdname.Click
        txtssdname.Select(txtssdname.Text.Length, 0)
    End Sub
    Private Sub txtwkpath_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtwkpath.Click
        txtwkpath.Select(txtwkpath.Text.Length, 0)
    End Sub
    Public Sub getssdFormat(ByVal ssdfname As String)
        ssdformat = ""
        Dim dtaextension As String = fname2extension(ssdfname).ToString.ToUpper
        Dim dtapathname As Object = fname2pname(ssdfname)
        ' The AndAlso sends an Excel file that looks like delimited text past this branch to the
        ' final Else, where getDLM reads it as text.
        If (dtaextension = "XLS" Or dtaextension = "XLSX") AndAlso chkxlsformat(txtssdname.Text.ToString) Then
            If (MsgBox("The data file is an Excel file, do you want Empower(R) to convert it to tab delimited text file?", MsgBoxStyle.YesNo)) <> MsgBoxResult.No Then
                ' The converted file goes next to the original under the stem from fname2pname
                ' with .txt. Declining either prompt leaves ssdformat empty.
                Dim newssd As Object = dtapathname & ".txt"
                If Not (IO.File.Exists(newssd)) OrElse (MsgBox(newssd & " exists, do you want to overwrite it?", MsgBoxStyle.YesNo) <> MsgBoxResult.No) Then
                    If xls2txt(txtssdname.Text, newssd) = True Then
                        txtssdname.Text = newssd
                        ssdformat = "TAB"
                    End If
                End If
            End If
        ElseIf dtaextension = "REC" Then
            ' Epidata files are converted without asking and overwrite any .txt of the same stem.
            If rec2dat(txtssdname.Text.ToString, dtapathname & ".txt") = True Then
                MsgBox("Epidata .rec file was converted to: " & dtapathname & ".txt (tab delimited)")
                txtssdname.Text = dtapathname & ".txt"
                ssdformat = "TAB"
            Else
                MsgBox("Epidata .rec file could not be converted to text file!")
            End If
        Else
            If dtaextension = "EPD" Then
                ssdformat = "EPD"
            ElseIf dtaextension = "RDATA" Then
                ssdformat = "RDATA"
            ElseIf dtaextension = "SAV" Then
                ssdformat = "SAV"
            ElseIf dtaextension = "SAS7BDAT" Then
                ssdformat = "SAS7BDAT"
            ElseIf dtaextension = "XPT" Then
                ssdformat = "XPT"
            Else
                ' Other extensions use the delimiter detection in d3_dtadd. If that finds nothing,
                ' the manual format form opens below and ssdformat stays empty, so getData2dst
                ' stops.
                ssdformat = d3_dtadd.getDLM(ssdfname, "")
            End If
            If ssdformat = "" And IO.File.Exists(txtssdname.Text.Trim) Then
                dlm2Data.Show()
                dlm2Data.Focus()
                dlm2Data.loadTxtFile(txtssdname.Text.Trim, 0)
            End If
        End If
    End Sub
    Private Sub txtssdname_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtssdname.SelectedIndexChanged
        ' Unlike btnbrowsedata_Click, only .Rdata disables the text-format button here; .epd keeps
        ' it on.
        If StrComp(fname2extension(txtssdname.Text.Trim), "Rdata", CompareMethod.Text) <> 0 Then
            btntxtformat.Enabled = True
        Else
            btntxtformat.Enabled = False
        End If
        txtssdname.Select(txtssdname.Text.Length, 0)
    End Sub

    Private Sub txtssdname_textChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtssdname.TextChanged
        Dim tmpstr As String = txtssdname.Text.Trim
        ' With no file, the button that builds a data set from scratch is offered instead of the
        ' text-format button.
        If tmpstr = "" Then
            btntxtformat.Enabled = False
            btncreate.Enabled = True
            Exit Sub
        ElseIf StrComp(fname2extension(tmpstr), "Rdata", CompareMethod.Text) <> 0 Then
            btntxtformat.Enabled = True
        Else
            btntxtformat.Enabled = False
        End If
        txtssdname.Select(txtssdname.Text.Length, 0)
    End Sub

    Private Sub btncreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncreate.Click
        ' The test uses the untrimmed text, so a path of only spaces gets past it and is stored
        ' trimmed as empty.
        If txtwkpath.Text = "" Then
            MsgBox("Please select working directory!")
            Exit Sub
        End If
        a0.wkpath = txtwkpath.Text.Trim
        a0.projname = txtprojname.Text.Trim
        ' Clearing the box fires txtssdname_textChanged, which enables btncreate, and opens the
        ' format form with an empty file name.
        txtssdname.Text = ""
        dlm2Data.Show()
        dlm2Data.Focus()
        dlm2Data.loadTxtFile(txtssdname.Text.Trim, 0)
    End Sub

    Private Sub btnaboutme_mouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnaboutme.MouseEnter
        ToolTip1.Show("Help", btnaboutme)
    End Sub
    Private Sub btnaboutme_mouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnaboutme.MouseLeave
        ToolTip1.Hide(btnaboutme)
    End Sub
    Private Sub btnaboutme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnaboutme.Click
        ' The form's name picks the help topic.
        Call showHelp(Me.Name.ToString.Trim)
    End Sub

    Private Sub txtprojdesp_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtprojdesp.LostFocus
        ' btnopen_Click also runs this before the description is used, in case the box never lost
        ' focus.
        removeCRLF(txtprojdesp)
    End Sub

End Class
