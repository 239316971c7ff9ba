Imports System.Reflection
Imports RenvaVex

'The variable jobs on the tests' project (ID, SEX 1=Man 2=Woman, AGE): the list, labels, new variables
'and the outcome distribution of a table list.
Public Class VariableTests
    Private Shared ReadOnly Property Vw As viewVariables
        Get
            Return F.MainFrame.varvw
        End Get
    End Property

    'the project opened, its .ini returned
    Private Shared Function Opened() As String
        SignIn()
        Dim ini As String = WriteProject()
        OpenProject(ini)
        Return ini
    End Function

    'highlights the rows of these variables in MainFrame.varvw, as the user does
    Private Shared Sub Highlight(ParamArray names() As String)
        Vw.SelectedItems.Clear()
        For Each it As ListViewItem In Vw.Items
            If names.Contains(it.SubItems(2).Text.Trim) Then it.Selected = True
        Next
    End Sub

    'the menu item "U_<name>"; the runner's AppDomain has no entry assembly, so when ObjectFinder finds
    'no form the form is made and shown as act2menuItemName's "U" branch does
    Private Shared Function OpenByMenu(ByVal name As String) As Form
        Dim before As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        F.MainFrame.act2menuItemName("U_" & name)
        Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Name = name AndAlso Not before.Contains(x))
        If frm Is Nothing Then
            frm = CType(GetType(a0).Assembly.CreateInstance("RenvaVex." & name), Form)
            frm.Show() : frm.Focus()
        End If
        Return frm
    End Function

    'a0.vtxt(i) with "|" between fields and "\t" for tabs
    Private Shared Function Rec(ByVal i As Integer) As String
        Return Replace(Replace(F.a0.vtxt(i), Chr(0), "|"), vbTab, "\t")
    End Function

    Private Shared Function Names() As String
        Return String.Join(" ", Vw.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text.Trim))
    End Function

    'the project's next save (Project > Save) and the line of the .ini that holds the variable
    Private Shared Function SavedLine(ByVal ini As String, ByVal name As String) As String
        F.MainFrame.act2menuItemName("S_Me_saveproject")
        Return Replace(Replace(File.ReadAllLines(ini).First(Function(l) l.StartsWith(name & Chr(0))), Chr(0), "|"), vbTab, "\t")
    End Function

    '--- 12. the variable list: sort by a column, the distribution in its own window

    <Fact>
    Public Sub VariableListSortsByAColumnAndShowsTheDistributionInItsOwnWindow()
        UI.Run(Sub()
                   Opened()
                   Dim click As MethodInfo = GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                   click.Invoke(Vw, {New ColumnClickEventArgs(2)})
                   Assert.Equal("AGE ID SEX", Names())
                   click.Invoke(Vw, {New ColumnClickEventArgs(2)})
                   Assert.Equal("SEX ID AGE", Names())
                   click.Invoke(Vw, {New ColumnClickEventArgs(0)})
                   Assert.Equal("ID SEX AGE", Names())

                   Highlight("AGE")
                   F.MainFrame.act2menuItemName("S_Me_viewdstvw")
                   Assert.True(F.view_list.Visible)
                   Assert.Same(F.view_list, F.MainFrame.dstvw.Parent)
                   Assert.Equal("AGE  Age in years", F.MainFrame.dstvw.SelectedItems(0).Text)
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
                   Dim frm As view_inputlabel = OpenByMenu("view_inputlabel")
                   Assert.Equal("Select coding for: SEX (1,2)", frm.lblslt.Text)
                   Assert.Equal({"1=Male 2=Female", "1=Female 2=Male", "Treat as continuous variable"}, {frm.rbn1.Text, frm.rbn2.Text, frm.rbn3.Text})
                   Assert.Equal("Sex", frm.txtinput.Text)
                   frm.txtinput.Text = "Sex of subject"
                   frm.rbn1.Checked = True
                   frm.cmdnext.PerformClick()
                   Assert.Equal("SEX|2|1\t2|numeric|Sex of subject|Male \tFemale", Rec(2))
                   Assert.Equal("Sex of subject", Vw.Items(1).SubItems(3).Text)
                   Assert.Equal("ID SEX 1 2 AGE", Names())
                   Assert.Equal("Female", Vw.Items(3).SubItems(3).Text)
                   Assert.Equal("Enter label for: AGE", frm.lblenter.Text)
                   frm.Close()
                   Assert.Equal("SEX|2|1\t2|numeric|Sex of subject|Male \tFemale", SavedLine(ini, "SEX"))
               End Sub)
    End Sub

    '--- 14. new variables

    <Fact>
    Public Sub VarEditAddsACorrectedCopyAndTheNextSaveWritesIt()
        UI.Run(Sub()
                   Dim ini As String = Opened()
                   Highlight("AGE")
                   Dim frm As var_edit = OpenByMenu("var_edit")
                   Assert.Equal("AGE.NEW", frm.lblnewname.Text)
                   frm.txtcond1.Text = ">100"
                   frm.txtnv1.Text = "NA"
                   frm.btnsave.PerformClick()
                   Assert.Equal(4, F.a0.nnv)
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
                   Assert.Equal("AGE.NEW|0|0|AGE.NEW <- ifelse(AGE>0, log(AGE), NA)|Age in years ln transform| ", Rec(4))
                   Assert.Equal("ID SEX AGE AGE.NEW", Names())
               End Sub)
    End Sub

    '--- 15. the outcome distribution of a table list's selected row

    <Fact>
    Public Sub VchgYvarSetsFamilyAndLinkOfTheSelectedOutcome()
        UI.Run(Sub()
                   Opened()
                   Dim lv As New ListView, tbl As New Form 'a table form's outcome list
                   tbl.Controls.Add(lv) : tbl.Show()
                   lv.Items.Add(New ListViewItem({"2", "SEX", "Sex", "2", " ", " "}))
                   lv.Items.Add(New ListViewItem({"3", "AGE", "Age in years", "0", " ", " "}))
                   lv.Items(0).Selected = True
                   F.MainFrame.curLstObj = lv
                   Dim frm As vchg_yvar = OpenByMenu("vchg_yvar")
                   Assert.Equal({"Sex", "binomial", "logit"}, {frm.Text, frm.cbxdist.Text, frm.cbxlink.Text})
                   frm.cbxdist.SelectedItem = "poisson"
                   Assert.Equal("log", frm.cbxlink.Text)
                   frm.btnsave.PerformClick()
                   Assert.Equal({"poisson", "log"}, {lv.Items(0).SubItems(4).Text, lv.Items(0).SubItems(5).Text})
                   Assert.Equal(" ", lv.Items(1).SubItems(4).Text)
                   tbl.Close()
               End Sub)
    End Sub
End Class
