Public Class a0
    ''' <summary>
    ''' Fields of this form hold all session and project state, shared by its methods and read and
    ''' written by the other forms named in this class.
    ''' </summary>
    Public createNewVarbyR As Boolean
    Public validMsdFile As Boolean
    Public geemyvar As Boolean
    Public rememberme As Boolean
    Public ie9 As Boolean
    Public wrtRfunc As Boolean
    Public chkmsd As Boolean
    ''' <summary>
    ''' readdst opens the data description as wkpath &amp; "\" &amp; dstname, so both must be set
    ''' before it runs. a0_refresh(False) blanks them; a0_refresh(True) keeps them.
    ''' </summary>
    Public wkpath As String
    Public dstname As String
    Public ssdname As String, ssdpath As String
    Public projname As String 'record specific project name
    Public projdesp As String
    Public chkmsdStr As String
    Public myPath As String, myPath0 As String
    Public username As String, userid As String, useremail As String, userpwd As String
    Public webaddress As String
    Public bindcov1 As String, bindcov2 As String
    Public lastdate As String, empowerUcode As String
    Public RdefaultVersion As String, osbitstr As String

    ''' <summary>
    ''' bgn(i) and edn(i) are the first and last vt line numbers of variable i's block. nv counts
    ''' the variables read by readdst, and nnv also counts variables added after them; getNewVarDist
    ''' does nothing unless nnv &gt; nv.
    ''' </summary>
    Public bgn(3000) As Integer, edn(3000) As Integer, nv As Integer, nnv As Integer
    Public nobs As Integer '#Obs
    Public vidx As Integer
    Public nvt As Integer
    Public npopslt As Integer
    ''' <summary>
    ''' vt holds the body lines of the .dst file from index 1 up to nvt; ReadNewVarDst appends extra
    ''' lines after nvt. vtxt(i) is a Chr(0)-separated record per variable, built in readdst.
    ''' </summary>
    Public vt(30000) As String, vtxt(3000) As String
    Public sltvars As String
    ''' <summary>
    ''' vname entries are stored in upper case by readdst, and ReadNewVarDst matches names
    ''' case-insensitively.
    ''' </summary>
    Public vname(3000) As String, vtype(3000) As String, vlabel(3000) As String, popslt(15) As String
    Public strvname As String, vvidx As String

    ''' <summary>
    ''' Only slots 1 to ntable (and 1 to ndtmg for the strtd arrays) are in use; slot 0 is never
    ''' filled by the code here.
    ''' </summary>
    Public strtbtitle(500) As String, strtbparm(500) As String, strtbvset(500) As String
    Public strtdtitle(200) As String, strtdparm(200) As String, strtdvset(200) As String
    Public ntable As Integer, ndtmg As Integer
    Public nprojhost As Integer
    Public xvar As String, yvar As String, covf As String, covp As String, colvar As String, byvar As String
    Public geesubj As String, geetype As String, dec As String, ftStr As String, svydesign As String
    Public startdatetime As Date
    Public empowerDate As String, exampleProjDate As String, myVerDate As String, tdate As String, msdFName As String, sasexename As String
    Public computerName As String, msdpath As String, expireDate As String, tblChked As String
    Public userCatg As Integer, sn As Integer, projhost As Integer, autoLogin As Integer, runpcR As Object = True
    Public noldproject As Integer, RwrtNrun As Integer, pdfwd As Integer, pdfht As Integer
    ''' <summary>
    ''' loginPost replaces headline with the result of a Split, so after login its length follows
    ''' the number of "~"-separated parts received.
    ''' </summary>
    Public oldproject(50) As String, headline(10) As String
    Public addMenu As String, addForm As String, wb3w As String, wb3wx As String, RSourcePath As String
    Public tabl As String, RFexpress As String, RnvformulaStr As String, markch As String, basePkgs() As String, wbpackage As String, popmsg As String, ipclient As String, countryCode As String
    Public RlibraryUpdate As String, loginstatus As Object = 0, newinstall As Object = 0

    ''' <summary>
    ''' Clears the per-project state. The path, file names, description and last date are cleared
    ''' only when newProj is False, so a call with True keeps the current project location.
    ''' </summary>
    Public Sub a0_refresh(ByVal newProj As Boolean)
        nv = 0
        nnv = 0
        nobs = 0
        vidx = 1
        npopslt = 0
        vvidx = ""
        Me.TopMost = False
        If newProj = False Then
            wkpath = ""
            dstname = "" 'the variables dstname are dircect related to the project
            ssdname = "" 'the variables ssdname are dircect related to the project
            ssdpath = "" 'the variables ssdpath are dircect related to the project
            projdesp = "" 'the variables projdesp are dircect related to the project
            lastdate = ""
        End If
        bindcov1 = ""
        bindcov2 = ""
        sltvars = ""
        yvar = ""
        xvar = ""
        covf = ""
        covp = ""
        colvar = ""
        byvar = ""
        geesubj = ""
        geetype = ""
        svydesign = ""
        startdatetime = Now
        ' The title, parameter and variable-set slots are blanked only up to the old counts, and
        ' then the counts are reset to zero.
        If ntable > 0 Then
            For itb As Integer = 1 To ntable
                strtbtitle(itb) = ""
                strtbparm(itb) = ""
                strtbvset(itb) = ""
            Next
        End If
        ntable = 0
        If ndtmg > 0 Then
            For itb As Integer = 1 To ndtmg
                strtdtitle(itb) = ""
                strtdparm(itb) = ""
                strtdvset(itb) = ""
            Next
        End If
        ndtmg = 0
        ' ReDim without Preserve rebuilds each array at the same bounds with every element reset,
        ' dropping all data read by readdst and ReadNewVarDst.
        ReDim vt(30000), vtxt(3000), popslt(15), vname(3000), vtype(3000), vlabel(3000)
        ReDim bgn(3000), edn(3000)
        Clipboard.Clear()
    End Sub
    Public Function getverdate()
        Dim xtmp() As String

        xtmp = Split(My.Application.Info.Version.ToString, ".")
        xtmp(0) = "20"
        ' Single-digit parts are padded to two digits so the result keeps a fixed width and string
        ' comparison with empowerDate orders it correctly.
        If Len(xtmp(1)) = 1 Then xtmp(1) = "0" & xtmp(1)
        If Len(xtmp(2)) = 1 Then xtmp(2) = "0" & xtmp(2)
        If Len(xtmp(3)) = 1 Then xtmp(3) = "0" & xtmp(3)
        Return xtmp(0) & xtmp(1) & "-" & xtmp(2) & "-" & xtmp(3)
    End Function
    ''' <summary>
    ''' Sets defaults, checks the Windows user name and the AppData folder against allowed character
    ''' sets, and builds userid. It then loads the terms page, whose completion handler continues
    ''' the login.
    ''' </summary>
    Private Sub a0_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim tmpuser As String

        pdfwd = 6
        pdfht = 6
        headline(0) = "Empower(R): Simple & Powerful Statistical Data Analyzer"
        RwrtNrun = 1
        ftStr = "Created on " & Format(Now(), "yyyy-MM-dd") & " with Empower(R) (http://www.statsanalyzer.example) utilizing R"
        tmpuser = Environment.UserName.ToString()
        ' Any failed check closes the form and leaves Load at once, so nothing after it runs.
        If IsValidString(tmpuser, ".ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789_-") = False Then
            MsgBox("Invalid Windows Username: " & tmpuser & vbCrLf & "Please install Empower(R) under another Windows user!")
            Me.Close()
            Exit Sub
        End If
        ' myPath is the AppData folder with forward slashes; myPath0 and msdpath hold the same
        ' folder with backslashes.
        myPath = Replace(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\RenvaVex", "\", "/")
        myPath0 = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\RenvaVex"
        startdatetime = Now()
        rememberme = True
        chkmsdStr = "empower"
        tdate = Format(Now(), "yyyy-MM-dd")
        ' userid joins getCPUid with the first 12 characters of getmacaddress. loginPost later
        ' compares characters 4 and 10 of it, so a value shorter than 12 characters stops
        ' start-up.
        userid = getCPUid() & "." & Mid(getmacaddress(), 1, 12)
        If Len(userid) < 12 Then
            MsgBox("Unknown error!")
            Me.Close()
            Exit Sub
        End If
        msdpath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\RenvaVex"
        If IsValidString(msdpath, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789.:\/_-") = False Then
            MsgBox("System path:" & msdpath & " contains invalid characters, please change it!")
            Me.Close()
            Exit Sub
        End If
        msdFName = msdpath & "\Empower(R).msd"
        myVerDate = getverdate()
        computerName = (Environment.MachineName & "-" & Environment.UserName).Replace(">", "")
        tabl = ""
        tblChked = ""
        wrtRfunc = False
        ' userCatg stays 2 until loginPost sets it from the login response; btnstart stays
        ' disabled until startEmpower.
        userCatg = 2
        all_Rfunction.lblauthorize.Text = "0"
        btnstart.Enabled = False
        Clipboard.Clear()

        chkmsd = chkMsdfile()

        ' The architecture is looked up only when osbitstr is not already one of the two folder
        ' names used to build the Rterm.exe path.
        If osbitstr <> "i386" And osbitstr <> "x64" Then
            osbitstr = GenerateArchitecture()
        End If
        ' Navigation is asynchronous: wbterm_DocumentCompleted chooses between auto-login and the
        ' login dialog once this page loads.
        wbterm.Navigate(wb3w & "?p=&m=termofuseEN")
    End Sub
    ''' <summary>
    ''' Compares the available build date with the local one and fills the update dialog. noneed
    ''' becomes False exactly when no update is needed, and that disables OK.
    ''' </summary>
    Public Sub updateEmpower()
        Dim noneed As Boolean = True, infostr As String
        empowerDate = Trim(empowerDate)
        myVerDate = Trim(myVerDate)
        infostr = "New version (built on " & empowerDate & ") available! "
        infostr = infostr & vbCrLf & vbCrLf & "Your version was built on " & myVerDate
        ' This is a string comparison, so it relies on both dates having the same fixed-width
        ' layout. For example, "2003-05-12" against "2003-05-12" counts as up to date. An empty
        ' empowerDate replaces the whole message and leaves OK enabled.
        If empowerDate > "" And myVerDate > "" And empowerDate <= myVerDate Then
            noneed = False
            infostr = infostr & vbCrLf & vbCrLf & "Your version is up to date!"
        ElseIf empowerDate = "" Then
            infostr = "Your version must be updated!"
        Else
            infostr = infostr & vbCrLf & vbCrLf & "Do you want to update empower(R) now?"
        End If
        a0_updateMe.txtversion.Text = infostr
        If noneed = False Then
            a0_updateMe.OK_Button.Enabled = False
        End If
        updateMe()
    End Sub
    ''' <summary>
    ''' Shows the update dialog modally. On OK it deletes old setup files in msdpath, downloads a
    ''' fresh installer, writes a one-line batch file that runs it, starts the batch and closes this
    ''' form. The form closes on OK even if the download returns False.
    ''' </summary>
    Public Sub updateMe()
        Dim updatefilename As String, updatebatName As String
        Dim filePaths() As String

        a0_updateMe.ShowDialog()
        If a0_updateMe.DialogResult = System.Windows.Forms.DialogResult.OK Then
            filePaths = System.IO.Directory.GetFiles(msdpath, "RenvaVex*setup*")
            For Each filePath As String In filePaths
                IO.File.Delete(filePath)
            Next
            updatebatName = msdpath & "\RenvaVex_update.bat"
            updatefilename = msdpath & "\" & My.Application.Info.AssemblyName & "_setup.msi"
            If downloadfiles(My.Application.Info.AssemblyName & "_setup.msi", "", False, False, True) = True Then
                Dim sw As New System.IO.StreamWriter(updatebatName, False, System.Text.Encoding.GetEncoding(rencode))
                ' The installer path is wrapped in quotes so a path with spaces stays a single
                ' command.
                sw.WriteLine("""" & updatefilename & """")
                sw.Close()
                Shell(updatebatName, AppWinStyle.NormalFocus)
            End If
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Only users whose category is below 8 continue. The path is: update check, package downloads,
    ''' an Rterm.exe presence check, writing the msd file, then getDTMG, whose reply arrives in
    ''' wbgetDTMG_DocumentCompleted.
    ''' </summary>
    Private Sub btnstart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnstart.Click
        Dim s As String

        If userCatg > 7 Then
            Exit Sub
        End If

        If empowerDate > myVerDate Then
            updateEmpower()
            ' updateMe may close this form, so the handler stops here if the form is already
            ' disposed.
            If IsDisposed Then Exit Sub
        End If

        GetRpackage(wbpackage, RlibraryUpdate, 0)
        chkRbasePkgs()

        ' The expected R executable lives under msdpath\<RdefaultVersion>\bin\<osbitstr>; without
        ' it nothing further is done.
        sasexename = msdpath & "\" & RdefaultVersion & "\bin\" & osbitstr & "\Rterm.exe"
        If IO.File.Exists(sasexename) = False Then
            MsgBox("R not installed successfully!")
            Exit Sub
        End If
        a1_openproject.writemsd()

        s = "<html><meta charset = 'utf-8'>" & "<body>" & "<center>" & "<font size='-0.5'>Downloading analysis modules ...... please wait!</font>" & "</center>" & "</body></html>"
        wbterm.Document.Write(s)
        getDTMG()
    End Sub
    ''' <summary>
    ''' Reads the .dst file in three parts: a header of fixed-column key/value lines, then nv
    ''' variable lines, then the body lines stored in vt with per-variable bgn/edn ranges. For a new
    ''' project it builds vtxt records; otherwise ReadNewVarDst rebuilds added variables. It returns
    ''' False only when the file is missing.
    ''' </summary>
    Public Function readdst(ByVal newProj As Boolean) As Boolean
        Dim sr As IO.StreamReader, tmpstr As String
        Dim tmpx As String, tmpstr2 As String
        Dim i As Integer, tmp As String, i1 As Integer, i2 As Integer

        If IO.File.Exists(wkpath & "\" & dstname) = False Then
            MsgBox(".dst file not found!")
            Return False
        End If
        sr = New IO.StreamReader(wkpath & "\" & dstname, System.Text.Encoding.GetEncoding(rencode))
        tmpstr = "" : tmp = "" : tmpstr2 = ""
        ' From here, any runtime error skips to the next statement. For example, a non-numeric
        ' observation count leaves nobs at its previous value instead of stopping the read.
        On Error Resume Next
        ' The header ends at its end line, or at the end of a file that lacks one.
        Do While tmp <> tstr(1) And sr.Peek <> -1
            tmp = sr.ReadLine().Trim()
            ' Header keys are matched on the first 13 or 14 characters and values are taken from
            ' column 25 on; the "- 0" below forces a numeric conversion of that text.
            If Mid(tmp, 1, 14).Trim() = tstr(2) Then
                tmpstr = Mid(tmp, 25).Trim()
            End If
            If Mid(tmp, 1, 13).Trim() = tstr(3) Then
                tmpstr2 = Mid(tmp, 25).Trim()
            End If
            If Mid(tmp, 1, 14).Trim() = tstr(4) Then
                nobs = Mid(tmp, 25).Trim() - 0
            End If
            If Mid(tmp, 1, 14).Trim() = tstr(5) Then
                nv = Mid(tmp, 25).Trim() - 0
            End If
        Loop
        ' Names already set for the project are kept; header values fill them only when they are
        ' empty.
        If ssdname = "" Then ssdname = tmpstr
        If ssdpath = "" Then ssdpath = tmpstr2
        i1 = 0 : i2 = 0
        ' These arrays are sized from nv, so the header line that sets nv must come before the
        ' variable lines.
        Dim vlabel_txt(nv) As String, vlabel_note(nv) As String
        Dim xtmp() As String, lbls() As String, vals() As String
        Dim tmpva As String, tmpla As String, eqpos As Integer

        For i = 1 To nv    ''vname(i) is in uppercase
            tmp = Trim(sr.ReadLine)
            ' The start columns of the second field (i1) and third field (i2) come from the first
            ' line where both are found, and are reused for every later line. For "AGE   NUM
            ' Age" this gives i1 = 7 and i2 = 13, so the name is "AGE", the type "NUM" and the
            ' label starts at 13. If a line has only two fields, i2 stays 0 and detection is tried
            ' again on the next line.
            If i1 = 0 Or i2 = 0 Then
                xtmp = Split(StrmultipleSpace2oneSpace(tmp), " ")
                i1 = InStr(tmp, xtmp(1))
                If UBound(xtmp) > 1 Then
                    i2 = InStr(i1, tmp, xtmp(2))
                End If
            End If
            vname(i) = Replace(Trim(Mid(tmp, 1, i1 - 1)), vbTab, "").ToUpper.Trim
            If i2 > i1 Then
                vtype(i) = Trim(Mid(tmp, i1, i2 - i1)).Trim()
                ' Text after the first tab is a "|"-separated value-label list. For
                ' "1=Male|2=Female", tmpva becomes "1" Tab "2" and tmpla "Male" Tab "Female".
                ' Entries without "=" are skipped.
                lbls = Split(Mid(tmp, i2), vbTab)
                vlabel(i) = lbls(0)
                ' Double quotes, apostrophes and colons are replaced by spaces. A label of "NA" or
                ' empty falls back to the variable name.
                vlabel(i) = Replace(vlabel(i), """", " ")
                vlabel(i) = Replace(vlabel(i), "'", " ")
                vlabel(i) = Replace(vlabel(i), ":", " ")
                If vlabel(i) = "NA" Or vlabel(i) = "" Then
                    vlabel(i) = vname(i)
                End If
                If UBound(lbls) > 0 Then
                    vals = Split(lbls(1), "|")
                    tmpva = "" : tmpla = ""
                    For tmpx1 As Integer = 0 To UBound(vals)
                        eqpos = InStr(1, vals(tmpx1), "=")
                        If eqpos > 0 Then
                            If tmpva = "" Then
                                tmpva = Mid(vals(tmpx1), 1, eqpos - 1)
                                tmpla = Mid(vals(tmpx1), eqpos + 1)
                            Else
                                tmpva = tmpva & vbTab & Mid(vals(tmpx1), 1, eqpos - 1)
                                tmpla = tmpla & vbTab & Mid(vals(tmpx1), eqpos + 1)
                            End If
                        End If
                    Next
                    If tmpva > "" Then
                        vlabel_txt(i) = tmpva
                    Else
                        vlabel_txt(i) = ""
                    End If
                    If tmpla > "" Then
                        vlabel_note(i) = tmpla
                    Else
                        vlabel_note(i) = ""
                    End If
                End If
            Else
                vtype(i) = Trim(Mid(tmp, i1))
                vlabel(i) = vname(i)
                vlabel_txt(i) = ""
                vlabel_note(i) = ""
            End If
        Next
        ' Two lines between the variable section and the body are discarded.
        sr.ReadLine() : sr.ReadLine()
        i2 = 0 : i = 0
        Do While sr.Peek <> -1
            tmpstr = sr.ReadLine()
            ' Lines containing the end marker are left out, but reading continues to the end of
            ' the file. A line whose first character sorts above a space opens a new block, and
            ' indented lines extend it. For lines "AGE", " a", " b", "SEX", the result is
            ' bgn(1)=1, edn(1)=3, bgn(2)=4. Blocks are matched to vname only by order.
            If InStr(tmpstr, "****** THE END ******") <= 0 Then
                i2 = i2 + 1
                vt(i2) = tmpstr
                If Mid(tmpstr, 1, 1) > " " Then
                    i = i + 1 : bgn(i) = i2
                End If
                edn(i) = i2
            End If
        Loop
        sr.Close()
        nvt = i2

        If newProj = True Then
            For i1 = 1 To nv
                Dim tmpxt() As String, tmp1 As String, tmp2 As String
                Dim OKnonmono, OKcat As Boolean

                ' Only blocks whose second line starts with tstr(6) are scanned, over lines bgn+2
                ' to edn-2. Each line's text before its last space is taken as a value.
                tmpxt = Split(LTrim(vt(bgn(i1) + 1)), " ")
                OKnonmono = False : OKcat = False
                If tmpxt(0) = tstr(6) Then
                    tmp2 = "" : i2 = 0
                    For i = bgn(i1) + 2 To edn(i1) - 2
                        tmp = Trim(vt(i))
                        tmp1 = Trim(Mid(tmp, 1, InStrRev(tmp, " ")))
                        tmp1 = Replace(tmp1, vbTab, "")
                        If InStr(tmp1, "|") <= 0 Then
                            tmpx = tmp1
                        Else
                            tmpx = ""
                        End If
                        ' Values that are ".", empty, "NA" or contain "|" are not counted. A
                        ' numeric value with a decimal point sets OKnonmono, and any non-numeric
                        ' value sets OKcat.
                        If tmpx <> "." And tmpx > "" And tmpx.ToUpper <> "NA" Then
                            i2 = i2 + 1
                            If i2 = 1 Then tmp2 = tmpx Else tmp2 = tmp2 & vbTab & tmpx
                            If IsNumeric(tmpx) Then
                                If InStr(tmpx, ".", CompareMethod.Text) > 0 Then
                                    OKnonmono = True
                                End If
                            Else
                                OKcat = True
                            End If
                        End If
                    Next
                Else
                    ' Assigning 0 to a String stores "0", so a block that is not scanned records a
                    ' count of 0 and the value list "0".
                    i2 = 0 : tmp2 = 0
                End If

                ' The prompt appears only when there are more than 4 values, all numeric and at
                ' least one with a decimal point. Answering Yes sets the count to 0 but keeps the
                ' value list.
                If OKnonmono = True And OKcat = False And i2 > 4 Then
                    tmpstr = vname(i1) & " has only " & i2 & " discrete values and was treated as categorical." & vbCrLf & tmp2 & vbCrLf & vbCrLf & "Do you want to treate it as a continuous variables?"
                    If MsgBox(tmpstr, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        i2 = 0
                    End If
                End If
                tmpx = tmp2

                ' When the value-label codes equal the observed values exactly and in the same
                ' order, the labels replace the values in the last field.
                If vlabel_txt(i1) > "" And vlabel_txt(i1) = tmp2 Then
                    tmpx = vlabel_note(i1)
                End If
                ' The record layout is name, value count, values, type, label, displayed values,
                ' separated by Chr(0). ReadNewVarDst reads field 0 to find names.
                vtxt(i1) = vname(i1) & Chr(0) & i2 & Chr(0) & tmp2 & Chr(0) & vtype(i1)
                vtxt(i1) = vtxt(i1) & Chr(0) & vlabel(i1) & Chr(0) & tmpx

            Next
            nnv = nv
        Else
            ReadNewVarDst(True)
        End If
        ' strvname lists every name, each followed by Chr(0).
        strvname = ""
        For i = 1 To nv
            strvname = strvname & vname(i) & Chr(0)
        Next
        Return True
    End Function
    ''' <summary>
    ''' Regenerates distribution lines for the added variables nv+1 to nnv. It clears old
    ''' _tmpnewvardst files, has all_Rfunction write an R script, runs it through MainFrame and
    ''' reads the result. Calling ReadNewVarDst with False keeps the two methods from calling each
    ''' other again.
    ''' </summary>
    Public Sub getNewVarDist()
        Dim pname As String, ff As String, nfilename As String

        If nnv <= nv Then Exit Sub
        pname = "_tmpnewvardst"
        If IO.Directory.Exists(wkpath & "\datastep") Then
            Dim filePaths() As String
            filePaths = System.IO.Directory.GetFiles(wkpath & "\datastep", pname & ".*")
            For Each filePath As String In filePaths
                IO.File.Delete(filePath)
            Next
        Else
            IO.Directory.CreateDirectory(wkpath & "\datastep")
        End If
        ff = wkpath & "\datastep\" & pname & ".R"
        nfilename = wkpath & "\datastep\" & pname & ".log"
        all_Rfunction.wrtRDataSteps("datastep", ff, False, False, True, "0")
        MainFrame.runRprogram(ff, False, "")
        ReadNewVarDst(False)
    End Sub
    ''' <summary>
    ''' Loads _tmpnewvardst.dst into vt after nvt and points bgn/edn of each added variable at its
    ''' lines. When recur is True and the file is missing or holds an unmatched block, getNewVarDist
    ''' is run once to rebuild it.
    ''' </summary>
    Public Sub ReadNewVarDst(Optional ByVal recur As Boolean = False)
        Dim i As Integer, s As String, n As Integer = 0, tmpfnm As String
        Dim tmpstr As String, idx As Integer, idx1 As Integer, idxNew As Integer
        Dim pname As String, ff As String
        Dim varname() As String

        pname = "_tmpnewvardst"
        ff = wkpath & "\datastep\" & pname & ".R"
        tmpfnm = wkpath & "\datastep\" & pname & ".dst"

        s = "" : tmpstr = ""
        ' s maps names to indexes as " NAME:index". With nv = 10 and vtxt(11) starting "BMI", s is
        ' " BMI:11".
        For i = nv + 1 To nnv
            If vtxt(i) > "" Then
                s = s & " " & Split(vtxt(i), Chr(0))(0) & ":" & i
            End If
        Next
        idxNew = 0 : idx = 0 : idx1 = 0
        If IO.File.Exists(tmpfnm) = True Then
            n = 1
            Dim tmpsr As New IO.StreamReader(tmpfnm, System.Text.Encoding.GetEncoding(rencode))
            ' nvt is not advanced here, so a later call writes over the same vt slots.
            Dim nnn As Integer = nv, tmp As String

            tmp = ""
            Do While tmpsr.Peek <> -1
                tmp = tmpsr.ReadLine
                idxNew = idxNew + 1
                vt(idxNew + nvt) = tmp
                If Mid(tmp, 1, 1) > " " Then
                    tmpstr = Trim(Split(tmp, " ")(0))
                    ' The lookup ignores case. Mid from the match gives "BMI:11 ...", whose first
                    ' token splits into "BMI" and "11", so idx1 = 11.
                    idx = InStr(s, " " & tmpstr & ":", CompareMethod.Text)
                    If idx > 0 Then
                        varname = Split(Split(Trim(Mid(s, idx)), " ")(0), ":")
                        If UBound(varname) = 1 Then
                            idx1 = varname(1)
                        Else
                            idx1 = 0
                            n = 0
                        End If
                        bgn(idx1) = idxNew + nvt
                    Else
                        ' An unknown block sets idx1 to 0, so its lines only move edn(0), and n =
                        ' 0 asks for a rebuild.
                        n = 0 : idx1 = 0
                    End If
                End If
                edn(idx1) = nvt + idxNew
            Loop
            tmpsr.Close()
        End If
        ' The generated R script is deleted whether or not the .dst output was found.
        If IO.File.Exists(ff) = True Then
            IO.File.Delete(ff)
        End If
        If n = 0 And recur = True Then
            getNewVarDist()
        End If
    End Sub
    ''' <summary>
    ''' Handles the "|"-separated login response. A response with fewer than 28 fields is shown as a
    ''' message from field 1, and a "Please update" message opens the update check. A full response
    ''' is accepted only when revx of field 2 matches characters 4 and 10 of userid, ignoring case;
    ''' any other case ends in relogin.
    ''' </summary>
    Public Sub loginPost(ByVal wbtxt As String)
        Dim xt() As String

        xt = Split(wbtxt, "|")
        If UBound(xt) < 1 Then
            Exit Sub
        End If
        If UBound(xt) < 27 Then
            MsgBox(xt(1))
            If InStr(xt(1), "Please update", CompareMethod.Text) > 0 Then
                updateEmpower()
            End If
            Exit Sub
        End If
        ' markch is taken from every full response, even one that then fails the userid check.
        markch = xt(9)
        If StrComp(revx(xt(2), 0), Mid(userid, 4, 1) & Mid(userid, 10, 1), CompareMethod.Text) = 0 Then
            userCatg = revx(xt(1), 0)
            expireDate = Trim(revx(xt(3), 0))
            tdate = revx(xt(4), 0)
            empowerDate = revx(xt(5), 0)
            exampleProjDate = revx(xt(6), 0)
            sn = revx(xt(7), 0)
            tstrp1(xt(8))
            rencode = revx(xt(10), 0)
            wbpackage = xt(11)
            addMenu = Trim(xt(12))
            addForm = Trim(xt(13))
            headline = Split(xt(14), "~")
            If Trim(xt(15)) > "" Then
                wb3w = Trim(xt(15))
            End If
            popmsg = Trim(xt(16))
            empowerUcode = Trim(xt(17))
            RFexpress = Trim(xt(18))
            RnvformulaStr = Trim(xt(19))
            ' Field 20 is used only when it is exactly 3 characters long; the "R" prefix makes it
            ' the R folder name used throughout, such as "R" & "363".
            If Len(Trim(xt(20))) = 3 Then
                RdefaultVersion = "R" & Trim(xt(20))
            End If
            ssid = revx(xt(21), 0)
            ' An ssid of 0 closes the form without any message.
            If ssid = 0 Then
                Me.Close()
                Exit Sub
            End If
            nprojhost = xt(22)
            ipclient = xt(23)
            countryCode = xt(24)
            RlibraryUpdate = xt(25)
            RSourcePath = Trim(xt(26))
            ' Each basePkgs entry has the form "version:pkg pkg ...", as chkRbasePkgs expects.
            basePkgs = Split(xt(27), ";")
            ' Start-up happens only for categories below 8 with a non-empty popmsg; any other
            ' accepted response still falls through to the message and relogin.
            If userCatg < 8 And popmsg > "" Then
                loginstatus = 1
                startEmpower()
                Exit Sub
            End If
        End If
        MsgBox("Please connect to internet and login to your account!")
        relogin()
    End Sub
    ''' <summary>
    ''' A reply to the regLogin page must start with "|" to reach loginPost. Any other reply turns
    ''' off auto-login and reopens the login dialog, and the logout page closes the form.
    ''' </summary>
    Private Sub wblogin_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wblogin.DocumentCompleted
        Dim s As String, wbtxt As String

        s = wblogin.Url.ToString
        wbtxt = wblogin.DocumentText.ToString()
        If InStr(s, "p=regLogin", CompareMethod.Text) <> 0 Then
            If Mid(wbtxt, 1, 1) <> "|" Then
                If autoLogin = 1 Then autoLogin = 0
                MsgBox("Server not response, Please Retry!")
                relogin()
            Else
                loginPost(wbtxt)
            End If
        ElseIf InStr(s, "p=logout", CompareMethod.Text) > 0 Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Clears project state, picks the title by category (below 2 also sets the authorize flag to
    ''' "1"), and reveals the start controls. lastChkTime is set so that chkSSID waits 30 minutes
    ''' before checking the session.
    ''' </summary>
    Public Sub startEmpower()
        a0_refresh(False)
        If userCatg < 2 Then
            Me.Text = "Welcome to Empower(R) Statistical Data Analyzer!"
            all_Rfunction.lblauthorize.Text = "1"
        Else
            Me.Text = "Welcome to Empower(R) Statistical Data Analyzer (Lite version)!"
        End If
        btnstart.Visible = True
        btnstart.Enabled = False
        btnwelcommsg.Visible = True
        btnrelogin.Visible = True
        btnwelcommsg.Text = "Welcome " & useremail & " !"
        btnwelcommsg.Text = btnwelcommsg.Text & vbCrLf & vbCrLf & popmsg
        ' This form becomes top-level again, undoing the TopLevel = False set in relogin.
        Me.TopLevel = True
        Login.Close()
        btnstart.Enabled = True
        lastChkTime = Now
    End Sub
    Private Sub btnrelogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnrelogin.Click
        autoLogin = 0
        relogin()
    End Sub
    ''' <summary>
    ''' Prefills the login dialog with the stored credentials, and clears webaddress, before showing
    ''' it.
    ''' </summary>
    Public Sub relogin()
        webaddress = ""
        Login.txtemal.Text = useremail
        Login.txtpwd.Text = userpwd
        Login.Show()
        Login.Focus()
        Me.TopLevel = False
    End Sub
    ''' <summary>
    ''' Reads the identifier of processor 0 from the registry; any identifier without "x86" is
    ''' treated as x64.
    ''' </summary>
    Public Shared Function GenerateArchitecture() As String
        Dim AOut As String = "i386"
        Dim RegOut As String = My.Computer.Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0").GetValue("Identifier").ToString()
        If RegOut.Contains("x86") Then
            AOut = "i386"
        Else
            AOut = "x64"
        End If
        Return AOut
    End Function
    ''' <summary>
    ''' Downloads missing R packages and applies a dated library update. Errors are skipped line by
    ''' line. Rversion "0" means RdefaultVersion; otherwise "R" is prefixed, so "363" gives "R363"
    ''' and the source folder RSourcePath &amp; "R363/".
    ''' </summary>
    Public Sub GetRpackage(ByVal Rpackages As String, Optional ByVal RlibUpdate As String = "", Optional ByVal Rversion As String = "0")
        On Error Resume Next
        Dim i As Integer
        Dim Rsrcpath As String, Rexe As String

        If Rversion = "0" Then
            Rversion = RdefaultVersion
        Else
            Rversion = "R" & Rversion
        End If
        Rsrcpath = RSourcePath & Rversion & "/"
        Rexe = msdpath & "\" & Rversion & "\bin\" & osbitstr & "\Rterm.exe"
        ' It stops unless both Rterm.exe and the library folder of that version exist.
        If IO.File.Exists(Rexe) = False Then
            MsgBox("R not installed correctly!")
            Exit Sub
        End If

        If IO.Directory.Exists(msdpath & "\" & Rversion & "\library") = False Then Exit Sub
        If Trim(Rpackages) > "" Then

            Dim Rpkg() As String, Rttl As String, Rinstallfilename As String, Rpkgname() As String
            Dim unzipfilePath As String
            Rpkg = Split(Trim(Rpackages), " ")

            For i = 0 To UBound(Rpkg)
                ' Packages are space-separated and may carry an "@" suffix; only the part before
                ' "@" names the library folder. A package is downloaded only when its folder is
                ' missing.
                Rpkgname = Split(Rpkg(i), "@")
                Rttl = Rpkgname(0)
                Rinstallfilename = msdpath & "\" & Rversion & "\library\" & Rttl
                unzipfilePath = "\" & Rversion & "\library"
                If IO.Directory.Exists(Rinstallfilename) = False Then
                    downloadfiles(Rsrcpath & "library.zip/" & Rttl & ".zip", unzipfilePath, True, True, True)
                End If
            Next
        End If
        If Trim(RlibUpdate) > "" Then
            Dim R1str As String, RlUpd() As String, Rnewpkg() As String
            Dim tmp1 As String, tmp2 As String
            Dim sw As IO.StreamWriter

            ' RlibUpdate has the form "date:pkg pkg ...". Split with no delimiter splits the
            ' package list on spaces.
            RlUpd = Split(RlibUpdate, ":")
            R1str = RlUpd(0)
            Rnewpkg = Split(RlUpd(1))

            ' The stored stamp is the first 10 characters of libraryUpdate.txt. With no file,
            ' "0000-00-00" sorts below any date, so the update runs.
            tmp1 = "0000-00-00"
            tmp2 = msdpath & "\" & Rversion & "\library\libraryUpdate.txt"
            If IO.File.Exists(tmp2) Then
                Dim sr As New IO.StreamReader(tmp2, System.Text.Encoding.GetEncoding(rencode))
                tmp1 = Mid(sr.ReadLine, 1, 10)
                sr.Close()
            End If
            ' When the stamp is older, each listed package folder is deleted and downloaded again,
            ' and the per-version package list is fetched too.
            If tmp1 < R1str Then
                For i = 0 To UBound(Rnewpkg)
                    Dim pkgname As String
                    pkgname = Trim(Rnewpkg(i))
                    If pkgname > "" Then
                        Dim pkgdir As String, tmp3 As String
                        pkgdir = msdpath & "\" & Rversion & "\library\" & pkgname
                        tmp3 = "\" & Rversion & "\library"
                        If IO.Directory.Exists(pkgdir) = True Then
                            IO.Directory.Delete(pkgdir, True)
                        End If
                        downloadfiles(Rsrcpath & "library.zip/" & pkgname & ".zip", tmp3, True, True, True)
                    End If
                Next
                downloadfiles(Rsrcpath & "xfidPackages" & Rversion & ".txt", "", False, True, True)
            End If
            ' The stamp is rewritten with R1str whether or not an update ran.
            sw = New IO.StreamWriter(tmp2, False, System.Text.Encoding.GetEncoding(rencode))
            sw.WriteLine(R1str)
            sw.Close()
        End If
    End Sub
    ''' <summary>
    ''' Makes sure the packages a given table needs are installed, using the lines "index: pkg1,
    ''' pkg2" in the per-version xfidPackages file. The list file is downloaded first if it is
    ''' missing.
    ''' </summary>
    Public Sub checkRpackage4theTable(ByVal theTableIndex As String, Optional ByVal Rnum As String = "")
        Dim Rvnum As String, tmp As String, tmpstr(), tmpstr2() As String, sr As IO.StreamReader, i As Integer

        Rvnum = RdefaultVersion
        If Rnum > "" Then
            Rvnum = "R" & Rnum
        End If
        tmp = msdpath & "\xfidPackages" & Rvnum & ".txt"
        If IO.File.Exists(tmp) = False Then
            downloadfiles(RSourcePath & Rvnum & "/xfidPackages" & Rvnum & ".txt", "", False, True, True)
        End If
        ' tblChked collects ":index" entries, so each table is checked at most once. With ":3:7",
        ' appending ":" lets ":7:" match, while ":37" would not match ":3:". a0_refresh does not
        ' clear it.
        If InStr(tblChked & ":", ":" & theTableIndex & ":", CompareMethod.Text) > 0 Then Exit Sub
        tblChked = tblChked & ":" & theTableIndex

        sr = New IO.StreamReader(tmp, System.Text.Encoding.GetEncoding(rencode))
        Do While sr.Peek <> -1
            tmpstr = Split(sr.ReadLine.Trim(), ":")
            ' Only the first line for the table is used, and only package folders that are missing
            ' are downloaded.
            If Trim(tmpstr(0)) = theTableIndex Then
                If Trim(tmpstr(1)) > "" Then
                    tmpstr2 = Split(Trim(tmpstr(1)), ",")
                    For i = 0 To UBound(tmpstr2)
                        tmp = msdpath & "\" & Rvnum & "\library\" & Trim(tmpstr2(i))
                        Dim Rtmp As String
                        Rtmp = "\" & Rvnum & "\library"
                        If IO.Directory.Exists(tmp) = False Then
                            downloadfiles(RSourcePath & Rvnum & "/library.zip/" & tmpstr2(i) & ".zip", Rtmp, True, True, False)
                        End If
                    Next
                End If
                Exit Do
            End If
        Loop
        sr.Close()
    End Sub
    ''' <summary>
    ''' Downloads any missing base package for the given R version, RdefaultVersion by default.
    ''' basePkgs is filled by loginPost, so this runs only after a full login. Only the first
    ''' matching version entry is used.
    ''' </summary>
    Public Sub chkRbasePkgs(Optional ByVal Rver As String = "")
        Dim Rpkgs() As String, Rstr() As String
        Dim i As Integer, j As Integer
        Dim RptkPath As String, Rtmppath As String

        If Rver = "" Then
            Rver = RdefaultVersion
        End If
        For i = 0 To UBound(basePkgs)
            Rpkgs = Split(basePkgs(i), ":")
            If Rver = "R" & Trim(Rpkgs(0)) Then
                Rstr = Split(Rpkgs(1), " ")
                For j = 0 To UBound(Rstr)
                    Rtmppath = msdpath & "\" & Rver & "\library\" & Trim(Rstr(j))
                    RptkPath = "\" & Rver & "\library"
                    If IO.Directory.Exists(Rtmppath) = False Then
                        downloadfiles(RSourcePath & Rver & "/library.zip/" & Rstr(j) & ".zip", RptkPath, True, True, True)
                    End If
                Next
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Ignores pages until login has succeeded. A renvaVexDTMG reply goes to wb2text, and if
    ''' wrtRfunc is then True this form hides and the main window opens. A chkss reply must have
    ''' exactly three fields with field 1 not above 0, or the session ends.
    ''' </summary>
    Private Sub wbgetDTMG_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wbgetDTMG.DocumentCompleted
        Dim wbaddress As String, wbtxt As String, xt() As String

        wbaddress = wbgetDTMG.Url.ToString
        wbtxt = wbgetDTMG.DocumentText.ToString()

        If loginstatus = 0 Then
            Exit Sub
        End If
        If InStr(wbaddress, "p=renvaVexDTMG") > 0 Then
            wb2text(wbtxt, wbaddress)
            If wrtRfunc = True Then
                Me.Hide()
                MainFrame.Show()
                MainFrame.SetDesktopLocation(0, 0)
                MainFrame.formload(0)
            End If
        ElseIf InStr(wbaddress, "p=chkss") > 0 Then
            xt = Split(wbtxt, "|")
            If UBound(xt) <> 2 Then
                MsgBox("You have been logout!")
                Me.Close()
            ElseIf xt(1) > 0 Then
                MsgBox("You have been logout!")
                Me.Close()
            Else
                ' Only a passed session check moves lastChkTime, which restarts the 30-minute wait
                ' in chkSSID.
                lastChkTime = Now
            End If
        End If

        ' newinstall is reset before installRpkgs, so the package-install prompt appears at most
        ' once however many pages load.
        If newinstall = 1 Then
            newinstall = 0
            installRpkgs()
        End If
    End Sub
    ''' <summary>
    ''' After confirmation, writes an R script that sources installPackages.R from RSourcePath and a
    ''' batch file that runs it with Rscript of RdefaultVersion, then starts the batch without
    ''' waiting.
    ''' </summary>
    Public Sub installRpkgs()
        Dim scriptName As String, batName As String, sw As IO.StreamWriter, rslt As MsgBoxResult

        rslt = MsgBox("Install all R packages now?", MsgBoxStyle.OkCancel)
        If rslt = MsgBoxResult.Cancel Then
            Exit Sub
        End If
        scriptName = msdpath & "\installPackage.R"
        If IO.File.Exists(scriptName) = True Then
            IO.File.Delete(scriptName)
        End If
        sw = New IO.StreamWriter(scriptName, False, System.Text.Encoding.GetEncoding(rencode))
        sw.WriteLine("source(""" & RSourcePath & RdefaultVersion & "/installPackages.R" & """)")
        sw.Close()

        batName = msdpath & "\installPackage.bat"
        If IO.File.Exists(batName) = True Then
            IO.File.Delete(batName)
        End If
        sw = New IO.StreamWriter(batName, False, System.Text.Encoding.GetEncoding(rencode))
        sw.WriteLine(msdpath & "\" & RdefaultVersion & "\bin\" & osbitstr & "\Rscript " & msdpath & "\installPackage.R")
        sw.Close()
        System.Diagnostics.Process.Start(batName)
    End Sub
    ''' <summary>
    ''' Asks for a session check only when more than 30 minutes have passed since lastChkTime. After
    ''' 31 minutes the check page is loaded, and its reply is handled in
    ''' wbgetDTMG_DocumentCompleted.
    ''' </summary>
    Public Sub chkSSID()
        Dim x As Long

        x = DateDiff(DateInterval.Minute, lastChkTime, Now())
        If x > 30 Then
            wbgetDTMG.Navigate(wb3w & "?p=chkss&dd=" & transEmailPassword(ssid, 31))
        End If
    End Sub
    Private Sub wbterm_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wbterm.DocumentCompleted
        Dim wbaddress As String, wbtxt As String, i As Integer

        wbaddress = wbterm.Url.ToString
        wbtxt = Trim(wbterm.DocumentText.ToString())

        If InStr(wbaddress, "termofuseEN", CompareMethod.Text) > 0 Then
            i = InStr(1, wbtxt, "I understand", CompareMethod.Text)
            If i > 0 And i < 100 Then
                'ok
            ElseIf InStr(wbaddress, fname2path(wb3w), CompareMethod.Text) > 0 Then
                wbterm.DocumentText = ""
                wb3w = wb3wx
            End If
            If chkmsd = True Then
                autoLogin = 1
                Login.send4login(1, 0)
                rememberme = True
            Else
                relogin()
            End If
        End If
    End Sub
End Class
