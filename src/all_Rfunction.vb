' Generates the R script that prepares the analysis data and registers derived prediction and
' residual variables. wrtRDataSteps writes a header that loads the libraries and the saved data,
' then a data step for population-selection criteria, user-defined new variables and optional
' variable labels. While it walks the new-variable formulas it calls addNewvarFunctionStr, which
' fills newvarFunctionsStr, and wrtdtmgfunction turns that list into R function definitions
' written before the data step. winput575 writes records into a0.vtxt that later runs of
' wrtRDataSteps emit as R statements.
Imports System.Math
Imports System.IO
Imports System.Text
Imports System.Web

Public Class all_Rfunction
    Dim nx, ny, nbg, nlg, nrg, nadjv, nmdl As Integer
    Dim ylv(100), xlv(100), alv(100) As Integer
    Dim x(100), xb(100) As String
    Dim xlbl As String
    Dim y(100), yb(100) As String
    Dim ylbl As String
    Dim ydist() As String
    Dim bvar As String
    Dim bgp() As String
    Dim bglbl() As String
    Dim bvlbl As String
    Dim lvar As String
    Dim lgp() As String
    Dim lglbl() As String
    Dim lvlbl As String
    Dim rvar As String
    Dim rgp() As String
    Dim rglbl() As String
    Dim rvlbl As String
    Dim mdl(3) As String
    Dim avlbl As String
    Dim adjvlbl(3) As String
    Dim adjvlist(3) As String
    Public str_dtmg1 As String
    ''' <summary>
    ''' Space-separated list of R helper names whose definitions must be written; wrtRDataSteps
    ''' clears it before each run, chkNaddnewvarFunctionStr adds to it, and wrtdtmgfunction reads
    ''' it.
    ''' </summary>
    Public newvarFunctionsStr As String
    ''' <summary>
    ''' Adds nvfun to newvarFunctionsStr when the formula uses it. With k=0 a call such as "x &lt;-
    ''' recode(" must appear; with k=1 the formula must contain "#" plus the name, the marker that
    ''' starts a results-storage formula.
    ''' </summary>
    Public Sub chkNaddnewvarFunctionStr(ByVal nvformulaStr As String, ByVal nvfun As String, Optional ByVal k As Integer = 0)
        Dim str As String
        str = "<- " & nvfun & "("
        If k = 1 Then
            str = "#" & nvfun 'this is a results storage variable
        End If
        If InStr(1, nvformulaStr, str, vbTextCompare) > 0 Then
            ' Padding both sides with spaces prevents partial matches and duplicates: with the
            ' list " recode", the test looks for " recode " in "  recode " and finds it, so the
            ' name is not added a second time.
            If InStr(1, " " & newvarFunctionsStr & " ", " " & nvfun & " ", vbTextCompare) <= 0 Then
                newvarFunctionsStr = newvarFunctionsStr & " " & nvfun
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks each candidate helper name against one formula; varstat and varprofile are matched by
    ''' their "#" marker instead of a call.
    ''' </summary>
    Public Sub addNewvarFunctionStr(ByVal nvformulaStr As String)
        Dim str() As String
        If Trim(nvformulaStr) <> "" Then
            str = Split(a0.RnvformulaStr, " ")
            For i = 0 To UBound(str)
                If str(i) = "varstat" Or str(i) = "varprofile" Then
                    chkNaddnewvarFunctionStr(nvformulaStr, str(i), 1)
                Else
                    chkNaddnewvarFunctionStr(nvformulaStr, str(i), 0)
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Collects, for each listed name, the Text of the control on this class with that name, or
    ''' allOthers.Text when none exists, and joins them with line breaks. An empty list returns
    ''' "#--#", which is non-blank, so the caller still writes the data step.
    ''' </summary>
    Public Function wrtdtmgfunction(ByVal functionlistStr As String) As String
        Dim tmp As String = ""
        If Trim(functionlistStr) = "" Then
            wrtdtmgfunction = "#--#"
            Exit Function
        End If
        Dim str() As String = Split(Trim(functionlistStr), " ")
        For i = 0 To UBound(str)
            Dim htmlstr As String = ""
            If Me.Controls.ContainsKey(str(i)) Then
                htmlstr = Me.Controls.Item(str(i)).Text
            Else
                htmlstr = allOthers.Text
            End If
            tmp = tmp & vbCrLf & htmlstr
        Next i
        wrtdtmgfunction = tmp
    End Function
    ''' <summary>
    ''' Writes the full R script to outRFname, appending or overwriting as append says. The header
    ''' is always written; the helper definitions and data-step text follow only when
    ''' wrtdtmgfunction returns non-blank text.
    ''' </summary>
    Public Sub wrtRDataSteps(ByVal tblPath As String, ByVal outRFname As String, append As Boolean, wrtvlabel As Boolean, Optional ByVal wrtnewvardst As Boolean = False, Optional ByVal Rversion As String = "0")
        Dim ssdpath, ssdname As Object, fdir As String
        fdir = Replace(a0.wkpath, "\", "/") & "/" & tblPath
        ssdname = allsubs.fname2name(a0.ssdname)
        ssdpath = Replace(a0.ssdpath, "\", "/") & "/" & ssdname & ".Rdata"
        Dim red As String() = Nothing
        Dim red1 As String() = Nothing
        Dim red2 As String() = Nothing
        Dim str_popslt1 As String
        Dim outFile As System.IO.StreamWriter
        Dim pstr As String = ""
        ' A version longer than three characters gets a ";" after its third character, e.g. "4.02"
        ' becomes "4.0;2"; only the first three characters select the library folder.
        If Len(Rversion) > 3 AndAlso Mid(Rversion, 4, 1) <> ";" Then

            Rversion = Mid(Rversion, 1, 3) & ";" & Mid(Rversion, 4)
        End If
        ' "0" means no version was given, so characters 2 to 4 of a0.RdefaultVersion are used.
        If Rversion = "0" Then
            Rversion = Mid(a0.RdefaultVersion, 2, 3)
        End If
        Dim RlibLocation As String = a0.myPath & "/R" & Mid(Rversion, 1, 3) & "/library"
        Dim pstr1 As String = "R.Version4RUN<-" & Rversion & ";"
        pstr1 &= vbCrLf & "R.LibLocation <- """ & RlibLocation & """"
        pstr1 &= vbCrLf & "#***************** Regarding ALL Following R Functions ********************"
        pstr1 &= vbCrLf & "#***** COPYRIGHT (c) 2010 Sample Works, ALL RIGHT RESERVED ****************"
        pstr1 &= vbCrLf & "#******************* www.rtool.example ************************************"
        pstr1 &= vbCrLf & "#**************************************************************************"
        pstr1 &= vbCrLf & "Sys.setlocale(""LC_TIME"", ""C"")"
        pstr1 &= vbCrLf & "library(doBy,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(plotrix,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(stringi,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(stringr,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(survival,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(rms,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(nnet,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(car,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "library(mgcv,lib.loc=R.LibLocation)"
        pstr1 &= vbCrLf & "pdfwd<-" & a0.pdfwd & "; pdfht<-" & a0.pdfht
        pstr1 &= vbCrLf & "setwd(""" & fdir & """)"
        pstr1 &= vbCrLf & "load(""" & ssdpath & """)"
        ' When the loaded file holds no object with the expected name, the first object listed by
        ' ls() is bound to that name, so later statements can refer to a single name.
        pstr1 &= vbCrLf & "if (length(which(ls()==""EmpowerStatsR""))==0) EmpowerStatsR<-get(ls()[1])"
        ' Column names are upper-cased, matching the upper-cased names this class writes into
        ' vname and the predictor lists.
        pstr1 &= vbCrLf & "names(EmpowerStatsR)<-toupper(names(EmpowerStatsR))"
        Dim newvarDSTname As String = Replace(a0.wkpath & "\datastep\" & "_tmpnewvardst.dst", "\", "/")
        Dim dtmgLST As String = Replace(a0.wkpath & "\datastep\" & a0.projname & "_datastep.lst", "\", "/")
        ' The folder must exist before R writes the listing and the new-variable file into it.
        If Not IO.Directory.Exists(a0.wkpath & "\datastep\") Then IO.Directory.CreateDirectory(a0.wkpath & "\datastep\")
        Dim menustr As String = ""
        If wrtnewvardst = True Then
            menustr &= vbCrLf & "nvdst.fname<-""" & newvarDSTname & """"
            ' Writing an empty entry with append=FALSE starts the new-variable file afresh, so
            ' later DFMDST calls add to a file cleared for this run.
            menustr &= vbCrLf & "write.table(""" & """, file=nvdst.fname,quote=FALSE,col.names=FALSE,row.names=FALSE,append=FALSE)"
        End If
        ' The attach and sink opened here are closed under the same condition further down, so
        ' they always come in pairs.
        If a0.npopslt > 0 Or a0.nnv > a0.nv Then
            menustr &= vbCrLf & "attach(EmpowerStatsR)"
            menustr &= vbCrLf & "sink(""" & dtmgLST & """)"
        End If
        newvarFunctionsStr = ""
        Dim popsltStep As String = ""
        If a0.npopslt > 0 Then
            str_popslt1 = ""
            For k = 1 To a0.npopslt
                If Trim(a0.popslt(k)) > "" Then
                    ' Field 3 of a selection record is the R condition; each one becomes a 0/1
                    ' column.
                    red = Split(a0.popslt(k), Chr(0))
                    str_popslt1 = red(3)
                    menustr &= vbCrLf & "print(""Create new variable: " & "POPSLT.CRITERIA" & k & """)"
                    menustr &= vbCrLf & "POPSLT.CRITERIA" & k & "<-ifelse((" & str_popslt1 & "),1,0)"
                    If wrtnewvardst = True Then menustr &= vbCrLf & "DFMDST(data.frame(" & "POPSLT.CRITERIA" & k & "), nvdst.fname)"
                    menustr &= vbCrLf & "EmpowerStatsR<-cbind(EmpowerStatsR,POPSLT.CRITERIA" & k & ")"

                    ' Each step is the AND of the previous step and this criterion, so
                    ' POPSLT.STEP3 is 1 only where criteria 1, 2 and 3 all hold.
                    If k > 1 Then
                        menustr &= vbCrLf & "print(""Creating new variable: " & "POPSLT.STEP" & k & """)"
                        menustr &= vbCrLf & "POPSLT.STEP" & k & "<-ifelse((POPSLT.STEP" & k - 1 & "==1 & POPSLT.CRITERIA" & k & "==1),1,0)"
                        If wrtnewvardst = True Then menustr &= vbCrLf & "DFMDST(data.frame(" & "POPSLT.STEP" & k & "), nvdst.fname)"
                        menustr &= vbCrLf & "EmpowerStatsR<-cbind(EmpowerStatsR,POPSLT.STEP" & k & ")"
                    Else
                        menustr &= vbCrLf & "POPSLT.STEP1<-POPSLT.CRITERIA1"
                    End If
                    ' Names of all criteria and step variables are gathered so they can be removed
                    ' from the workspace after they are bound into the data.
                    If popsltStep > "" Then popsltStep = popsltStep & ","
                    popsltStep = popsltStep & "POPSLT.CRITERIA" & k & ",POPSLT.STEP" & k
                End If
            Next k
        End If
        ' Slots nv+1 to nnv hold user-defined variables; each record splits on Chr(0) into name
        ' (0) and formula (3).
        If a0.nnv > a0.nv Then
            For k = a0.nv + 1 To a0.nnv
                If Trim(a0.vtxt(k)) > "" Then
                    red = Split(a0.vtxt(k), Chr(0))
                    ' Formulas starting with "#" are left out of the rm list, so those objects
                    ' stay in the R workspace after the data step.
                    If Mid(Trim(red(3)), 1, 1) <> "#" Then
                        If pstr > "" Then
                            pstr = pstr & "," & red(0)
                        Else
                            pstr = red(0)
                        End If
                    End If
                End If
            Next k
            For k = a0.nv + 1 To a0.nnv
                If Trim(a0.vtxt(k)) > "" Then
                    red = Split(a0.vtxt(k), Chr(0))
                    addNewvarFunctionStr(red(3))
                    menustr &= vbCrLf & "print(""Creating new variable: " & red(0) & """)"
                    ' A formula is run as its ";"-separated statements; blank ones and those
                    ' starting with "#" are skipped, so a leading "#adjusting#..." header written
                    ' by winput575 is dropped while the statements after it run.
                    red1 = Split(red(3), ";")
                    For ih = 0 To UBound(red1)
                        If Trim(red1(ih)) > "" Then
                            If Mid(Trim(red1(ih)), 1, 1) <> "#" Then
                                menustr &= vbCrLf & red1(ih)
                            End If
                        End If
                    Next ih
                    If wrtnewvardst = True Then menustr &= vbCrLf & "DFMDST(data.frame(" & red(0) & "), nvdst.fname)"
                    ' Results-storage formulas (#varstat, #varprofile) do not produce a column, so
                    ' nothing is bound into the data for them.
                    If Trim(red1(0)) <> "#varstat" And Trim(red1(0)) <> "#varprofile" Then menustr &= vbCrLf & "EmpowerStatsR<-cbind(EmpowerStatsR," & red(0) & ")"
                End If
            Next k
        End If
        ' This must come before the label section, which reuses pstr for another purpose.
        If pstr > "" Then menustr &= vbCrLf & "rm(" & pstr & ")"
        If Trim(popsltStep) > "" Then menustr &= vbCrLf & "rm(" & popsltStep & ")"
        If a0.npopslt > 0 Or a0.nnv > a0.nv Then
            menustr &= vbCrLf & "detach(EmpowerStatsR)"
            menustr &= vbCrLf & "sink()"
        End If
        'generate vname, vlabel step
        If wrtvlabel = True Then
            Dim vname, vlabel As String
            ' Labels start with three fixed summary entries; each listed variable then adds its
            ' name and label, and each level code adds a NAME.code entry.
            vname = """_N_"",""_STAT_"",""_TOTAL_"""
            vlabel = """N(%)"",""Statistics"",""Total"""
            Dim first_step As Boolean = False
            For i = 0 To MainFrame.varvw.Items.Count - 1
                pstr = MainFrame.varvw.Items(i).SubItems(1).Text.Trim
                If pstr > "" Then
                    red = Split(a0.vtxt(pstr), Chr(0))
                    ' Records with fewer than six fields carry no label data and are skipped.
                    If UBound(red) < 5 Then GoTo L_30
                    red(4) = red(4).Replace("""", "")
                    red(5) = red(5).Replace("""", "")
                    ' An empty variable label falls back to the name, and empty level labels fall
                    ' back to the level codes in field 2.
                    If red(4).Trim = "" Then red(4) = red(0)
                    If red(5).Trim = "" Then red(5) = red(2)
                    If vname > "" Then
                        vname = vname & ","
                        vlabel = vlabel & ","
                    End If
                    vname = vname & """" & red(0).Trim.ToUpper & """"
                    vlabel = vlabel & """" & red(4).Trim & """"
                    If red(1) > 0 Then
                        red1 = Split(red(2), Chr(9))
                        red2 = Split(red(5), Chr(9))
                        For j = 0 To UBound(red1)
                            ' Non-numeric and negative level codes are skipped, but j still counts
                            ' them, so the factor position j+1 stays aligned with field 2.
                            If IsNumeric(red1(j)) = True AndAlso red1(j) >= 0 Then
                                If vname > "" Then
                                    vname = vname & ","
                                    vlabel = vlabel & ","
                                End If
                                vname = vname & """" & red(0).Trim.ToUpper & "." & Trim(red1(j)) & """"
                                ' For a recoded variable, the level label is taken at run time
                                ' from the R factor levels, since R indexes from 1.
                                If InStr(red(3), ",tmp.newcode)") > 0 Then
                                    vlabel = vlabel & "levels(factor(" & "EmpowerStatsR$" & red(0).Trim.ToUpper & "))[" & j + 1 & "]"
                                Else
                                    vlabel = vlabel & """  " & red2(j).Trim & """"
                                End If
                            End If
                        Next j
                    End If
                    ' Once either accumulated string exceeds 40 characters it is flushed into R;
                    ' the first flush creates the vectors and later ones extend them with c(vname,
                    ' ...).
                    If Len(vname) > 40 Or Len(vlabel) > 40 Then

                        If first_step = False Then
                            menustr &= vbCrLf & "vname<-c(" & vname & ")"
                            menustr &= vbCrLf & "vlabel<-c(" & vlabel & ")"
                        Else
                            menustr &= vbCrLf & "vname<-c(vname," & vname & ")"
                            menustr &= vbCrLf & "vlabel<-c(vlabel," & vlabel & ")"
                        End If
                        first_step = True
                        vname = ""
                        vlabel = ""
                    End If
                End If
L_30:
            Next i
            ' Flushes whatever is left after the loop, with the same create-or-extend rule.
            If vname > "" Then
                If first_step = False Then
                    menustr &= vbCrLf & "vname<-c(" & vname & ")"
                    menustr &= vbCrLf & "vlabel<-c(" & vlabel & ")"
                Else
                    menustr &= vbCrLf & "vname<-c(vname," & vname & ")"
                    menustr &= vbCrLf & "vlabel<-c(vlabel," & vlabel & ")"
                End If
            End If
        End If
        menustr &= vbCrLf & "slt.vname<-c(" & allsubs.getsltvarnamestring() & ")"
        'open output file now
        outFile = New System.IO.StreamWriter(outRFname, append, System.Text.Encoding.GetEncoding(allsubs.rencode))
        outFile.WriteLine(pstr1)
        ' Adds datadst to the list so its definition is written together with the helpers used by
        ' the formulas.
        If wrtnewvardst Then newvarFunctionsStr &= " datadst"
        Dim dtmgstr1 As String = wrtdtmgfunction(newvarFunctionsStr)
        If dtmgstr1.Trim > "" Then
            outFile.WriteLine(dtmgstr1)
            outFile.WriteLine(menustr)
        End If
        outFile.Close()
    End Sub
    ''' <summary>
    ''' For each outcome named in field 0 of vset, stores a new-variable record holding the
    ''' predicted values and, when resdsv ends up empty, a second record holding the residuals.
    ''' Outcomes in field 0 and their paired names in field 1 are matched by position.
    ''' </summary>
    Public Sub winput575(ByVal parm As Object, ByVal vset As Object)
        Dim red6 As String() = Split(parm, Chr(0))
        Dim red7 As String() = Split(vset, Chr(0))
        Dim pstr As String = ""
        ' Field 7 gives the row filter; when it is empty the whole data frame is used as WD1.
        Dim predok As Object = allsubs.txt2Rformula(red7(7), True)
        Dim predsv As String = UCase(Trim(red7(5)))
        Dim Rpredx As String = UCase(Trim(red7(3)))
        Dim red As String() = Split(UCase(red7(0)), " ")
        Dim red_1 As String() = Split(UCase(red7(1)), " ")
        Dim redxf As String = red7(33)
        ' Each "S" in field 25 becomes "1", and the first "1" found marks that some term is
        ' adjusted.
        Dim redsxf As String = Replace(UCase(red7(25)), "S", "1")
        Dim predbtx As String = UCase(Trim(red7(15)))
        Dim resdsv As String = UCase(Trim(red7(6)))
        ' resdsv is kept only when it is numeric and field 15 is set; otherwise it is cleared, and
        ' an empty value is what triggers the residual variable below.
        If IsNumeric(resdsv) = False Or predbtx = "" Then resdsv = ""
        If predok = "" Then
            pstr = "WD1<-EmpowerStatsR;"
        Else
            pstr = "WD1<-EmpowerStatsR[(" & predok & "),];"
        End If
        pstr &= "pr.xx<-c(""" & Replace(Rpredx, " ", """,""") & """);"
        pstr &= "pr.xf<-c(" & Replace(redxf, " ", ",") & ");"
        pstr &= "pr.sxf<-c(" & Replace(redsxf, " ", ",") & ");"
        pstr &= "pr.btx<-c(""" & predsv & """,""" & predbtx & """,""" & resdsv & """);"
        Dim str_comment As String = "#" & Rpredx & "#" & red7(25) & "#" & red7(7) & "#" & predsv & "#" & predbtx & "#" & resdsv & ";"
        Dim kk As Integer
        kk = InStr(1, redsxf, "1") '0 = no adjustment at all
        For tbi = 0 To UBound(red) ' generate both pred and resd together
            Dim vname = red(tbi)
            Dim advname = red_1(tbi)
            Dim vid As Object = allsubs.varname2varid(vname)
            Dim vlbl = Split(a0.vtxt(vid), Chr(0))(4)
            Dim predvar As String = vname & ".PRED"
            Dim resdvar As String = vname & ".RESD"
            ' The leading "#" makes wrtRDataSteps skip this header segment, and the comment string
            ' ends in ";" so it forms its own segment.
            Dim astmt As String = "#adjusting#" & vname & "#" & advname & str_comment
            Dim pstmt As String
            ' The prediction statement also runs getpred and stores pr.list, which the residual
            ' statement reads; when both variables are newly added the predicted one gets the
            ' lower slot and is written first.
            pstmt = astmt & pstr & "pr.list <- getpred(WD1,EmpowerStatsR,pr.xx,pr.xf,pr.sxf,pr.btx,""" & vname & """,""" & advname & """);"
            pstmt &= "rm(WD1,pr.xx,pr.xf,pr.sxf,pr.btx);"
            pstmt &= predvar & " <- pr.list[[1]];"
            Dim vid1 As Integer = 0
            Dim varid As Object = allsubs.varname2varid(predvar)
            ' An existing derived variable (slot above nv) is overwritten in place, a missing one
            ' (-1) gets the next free slot, and a name matching an original variable (1 to nv) is
            ' left unchanged.
            If varid > a0.nv Then
                vid1 = varid
            ElseIf varid = -1 Then
                a0.nnv += 1
                vid1 = a0.nnv
            End If

            If vid1 > 0 Then
                ' Record layout: name, "0", "0", statement, label, then a blank last field, each
                ' separated by Chr(0).
                a0.vtxt(vid1) = predvar & Chr(0) & "0" & Chr(0) & "0" & Chr(0)
                a0.vtxt(vid1) = a0.vtxt(vid1) & pstmt & Chr(0)
                a0.vtxt(vid1) = a0.vtxt(vid1) & vlbl & " predicted"
                a0.vtxt(vid1) = a0.vtxt(vid1) & Chr(0) & " "
                If varid = -1 Then
                    ' Only newly added slots are added to the variable view; overwritten ones are
                    ' already listed.
                    MainFrame.varvw.addNewVariable(vid1, True)
                End If
            End If

            If resdsv = "" Then
                Dim pstmt1 As String
                ' This statement starts without "#", so wrtRDataSteps puts the residual variable
                ' in its rm list, unlike the predicted one.
                pstmt1 = resdvar & " <- pr.list[[2]];"
                vid1 = 0
                varid = allsubs.varname2varid(resdvar)
                If varid > a0.nv Then
                    vid1 = varid
                ElseIf varid = -1 Then
                    a0.nnv += 1
                    vid1 = a0.nnv
                End If

                If vid1 > 0 Then
                    a0.vtxt(vid1) = resdvar & Chr(0) & "0" & Chr(0) & "0" & Chr(0)
                    a0.vtxt(vid1) = a0.vtxt(vid1) & pstmt1 & Chr(0)
                    a0.vtxt(vid1) = a0.vtxt(vid1) & vlbl & " residual"
                    a0.vtxt(vid1) = a0.vtxt(vid1) & Chr(0) & " "
                    If varid = -1 Then
                        MainFrame.varvw.addNewVariable(vid1, True)
                    End If
                End If
            End If
        Next tbi
        MainFrame.trvw.SelectedNode = MainFrame.trvw.Nodes(1).Nodes(1) 'varview
    End Sub
End Class
