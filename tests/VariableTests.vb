Imports System.Reflection
Imports RenvaVex

'The variable jobs on the tests' project (ID, SEX 1=Man 2=Woman, AGE): the list, labels, new variables
'and the outcome distribution of a table list.
Public Class VariableTests
    ''' <summary>
    ''' Read again on every access rather than cached, so each helper below works on whichever varvw
    ''' the main frame holds at that moment, including after a project is opened.
    ''' </summary>
    Private Shared ReadOnly Property Vw As viewVariables
        Get
            Return F.MainFrame.varvw
        End Get
    End Property

    'the project opened, its .ini returned
    Private Shared Function Opened() As String
        ' Each test starts with these three calls in this order. The returned .ini path lets
        ' SavedLine reread the same file after a save made from the menu.
        SignIn()
        Dim ini As String = WriteProject()
        OpenProject(ini)
        Return ini
    End Function

    'highlights the rows of these variables in MainFrame.varvw, as the user does
    Private Shared Sub Highlight(ParamArray names() As String)
        ' Clearing first keeps rows highlighted by an earlier step of the same test out of the new
        ' selection. Many tests highlight again before each form they open. For example,
        ' Highlight("ID", "AGE") on the three-variable project leaves vvidx as "1 3".
        Vw.SelectedItems.Clear()
        For Each it As ListViewItem In Vw.Items
            ' Column 2 of each row holds the variable name, trimmed the same way Names trims it.
            ' The match is exact and case-sensitive. A name with no row is skipped without an
            ' error.
            If names.Contains(it.SubItems(2).Text.Trim) Then it.Selected = True
        Next
    End Sub

    'a0.vtxt(i) with "|" between fields and "\t" for tabs
    Private Shared Function Rec(ByVal i As Integer) As String
        ' A record keeps its fields apart with Chr(0) and the items of a list field apart with
        ' tabs. The asserts show the fields in order: name, number of codes (0 for continuous),
        ' codes, formula or "numeric", label, code labels. Index 1 is ID, 2 is SEX and 3 is AGE,
        ' so the first new variable lands at 4.
        Return Replace(Replace(F.a0.vtxt(i), Chr(0), "|"), vbTab, "\t")
    End Function

    'a label clicked, as the user renames or picks a variable by name
    Private Shared Sub ClickOn(ByVal c As Control)
        ' OnClick is protected, so it is reached through reflection. Invoking it raises the
        ' control's Click handlers directly, the same as a mouse click, but without any mouse
        ' message.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    'the next InputBox is answered with this text
    Private Shared Sub Typed(ByVal answer As String)
        ' The handler has to be installed before the click that opens the InputBox, because that
        ' click blocks inside the modal loop. UI's timer still ticks in that loop on the same
        ' thread and hands each modal form to OnDialog. The handler stays in place until Typed is
        ' called again or Run ends, so it also answers any later modal form.
        UI.OnDialog = Function(dlg As Form)
                          ' First throws when the dialog has no TextBox, and Run then rethrows
                          ' that as the test's failure.
                          dlg.Controls.OfType(Of TextBox).First().Text = answer
                          ' Clicking the AcceptButton closes the dialog so the blocked InputBox
                          ' call returns with the typed text.
                          CType(dlg.AcceptButton, Button).PerformClick()
                          Return True
                      End Function
    End Sub

    'a derived variable as another project's .ini or R would leave it
    Private Shared Sub AddRecord(ByVal rec As String)
        ' The count goes up first, so the new record takes the next free slot and nnv stays the
        ' index of the last record. addNewVariable is then given that same index to add the row to
        ' the list.
        F.a0.nnv += 1
        ' This is the reverse of Rec's mapping: "|" becomes Chr(0) and a literal "\t" becomes a
        ' tab. A field that needs a real "|" therefore cannot be written through this helper.
        F.a0.vtxt(F.a0.nnv) = Replace(Replace(rec, "|", Chr(0)), "\t", vbTab)
        Vw.addNewVariable(F.a0.nnv, True)
    End Sub

    Private Shared Function Names() As String
        ' Names are joined in row order, so the result shows sorting and any code rows placed
        ' under a variable. After SEX is labelled, for example, the result is "ID SEX 1 2 AGE".
        Return String.Join(" ", Vw.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text.Trim))
    End Function

    'the project's next save (Project > Save) and the line of the .ini that holds the variable
    Private Shared Function SavedLine(ByVal ini As String, ByVal name As String) As String
        ' The save runs through the menu action's name, just as a user's Project > Save does. The
        ' file is then read back in full. The Chr(0) after the name stops "AGE" from matching the
        ' line of "AGE.NEW". First throws when no line matches.
        F.MainFrame.act2menuItemName("S_Me_saveproject")
        Return Replace(Replace(File.ReadAllLines(ini).First(Function(l) l.StartsWith(name & Chr(0))), Chr(0), "|"), vbTab, "\t")
    End Function

    '--- 12. the variable list: sort by a column, the distribution in its own window

    <Fact>
    Public Sub VariableListSortsByAColumnAndShowsTheDistributionInItsOwnWindow()
        ' Every test body runs through UI.Run, so all forms are created and used on the single STA
        ' thread.
        UI.Run(Sub()
                   Opened()
                   ' OnColumnClick is protected, so invoking it through reflection stands in for a
                   ' click on a column header. The first click on the name column sorts up, a
                   ' second click on it sorts down, and column 0 brings back the project order.
                   Dim click As MethodInfo = GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                   click.Invoke(Vw, {New ColumnClickEventArgs(2)})
                   Assert.Equal("AGE ID SEX", Names())
                   click.Invoke(Vw, {New ColumnClickEventArgs(2)})
                   Assert.Equal("SEX ID AGE", Names())
                   click.Invoke(Vw, {New ColumnClickEventArgs(0)})
                   Assert.Equal("ID SEX AGE", Names())

                   Highlight("AGE")
                   ' With only AGE highlighted, the distribution view opens on AGE. The dstvw list
                   ' is moved into the view_list window, and its row text is the name, two spaces,
                   ' then the label.
                   F.MainFrame.act2menuItemName("S_Me_viewdstvw")
                   Assert.True(F.view_list.Visible)
                   Assert.Same(F.view_list, F.MainFrame.dstvw.Parent)
                   Assert.Equal("AGE  Age in years", F.MainFrame.dstvw.SelectedItems(0).Text)
                   ' Selecting the variables node again hides the distribution window.
                   F.MainFrame.nodeVariablesSelected(True)
                   Assert.False(F.view_list.Visible)
               End Sub)
    End Sub

    '--- 13. labels

    <Fact>
    Public Sub LabelsAVariableAndItsCodesAndTheNextSaveWritesThem()
        UI.Run(Sub()
                   Dim ini As String = Opened()
                   Highlight("SEX")
                   ' The prompt lists SEX's codes in brackets. The text box starts with the
                   ' current label "Sex".
                   Dim frm As view_inputlabel = OpenByMenu("view_inputlabel")
                   Assert.Equal("Select coding for: SEX (1,2)", frm.lblslt.Text)
                   Assert.Equal({"1=Male 2=Female", "1=Female 2=Male", "Treat as continuous variable"}, {frm.rbn1.Text, frm.rbn2.Text, frm.rbn3.Text})
                   Assert.Equal("Sex", frm.txtinput.Text)
                   frm.txtinput.Text = "Sex of subject"
                   ' rbn1 picks the preset "1=Male 2=Female". cmdnext then writes the new label
                   ' and both code labels into record 2 at once.
                   frm.rbn1.Checked = True
                   frm.cmdnext.PerformClick()
                   Assert.Equal("SEX|2|1\t2|numeric|Sex of subject|Male\tFemale", Rec(2))
                   Assert.Equal("Sex of subject", Vw.Items(1).SubItems(3).Text)
                   Assert.Equal("ID SEX 1 2 AGE", Names())
                   ' Labelling adds rows "1" and "2" under SEX, so the zero-based row 3 is code 2,
                   ' and its label column shows Female.
                   Assert.Equal("Female", Vw.Items(3).SubItems(3).Text)
                   ' After the write, the form moves on to the row after SEX, which is AGE.
                   Assert.Equal("Enter label for: AGE", frm.lblenter.Text)
                   frm.Close()
                   Assert.Equal("SEX|2|1\t2|numeric|Sex of subject|Male\tFemale", SavedLine(ini, "SEX"))
               End Sub)
    End Sub

    '--- 14. new variables

    <Fact>
    Public Sub VarEditAddsACorrectedCopyAndTheNextSaveWritesIt()
        UI.Run(Sub()
                   Dim ini As String = Opened()
                   Highlight("AGE")
                   Dim frm As var_edit = OpenByMenu("var_edit")
                   ' The default new name is the old name followed by ".NEW".
                   Assert.Equal("AGE.NEW", frm.lblnewname.Text)
                   ' A condition that starts with an operator is put after the old name, so ">100"
                   ' becomes AGE>100 in the correction AGE.NEW[(AGE>100)]<-NA.
                   frm.txtcond1.Text = ">100"
                   frm.txtnv1.Text = "NA"
                   frm.btnsave.PerformClick()
                   Assert.Equal(4, F.a0.nnv)
                   ' The copy is continuous: 0 codes and an empty code list. It keeps AGE's label,
                   ' and its code labels are empty.
                   Assert.Equal("AGE.NEW|0||AGE.NEW<- AGE; AGE.NEW[(AGE>100)]<-NA|Age in years|", Rec(4))
                   Assert.Equal("ID SEX AGE AGE.NEW", Names())
                   Assert.Equal(Rec(4), SavedLine(ini, "AGE.NEW"))
               End Sub)
    End Sub

    <Fact>
    Public Sub VarRecodeAddsARecodedVariable()
        UI.Run(Sub()
                   Opened()
                   Highlight("SEX")
                   Dim frm As var_recode = OpenByMenu("var_recode")
                   ' Row 1 of the new-code list stands for SEX code 2. The context menu item "0"
                   ' gives it new code 0. Row 0 is left alone, so it keeps 1, which gives c(1,0)
                   ' and the sorted codes 0 and 1.
                   frm.lstnewcode.SelectedIndex = 1
                   frm.cms.Items.Cast(Of ToolStripItem).First(Function(x) x.Text = "0").PerformClick()
                   frm.btnsave.PerformClick()
                   Assert.Equal("SEX.NEW|2|0\t1|SEX.NEW<- recodevar(SEX,c(1,2),c(1,0))|Sex NEW|0\t1", Rec(4))
                   Assert.Equal("ID SEX AGE SEX.NEW", Names())
               End Sub)
    End Sub

    <Fact>
    Public Sub VarCategorizeAddsOneVariableForEachCategorization()
        UI.Run(Sub()
                   Opened()
                   Highlight("AGE")
                   Dim frm As var_categorize = OpenByMenu("var_categorize")
                   frm.chkd2.Checked = True
                   frm.chkq4.Checked = True
                   ' Each ticked split is saved as its own record, in the order D2 then Q4, no
                   ' matter the order the boxes were ticked. A split into k groups gets the codes
                   ' 0 to k-1 and rankvar(AGE,k).
                   frm.btnsave.PerformClick()
                   Assert.Equal("AGE.D2|2|0\t1|AGE.D2<- rankvar(AGE,2)|Age in years dichotomous|Low\tHigh", Rec(4))
                   Assert.Equal("AGE.Q4|4|0\t1\t2\t3|AGE.Q4<- rankvar(AGE,4)|Age in years quartiles|Q1\tQ2\tQ3\tQ4", Rec(5))
                   Assert.Equal("ID SEX AGE AGE.D2 AGE.Q4", Names())
               End Sub)
    End Sub

    <Fact>
    Public Sub VarFtransformAddsATransformedVariable()
        UI.Run(Sub()
                   Opened()
                   Highlight("AGE")
                   Dim frm As var_ftransform = OpenByMenu("var_ftransform")
                   frm.chklog.Checked = True
                   frm.btnsave.PerformClick()
                   ' The log is taken only where AGE>0, and NA is used elsewhere. The record has 0
                   ' codes, the codes field "0" and a single space for code labels.
                   Assert.Equal("AGE.NEW|0|0|AGE.NEW <- ifelse(AGE>0, log(AGE), NA)|Age in years ln transform| ", Rec(4))
                   Assert.Equal("ID SEX AGE AGE.NEW", Names())
               End Sub)
    End Sub

    '--- 15. the outcome distribution of a table list's selected row

    <Fact>
    Public Sub VchgYvarSetsFamilyAndLinkOfTheSelectedOutcome()
        UI.Run(Sub()
                   Opened()
                   ' The list is built with the columns a table form's outcome list has: order,
                   ' name, label, number of codes, family, link. Row 0 is SEX with 2 codes and row
                   ' 1 is AGE with 0 codes.
                   Dim lv As New ListView, tbl As New Form 'a table form's outcome list
                   tbl.Controls.Add(lv) : tbl.Show()
                   lv.Items.Add(New ListViewItem({"2", "SEX", "Sex", "2", " ", " "}))
                   lv.Items.Add(New ListViewItem({"3", "AGE", "Age in years", "0", " ", " "}))
                   lv.Items(0).Selected = True
                   ' vchg_yvar reads curLstObj and its selected row, so both must be set before
                   ' the form opens.
                   F.MainFrame.curLstObj = lv
                   Dim frm As vchg_yvar = OpenByMenu("vchg_yvar")
                   ' The form's title is the outcome's label. A 2-code outcome starts with
                   ' binomial and logit.
                   Assert.Equal({"Sex", "binomial", "logit"}, {frm.Text, frm.cbxdist.Text, frm.cbxlink.Text})
                   ' Changing the family resets the link to that family's default, here log for
                   ' poisson.
                   frm.cbxdist.SelectedItem = "poisson"
                   Assert.Equal("log", frm.cbxlink.Text)
                   frm.btnsave.PerformClick()
                   ' The save writes family and link only into columns 4 and 5 of the selected
                   ' row. Row 1 keeps its blank.
                   Assert.Equal({"poisson", "log"}, {lv.Items(0).SubItems(4).Text, lv.Items(0).SubItems(5).Text})
                   Assert.Equal(" ", lv.Items(1).SubItems(4).Text)
                   tbl.Close()
               End Sub)
    End Sub

    '--- the rules the jobs rest on

    'codes labelled one by one when no preset is picked; a categorical variable treated as continuous and back
    <Fact>
    Public Sub CodeLabelsOneByOneAndTheSwitchBetweenCategoricalAndContinuous()
        UI.Run(Sub()
                   Opened()
                   Highlight("SEX")
                   Dim frm As view_inputlabel = OpenByMenu("view_inputlabel")
                   ' cmdClear drops the preset. cmdnext then asks for each code's label in turn,
                   ' instead of writing them all at once.
                   frm.cmdClear.PerformClick()
                   frm.cmdnext.PerformClick()
                   Assert.Equal("Enter label for: SEX = 1", frm.lblenter.Text)
                   ' The text box starts with the code's stored label, "Man" from the project's
                   ' data.
                   Assert.Equal("Man", frm.txtinput.Text)
                   frm.txtinput.Text = "Male"
                   frm.cmdnext.PerformClick()
                   Assert.Equal("Enter label for: SEX = 2", frm.lblenter.Text)
                   frm.txtinput.Text = "Female"
                   frm.cmdnext.PerformClick()
                   Assert.Equal("SEX|2|1\t2|numeric|Sex|Male\tFemale", Rec(2))
                   Assert.Equal("ID SEX 1 2 AGE", Names())
                   ' Once the last code is labelled, the record is written and the form moves on
                   ' to AGE.
                   Assert.Equal("Enter label for: AGE", frm.lblenter.Text)
                   frm.Close()

                   Highlight("SEX")
                   frm = OpenByMenu("view_inputlabel")
                   Assert.True(frm.rbn1.Checked) 'the stored coding is the preset "1=Male 2=Female"
                   ' rbn3 sets the code count to 0. It keeps the codes and code labels in the
                   ' record, which lets the switch back restore the count of 2. Column 4 of the
                   ' variable's row shows that count.
                   frm.rbn3.Checked = True       '"Treat as continuous variable"
                   frm.cmdexit.PerformClick()
                   Assert.Equal("SEX|0|1\t2|numeric|Sex|Male\tFemale", Rec(2))
                   Assert.Equal("0", Vw.Items(1).SubItems(4).Text)

                   Highlight("SEX")
                   frm = OpenByMenu("view_inputlabel")
                   ' When the variable is continuous, rbn1's text becomes the way back to
                   ' categorical.
                   Assert.Equal("Treat as categorical variable", frm.rbn1.Text)
                   frm.rbn1.Checked = True
                   frm.cmdexit.PerformClick()
                   Assert.Equal("SEX|2|1\t2|numeric|Sex|Male\tFemale", Rec(2))
                   Assert.Equal("2", Vw.Items(1).SubItems(4).Text)

                   'codes found by "To search" have blank code labels: the codes stand for them
                   AddRecord("AGE.NEW|2|1\t2|AGE.NEW <- matchStr(""4"",AGE)|Age in years matched 4| ")
                   ' AGE.NEW's code labels are a single blank, so the prompt for code 1 starts
                   ' with the code itself, "1".
                   Highlight("AGE.NEW")
                   frm = OpenByMenu("view_inputlabel")
                   Assert.Equal("Select coding for: AGE.NEW (1,2)", frm.lblslt.Text)
                   frm.cmdClear.PerformClick()
                   frm.cmdnext.PerformClick()
                   Assert.Equal("Enter label for: AGE.NEW = 1", frm.lblenter.Text)
                   Assert.Equal("1", frm.txtinput.Text)
                   frm.Close()
               End Sub)
    End Sub

    'a new name never takes an existing one: the next free default, a counter at save, a refused rename
    <Fact>
    Public Sub NewNamesNeverTakeAnExistingName()
        UI.Run(Sub()
                   Opened()
                   Highlight("AGE")
                   Dim ed As var_edit = OpenByMenu("var_edit")
                   ' With chkoutlier as the only tick, two rules are written: one setting values
                   ' below the mean minus 3 SD to NA, and one for values above the mean plus 3 SD.
                   ed.chkoutlier.Checked = True 'alone it takes both SD rules
                   ed.btnsave.PerformClick()
                   Assert.Equal("AGE.NEW|0||AGE.NEW<- AGE;tmp.mean<-mean(AGE.NEW,na.rm=TRUE); tmp.sd<-sd(AGE.NEW,na.rm=TRUE);AGE.NEW[(AGE.NEW<tmp.mean-3*tmp.sd & !is.na(AGE.NEW))]<-NA;AGE.NEW[(AGE.NEW>tmp.mean+3*tmp.sd & !is.na(AGE.NEW))]<-NA|Age in years|", Rec(4))

                   Highlight("AGE")
                   Dim ft As var_ftransform = OpenByMenu("var_ftransform")
                   ' AGE.NEW is taken by now, so the default name gets the counter 1.
                   Assert.Equal("AGE.NEW1", ft.lblnewname.Text)
                   ' The rename check ignores case, so "sex" is refused because of SEX. A message
                   ' is shown and the old name is kept.
                   Typed("sex")
                   ClickOn(ft.lblnewname)
                   Assert.Equal({"Variable name exist, please rename it!"}, UI.Messages)
                   Assert.Equal("AGE.NEW1", ft.lblnewname.Text)
                   ' Accepted names are put in capitals, with "_" turned into ".", so "age_abs"
                   ' becomes AGE.ABS.
                   Typed("age_abs")
                   ClickOn(ft.lblnewname)
                   Assert.Equal("AGE.ABS", ft.lblnewname.Text)
                   ft.chkabs.Checked = True
                   ft.btnsave.PerformClick()
                   Assert.Equal("AGE.ABS <- abs(AGE)", Split(F.a0.vtxt(5), Chr(0))(3))

                   'a name taken after the form opened gets a counter at save
                   Highlight("AGE")
                   Dim ca As var_categorize = OpenByMenu("var_categorize")
                   ' AGE.D2 is added after the form opened with AGE.D2 as its default name. The
                   ' save therefore adds the counter 1. Record 6 is the added AGE.D2, and AGE.D21
                   ' lands at 7.
                   AddRecord("AGE.D2|0|0|AGE.D2<- AGE|x| ")
                   ca.chkd2.Checked = True
                   ca.btnsave.PerformClick()
                   Assert.StartsWith("AGE.D21|2|0\t1|AGE.D21<- rankvar(AGE,2)|", Rec(7))
               End Sub)
    End Sub

    'with several variables highlighted the "*" of the new name stands for each of them
    <Fact>
    Public Sub SeveralHighlightedVariablesEachGetTheirOwnNewVariables()
        UI.Run(Sub()
                   Opened()
                   Highlight("ID", "AGE")
                   Assert.Equal("1 3", F.a0.vvidx)
                   Dim ed As var_edit = OpenByMenu("var_edit")
                   ' With two variables highlighted, "*" stands for each of them in both the old
                   ' and the new name.
                   Assert.Equal({"*", "*.NEW"}, {ed.lbloldname.Text, ed.lblnewname.Text})
                   ' With both percentile ticks set, the outlier rules come out as the 1st and
                   ' 99th percentile cuts (quantile type 8), with no SD rules. Records 4 and 5 are
                   ' ID.NEW and AGE.NEW.
                   ed.chknpct1.Checked = True : ed.chknpct2.Checked = True : ed.chkoutlier.Checked = True
                   ed.btnsave.PerformClick()
                   Assert.Equal("ID.NEW|0||ID.NEW<- ID;tmp.pctlow<-quantile(ID.NEW,probs=0.01,type=8,na.rm=TRUE);ID.NEW[(ID.NEW<tmp.pctlow & !is.na(ID.NEW))]<-NA;tmp.pctupp<-quantile(ID.NEW,probs=0.99,type=8,na.rm=TRUE);ID.NEW[(ID.NEW>tmp.pctupp & !is.na(ID.NEW))]<-NA|Subject id|", Rec(4))
                   Assert.StartsWith("AGE.NEW|0||AGE.NEW<- AGE;tmp.pctlow", Rec(5))

                   'the date split makes its parts for every variable
                   Highlight("ID", "AGE")
                   Dim ft As var_ftransform = OpenByMenu("var_ftransform")
                   ft.chkdate2ymd.Checked = True
                   ft.cbxdatefmt.Text = "1999-1-21"
                   ' txtformula names the parts to keep. The split writes one record per part and
                   ' variable: ID's Y and W at 6 and 7, then AGE's at 8 and 9. The prefix is NEW1
                   ' because ID.NEW and AGE.NEW exist.
                   ft.txtformula.Text = "Y, W"
                   ft.btnsave.PerformClick()
                   Assert.Equal("ID.NEW1.Y|0|0|tmp <- date2ymdhns(ID,""%Y-%m-%d"")[,gsub("" "", """",c(""Y"",""W""))]; tmp<-cbind(tmp,NA);ID.NEW1.Y <- tmp[,1];|Year of Subject id| ", Rec(6))
                   ' The weekday part gets 7 codes, 0 to 6, labelled Sunday to Saturday. The year
                   ' part stays continuous.
                   Assert.Equal("ID.NEW1.W|7|0\t1\t2\t3\t4\t5\t6|ID.NEW1.W <- tmp[,2];|Day of week|Sunday\tMonday\tTuesday\tWednesday\tThursday\tFriday\tSaturday", Rec(7))
                   Assert.StartsWith("AGE.NEW1.Y|0|0|tmp <- date2ymdhns(AGE,", Rec(8))
                   Assert.StartsWith("AGE.NEW1.W|7|", Rec(9))

                   'picking one of them by name names the new variable after it
                   Highlight("ID", "AGE")
                   ft = OpenByMenu("var_ftransform")
                   Typed("age")
                   ' Typing "age" in the old-name prompt narrows the job to AGE. The label then
                   ' shows AGE.NEW, but AGE.NEW exists, so the save writes AGE.NEW1, and only one
                   ' record is added (nnv 10).
                   ClickOn(ft.lbloldname)
                   Assert.Equal("AGE.NEW", ft.lblnewname.Text)
                   ft.chkabs.Checked = True
                   ft.btnsave.PerformClick()
                   Assert.Equal("AGE.NEW1 <- abs(AGE)", Split(F.a0.vtxt(10), Chr(0))(3))
                   Assert.Equal(10, F.a0.nnv)

                   'segments of each variable at its own cut point variable
                   Highlight("ID", "AGE")
                   Dim ca As var_categorize = OpenByMenu("var_categorize")
                   ca.txtcutpoints.Text = "40"
                   ca.chkcutpoints.Checked = True
                   ca.chksegments.Checked = True
                   ' Each variable gets a .CS record and one segment per interval: ID at 11 to 13,
                   ' AGE at 14 to 16. A segment is the distance from the cut point, taken only
                   ' inside its interval.
                   ca.btnsave.PerformClick()
                   Assert.Equal("ID.CS|2|0\t1|ID.CS<- 0+(ID>=40);ID.CS[is.na(ID)]<-NA|Subject id categories|<40\t>=40", Rec(11))
                   Assert.Equal("ID.CS.SEG1|0|0|ID.CS.SEG1 <- (ID<40)*(ID-40); ID.CS.SEG1[is.na(ID)]<-NA|Subject id segment 1| ", Rec(12))
                   Assert.Equal("ID.CS.SEG2|0|0|ID.CS.SEG2 <- (ID>=40)*(ID-40); ID.CS.SEG2[is.na(ID)]<-NA|Subject id segment 2| ", Rec(13))
                   Assert.Equal("AGE.CS.SEG2|0|0|AGE.CS.SEG2 <- (AGE>=40)*(AGE-40); AGE.CS.SEG2[is.na(AGE)]<-NA|Age in years segment 2| ", Rec(16))

                   'codes are recoded together only when the variables share them
                   Highlight("SEX", "AGE")
                   ' SEX and AGE have different codes, so the recode form shows a message and is
                   ' disposed instead of opening.
                   Assert.True(OpenByMenu("var_recode").IsDisposed)
                   Assert.Equal({"Original coding not same, please only selct one variable!"}, UI.Messages)

                   'more than 51 highlighted variables
                   For k As Integer = 1 To 52
                       ' These records take slots 17 to 68, after the ones the steps above added.
                       AddRecord("S" & k & "|2|1\t2|S" & k & "<- SEX|Sex|Man\tWoman")
                   Next
                   Highlight(Enumerable.Range(1, 52).Select(Function(k) "S" & k).ToArray())
                   ' With 52 variables highlighted, each of the three forms shows "*" as the old
                   ' name.
                   Assert.Equal("*", CType(OpenByMenu("var_categorize"), var_categorize).lbloldvname.Text)
                   Assert.Equal("*", CType(OpenByMenu("var_ftransform"), var_ftransform).lbloldname.Text)
                   Assert.Equal("*", CType(OpenByMenu("var_recode"), var_recode).lbloldname.Text)
               End Sub)
    End Sub

    'cut points: spaces and empty entries dropped, sorted as numbers (up for > and >=, down for < and <=)
    <Fact>
    Public Sub CutPointsAreCleanedAndSortedAsNumbers()
        UI.Run(Sub()
                   Opened()
                   Highlight("AGE")
                   Dim ca As var_categorize = OpenByMenu("var_categorize")
                   ca.txtcutpoints.Text = "140, 90"
                   ca.chkcutpoints.Checked = True
                   ca.chksegments.Checked = True
                   ca.btnsave.PerformClick()
                   ' Cut points are sorted up for ">=", so "140, 90" gives 90 then 140. The
                   ' category is 0 plus one for each cut reached, which gives 3 codes.
                   Assert.Equal("AGE.CS|3|0\t1\t2|AGE.CS<- 0+(AGE>=90)+(AGE>=140);AGE.CS[is.na(AGE)]<-NA|Age in years categories|<90\t>=90, <140\t>=140", Rec(4))
                   Assert.Equal("AGE.CS.SEG1 <- (AGE<90)*(AGE-90); AGE.CS.SEG1[is.na(AGE)]<-NA", Split(F.a0.vtxt(5), Chr(0))(3))
                   ' A middle segment is limited on both sides and measured from its lower cut,
                   ' 90. The first segment is also measured from 90, and the last one from 140.
                   Assert.Equal("AGE.CS.SEG2 <- ((AGE>=90)*(AGE<140))*(AGE-90); AGE.CS.SEG2[is.na(AGE)]<-NA", Split(F.a0.vtxt(6), Chr(0))(3))
                   Assert.Equal("AGE.CS.SEG3 <- (AGE>=140)*(AGE-140); AGE.CS.SEG3[is.na(AGE)]<-NA", Split(F.a0.vtxt(7), Chr(0))(3))

                   Highlight("AGE")
                   ca = OpenByMenu("var_categorize")
                   ca.cbxcutpoints.Text = "<"
                   ca.txtcutpoints.Text = "40,, 60"
                   ClickOn(ca.lblcodecutpoints)
                   ' For "<" the points are sorted down, and the empty entry between the commas is
                   ' dropped. The label then shows which code each interval gets.
                   Assert.Equal("60,40", ca.txtcutpoints.Text)
                   Assert.Equal("Code 0: >=60; 1: >=40, <60; 2: <40", ca.lblcodecutpoints.Text)
                   ' "6O" contains a letter, not a digit. The check shows the message and empties
                   ' the box.
                   ca.txtcutpoints.Text = "40,6O"
                   ClickOn(ca.lblcodecutpoints)
                   Assert.Equal({"Cut points must be numeric!"}, UI.Messages)
                   Assert.Equal("", ca.txtcutpoints.Text)
                   ca.Close()
               End Sub)
    End Sub

    'a percentile split: code 1 is the chosen comparison; a stratum makes the ranks within its groups
    <Fact>
    Public Sub PercentileSplitAndRanksWithinAStratum()
        UI.Run(Sub()
                   Opened()
                   Highlight("AGE")
                   Dim ca As var_categorize = OpenByMenu("var_categorize")
                   ' The percentile split starts at ">=" with 90, and its default name follows the
                   ' percentile.
                   Assert.Equal({">=", "AGE.P90"}, {ca.cbxpctl.Text, ca.lblnewnamepctl.Text})
                   ca.chkpctl.Checked = True
                   ca.txtrefpopulation.Text = "SEX==1"
                   ca.lblstvar.Text = "SEX"
                   ca.chkd2.Checked = True
                   ca.btnsave.PerformClick()
                   Assert.Equal("AGE.D2|2|0\t1|AGE.D2<- rankbygroup(AGE,SEX,2)|Age in years dichotomous|Low\tHigh", Rec(4))
                   ' txtrefpopulation limits the reference group to AGE[(SEX==1)]. The stratum in
                   ' lblstvar turns rankvar into rankbygroup for the D2 split, which is saved
                   ' first at 4.
                   Assert.Equal("AGE.P90|2|0\t1|AGE.P90<- groupvarbypctl(AGE,AGE[(SEX==1)],0.9,0)|Age in years dichotomized|< 90 percentile\t>= 90 percentile", Rec(5))

                   Highlight("AGE")
                   ca = OpenByMenu("var_categorize")
                   ' Setting 25 in the box switches the comparison to "<" and renames the variable
                   ' AGE.P25. The last argument of groupvarbypctl follows the comparison: 0 for
                   ' ">=" and 3 for "<".
                   ca.txtpctl.Text = "25"
                   Assert.Equal({"<", "AGE.P25"}, {ca.cbxpctl.Text, ca.lblnewnamepctl.Text})
                   ca.chkpctl.Checked = True
                   ca.btnsave.PerformClick()
                   ' Code 1 is always the chosen comparison, so "< 25 percentile" comes second in
                   ' the code labels.
                   Assert.Equal("AGE.P25|2|0\t1|AGE.P25<- groupvarbypctl(AGE,AGE,0.25,3)|Age in years dichotomized|>= 25 percentile\t< 25 percentile", Rec(6))
               End Sub)
    End Sub

    'a condition typed after the name, or a whole one from the condition builders; no value, no change
    <Fact>
    Public Sub CorrectionConditionsTypedOrBuilt()
        UI.Run(Sub()
                   Opened()
                   Highlight("AGE")
                   Dim ed As var_edit = OpenByMenu("var_edit")
                   ' A condition that starts with "(" is used whole instead of being put after the
                   ' name. cond2 has no new value, so it adds nothing. chkna3 adds is.na(AGE),
                   ' with 0 as its value.
                   ed.txtcond1.Text = "(!is.na(SEX) & (SEX==1))" 'as cond_range leaves it
                   ed.txtnv1.Text = "NA"
                   ed.txtcond2.Text = "==999"
                   ed.chkna3.Checked = True
                   ed.txtnv3.Text = "0"
                   ed.btnsave.PerformClick()
                   Assert.Equal("AGE.NEW<- AGE; AGE.NEW[((!is.na(SEX) & (SEX==1)))]<-NA; AGE.NEW[(is.na(AGE))]<-0", Split(F.a0.vtxt(4), Chr(0))(3))

                   Highlight("AGE")
                   ed = OpenByMenu("var_edit")
                   ' A new value with no condition adds no record. nnv stays 4, and the form stays
                   ' open.
                   ed.txtnv1.Text = "0"
                   ed.btnsave.PerformClick()
                   Assert.Equal(4, F.a0.nnv)
                   Assert.True(ed.Visible)
                   ed.Close()
               End Sub)
    End Sub

    'new codes: NA is no code, a code given twice is one code, text codes are quoted
    <Fact>
    Public Sub RecodedCodesAreCountedOnce()
        UI.Run(Sub()
                   Opened()
                   AddRecord("GRP|3|a\tb\tc|GRP<- AGE|Group|a\tb\tc")
                   Highlight("GRP")
                   Dim rc As var_recode = OpenByMenu("var_recode")
                   ' ClearSelected comes first so the menu's code goes only to the given row.
                   Dim pick = Sub(row As Integer, code As String)
                                  rc.lstnewcode.ClearSelected()
                                  rc.lstnewcode.SelectedIndex = row
                                  rc.cms.Items.Cast(Of ToolStripItem).First(Function(x) x.Text = code).PerformClick()
                              End Sub
                   pick(1, "a")
                   pick(2, "b")
                   rc.btnsave.PerformClick()
                   ' Text codes are quoted. Giving "a" to two old codes makes it one new code, so
                   ' the count is 2: a and b.
                   Assert.Equal("GRP.NEW|2|a\tb|GRP.NEW<- recodevar(GRP,c(""a"",""b"",""c""),c(""a"",""a"",""b""))|Group NEW|a\tb", Rec(5))

                   Highlight("GRP")
                   rc = OpenByMenu("var_recode")
                   pick(1, "NA")
                   rc.btnsave.PerformClick()
                   ' NA is not counted as a code, so only a and c remain.
                   Assert.Equal("GRP.NEW1|2|a\tc|GRP.NEW1<- recodevar(GRP,c(""a"",""b"",""c""),c(""a"",NA,""c""))|Group NEW|a\tc", Rec(6))

                   'each group gets the median of a continuous variable
                   Highlight("SEX")
                   rc = OpenByMenu("var_recode")
                   rc.chkgrpstat.Checked = True
                   rc.lstall.SelectedItem = "AGE"
                   rc.btnsave.PerformClick()
                   ' The median of AGE in each SEX group, rounded to 3 places, becomes that
                   ' group's new code.
                   Assert.Equal("SEX.NEW|2|0\t1|tmp.newcode <- round(tapply(AGE,SEX,median),3);SEX.NEW<- recodevar(SEX,c(1,2),tmp.newcode);rm(tmp.newcode)|Sex NEW|0\t1", Rec(7))

                   'every code to missing; a dot among the new codes is NA and leaves the other codes numbers; more than 20 new codes
                   Highlight("SEX")
                   rc = OpenByMenu("var_recode")
                   pick(0, "NA") : pick(1, "NA")
                   rc.btnsave.PerformClick()
                   ' When every code is NA, the count is 1 and the codes field is "NA".
                   Assert.Equal("SEX.NEW1|1|NA|SEX.NEW1<- recodevar(SEX,c(1,2),c(NA,NA))|Sex NEW|NA", Rec(8))
                   AddRecord("DOT|3|1\t.\t2|DOT<- AGE|Dotted|1\t.\t2")
                   Highlight("DOT")
                   rc = OpenByMenu("var_recode")
                   ' "." among the new codes is written as NA. The other codes stay unquoted
                   ' numbers, so only code 2 is counted.
                   pick(0, ".")
                   rc.btnsave.PerformClick()
                   Assert.StartsWith("DOT.NEW|1|2|", Rec(10))
                   Assert.EndsWith(",c(NA,NA,2))|Dotted NEW|2", Rec(10))
                   Dim codes As String = String.Join("\t", Enumerable.Range(1, 22))
                   AddRecord("MANY|22|" & codes & "|MANY<- AGE|Many|" & codes)
                   Highlight("MANY")
                   CType(OpenByMenu("var_recode"), var_recode).btnsave.PerformClick()
                   ' With 22 codes the new codes come out in text order, so 10 and 11 follow 1.
                   Assert.StartsWith("MANY.NEW|22|1\t10\t11", Rec(12))
               End Sub)
    End Sub

    'only the ticked option counts, with the settings beside it
    <Fact>
    Public Sub FtransformAppliesTheTickedOptionWithItsSettings()
        UI.Run(Sub()
                   Opened()
                   ' The helper ticks an option found by control name, lets setup adjust the form,
                   ' saves, and returns the right side of " <- " in the last record's formula. If
                   ' no record was added, it returns "".
                   Dim expr = Function(opt As String, setup As Action(Of var_ftransform)) As String
                                  Highlight("AGE")
                                  Dim ft As var_ftransform = OpenByMenu("var_ftransform")
                                  CType(ft.Controls.Find(opt, True)(0), CheckBox).Checked = True
                                  setup(ft)
                                  Dim n As Integer = F.a0.nnv
                                  ft.btnsave.PerformClick()
                                  If F.a0.nnv = n Then Return ""
                                  Return Split(Split(F.a0.vtxt(F.a0.nnv), Chr(0))(3), " <- ")(1)
                              End Function
                   ' With chklog and chksqrt both ticked, the saved formula is the square root,
                   ' guarded by AGE>=0.
                   Assert.Equal("ifelse(AGE>=0, sqrt(AGE), NA)", expr("chklog", Sub(ft) ft.chksqrt.Checked = True))
                   ' Unticking the only ticked option leaves nothing to save.
                   Assert.Equal("", expr("chksqrt", Sub(ft) ft.chksqrt.Checked = False))
                   Assert.Equal("round(AGE,digit=1)", expr("chkround", Sub(ft) Return))
                   'in days, even when a date lies within a day of the origin
                   Assert.Equal("round(as.numeric(strptime(AGE,""%Y-%m-%d"")-strptime(""1899-12-30"",""%Y-%m-%d""),units=""days""),1)",
                                expr("chkdate2num", Sub(ft) ft.cbxdatefmt.Text = "1999-1-21"))
                   ' A value shorter than 6 characters is padded on the left with zeros up to 6.
                   Assert.Equal("paste(substr(rep(paste(rep(""0"", 6), collapse = """"), length(AGE)), 1, pmax(nchar(AGE),6) - nchar(AGE)), AGE, sep = """")", expr("chk2str", Sub(ft) Return))
                   Assert.Equal("1+(5-1)*scale(AGE,center=min(AGE,na.rm=TRUE),scale=diff(range(AGE,na.rm=TRUE)))",
                                expr("chkrescale", Sub(ft)
                                                       ft.txtrescale0.Text = "1" : ft.txtrescale1.Text = "5"
                                                   End Sub))
                   Assert.Equal("zscorevname(""AGE"", """", c(50), c(10), ""SEX=='M'"", c())",
                                expr("chkzscore", Sub(ft)
                                                      ' In the reference condition a single "=" becomes
                                                      ' "==", and double quotes become single quotes.
                                                      ft.txtzsmean.Text = "50" : ft.txtzssd.Text = "10" : ft.txtzsref.Text = "SEX=""M"""
                                                  End Sub))
               End Sub)
    End Sub

    '"To search" needs R for the codes found: the data step and the batch that runs it are written
    <Fact>
    Public Sub FtransformToSearchWritesTheDataStepForR()
        UI.Run(Sub()
                   Opened()
                   Highlight("AGE")
                   Dim ft As var_ftransform = OpenByMenu("var_ftransform")
                   ft.chkfindStr.Checked = True
                   ft.txt2find.Text = "4"
                   'the data step for R is written and R started: here the batch file cannot run
                   Assert.IsType(Of ComponentModel.Win32Exception)(Record.Exception(Sub() ft.btnsave.PerformClick()))
                   Assert.Equal("AGE.NEW|1|1|AGE.NEW <- matchStr(""4"",AGE,pre="""", suf= """", blank=""0"")|Age in years matched 4| ", Rec(4))
                   Assert.StartsWith("R.Version4RUN<-343;", File.ReadAllText(Path.Combine(F.a0.wkpath, "datastep", "_tmpnewvardst.R")))
                   ' The batch file runs R CMD BATCH on the written step, and its log goes to the
                   ' same datastep folder.
                   Assert.EndsWith("R CMD BATCH --vanilla """ & F.a0.wkpath & "\datastep\_tmpnewvardst.R"" """ & F.a0.wkpath & "\datastep\_tmpnewvardst.log""",
                                   File.ReadAllText(F.a0.myPath0 & "\R.bat").TrimEnd())
               End Sub)
    End Sub

    'the families of the list and their default links; one change for every outcome
    <Fact>
    Public Sub VchgYvarAcceptsEveryListedFamily()
        UI.Run(Sub()
                   Opened()
                   Dim lv As New ListView, tbl As New Form
                   tbl.Controls.Add(lv) : tbl.Show()
                   lv.Items.Add(New ListViewItem({"2", "SEX", "Sex", "2", " ", " "}))
                   lv.Items.Add(New ListViewItem({"3", "AGE", "Age in years", "0", " ", " "}))
                   F.MainFrame.curLstObj = lv
                   Dim change = Function(row As Integer, family As String) As vchg_yvar
                                    lv.SelectedItems.Clear()
                                    lv.Items(row).Selected = True
                                    Dim frm As vchg_yvar = OpenByMenu("vchg_yvar")
                                    frm.cbxdist.Text = family
                                    Return frm
                                End Function
                   Dim y As vchg_yvar = change(1, "Gamma")
                   ' A continuous outcome with Gamma gets a note and the link inverse.
                   Assert.Equal({"is a continuous", "inverse"}, {Left(y.txtmsg.Text, 15), y.cbxlink.Text})
                   y.cbxlink.Text = "log"
                   ' The save asks a question in a message box. UI's timer answers it with the
                   ' queued No, and the change is still written.
                   UI.Answers.Enqueue(DialogResult.No)
                   y.btnsave.PerformClick()
                   Assert.Equal({"Gamma", "log"}, {lv.Items(1).SubItems(4).Text, lv.Items(1).SubItems(5).Text})

                   y = change(0, "quasi")
                   ' quasi starts with the link identity.
                   Assert.Equal("identity", y.cbxlink.Text)
                   y.btnsave.PerformClick()
                   Assert.Equal({"quasi", "identity"}, {lv.Items(0).SubItems(4).Text, lv.Items(0).SubItems(5).Text})

                   y = change(0, "nb:negative binomial")
                   ' "nb:negative binomial" is stored as "nb". chkforall writes the family and
                   ' link into every row, not just the selected one.
                   y.chkforall.Checked = True
                   y.btnsave.PerformClick()
                   Assert.Equal({"nb", "log", "nb", "log"}, {lv.Items(0).SubItems(4).Text, lv.Items(0).SubItems(5).Text, lv.Items(1).SubItems(4).Text, lv.Items(1).SubItems(5).Text})

                   y = change(0, "weibull")
                   ' A family outside the list is refused with a message, and row 0 keeps nb.
                   y.btnsave.PerformClick()
                   Assert.Equal("invalid distribution", UI.Messages.Last())
                   Assert.Equal("nb", lv.Items(0).SubItems(4).Text)
                   y.Close() : tbl.Close()
               End Sub)
    End Sub
End Class
