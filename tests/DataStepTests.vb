Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

'The data steps (d3_dtadd, d4_mvar2mobs, d5_mobs2mvar, d8_varstat) as the server's menu items open them,
'and the condition builders (cond_*) as sltcondition opens them.
Public Class DataStepTests
    ''' <summary>
    ''' Drives the data-step forms and the condition dialogs through their event handlers inside
    ''' UI.Run, with a project opened by OpenTestProject. It checks what each step saves in F.a0
    ''' (strtdtitle, strtdparm, strtdvset, ndtmg), the files it writes and the request it sends.
    ''' Clicks and drops are raised by reflection on the controls' protected On... methods. Modal
    ''' dialogs are answered through UI.OnDialog by Once, Typing and Picking. Requests swaps the
    ''' browser's host for the Engine recorder so sent URLs can be read. The saved records separate
    ''' fields with z, as Rec builds them.
    ''' </summary>
    Private Shared ReadOnly z As String = Chr(0)

#Region " helpers "
    'signed in with PROJ1 open; the R package list of the forms is there, so nothing is downloaded
    Private Shared Sub OpenTestProject()
        SignIn()
        OpenProject(WriteProject())
        File.WriteAllText(F.a0.msdpath & "\xfidPackagesR343.txt", "")
    End Sub

    'a server menu item such as U_41_d3_dtadd: the new step form docked in MainFrame
    Private Shared Function OpenStep(ByVal item As String) As Object
        ' The form is read back from curFormObj right after the menu action, and callers cast it
        ' to the step type they expect.
        F.MainFrame.act2menuItemName(item)
        Return F.MainFrame.curFormObj
    End Function

    ''' <summary>
    ''' Joins fields with Chr(0), the field separator of the strtd* records the tests compare.
    ''' </summary>
    Private Shared Function Rec(ByVal ParamArray fields() As String) As String
        Return Join(fields, z)
    End Function

    'Mono has no browser engine; in its place in a WebBrowser a recorder keeps the pages asked for
    Private Class Engine
        Inherits RealProxy
        ''' <summary>
        ''' urls is the list Requests returns, and the navigation proxy shares it, so a Go on either
        ''' object lands in the same list. nav is what the host returns as its Navigation.
        ''' </summary>
        Private ReadOnly urls As List(Of String), nav As Object
        Public Sub New(ByVal t As Type, ByVal urls As List(Of String), Optional ByVal nav As Object = Nothing)
            MyBase.New(t)
            Me.urls = urls : Me.nav = nav
        End Sub
        ''' <summary>
        ''' Answers every call on the proxied interface. The Navigation getter yields nav, and Go
        ''' records its first argument. A method with a value-type result gets that type's default
        ''' (0, False); Void counts as a value type and is excluded, so void methods and reference
        ''' results get Nothing.
        ''' </summary>
        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim m As IMethodCallMessage = msg, r As Object = Nothing
            Dim t As Type = CType(m.MethodBase, MethodInfo).ReturnType
            If m.MethodName = "get_Navigation" Then
                r = nav
            ElseIf m.MethodName = "Go" Then
                urls.Add(CStr(m.InArgs(0)))
            ElseIf t.IsValueType AndAlso t IsNot GetType(Void) Then
                r = Activator.CreateInstance(t)
            End If
            Return New ReturnMessage(r, Nothing, 0, m.LogicalCallContext, m)
        End Function
    End Class
    ''' <summary>
    ''' Puts an Engine proxy of the field's own type into the WebBrowser's private webHost field,
    ''' runs a, and returns every URL sent meanwhile. The Finally restores the old host even when a
    ''' throws.
    ''' </summary>
    Private Shared Function Requests(ByVal wb As WebBrowser, ByVal a As Action) As List(Of String)
        Dim urls As New List(Of String)
        Dim host As FieldInfo = GetType(WebBrowserBase).GetField("webHost", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The navigation interface is found by name in the assembly that defines the host's type.
        Dim nav As Object = New Engine(host.FieldType.Assembly.GetType("Mono.WebBrowser.DOM.INavigation"), urls).GetTransparentProxy()
        Dim old As Object = host.GetValue(wb)
        host.SetValue(wb, New Engine(host.FieldType, urls, nav).GetTransparentProxy())
        Try
            a()
        Finally
            host.SetValue(wb, old)
        End Try
        Return urls
    End Function
    'the value of one field of a request's query, decoded
    Private Shared Function Query(ByVal url As String, ByVal key As String) As String
        ' Everything after the first "?" is split at "&". With no "?", InStr gives 0 and Mid
        ' starts at 1, so the whole URL is searched. Mid(kv, Len(key) + 2) skips the key and its
        ' "=". "+" becomes a space before unescaping, so an escaped %2B still decodes to a plus. A
        ' missing key gives Nothing.
        For Each kv As String In Split(Mid(url, InStr(url, "?") + 1), "&")
            If kv.StartsWith(key & "=") Then Return Uri.UnescapeDataString(Mid(kv, Len(key) + 2).Replace("+", " "))
        Next
        Return Nothing
    End Function

    'a protected On... of a control, as the user's mouse or keyboard raises it
    Private Shared Sub Raise(ByVal c As Object, ByVal name As String, ByVal e As EventArgs)
        ' GetMethod matches the exact runtime type of e, so e must be the type the On... overload
        ' takes. With no match GetMethod returns Nothing, and the Invoke call then throws.
        c.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(c, {e})
    End Sub
    Private Shared Sub RightClick(ByVal c As Control, Optional ByVal x As Integer = 3, Optional ByVal y As Integer = 3)
        ' Raises only a right-button mouse-up, at (3, 3) unless other coordinates are given. The
        ' tests follow it with Choose.
        Raise(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, x, y, 0))
    End Sub
    'the variables dragged from the variable list (its ItemDrag sets dragVarToTable) and dropped on lst
    Private Shared Sub DragVars(ByVal lst As ListView, ByVal ParamArray names() As String)
        ' The selection in varvw, matched on column 2, decides which variables the drop carries;
        ' every other row is deselected.
        For Each it As ListViewItem In F.MainFrame.varvw.Items
            it.Selected = names.Contains(it.SubItems(2).Text)
        Next
        ' 1 marks a drag from the variable list; the table-list test sets -1 before a drop that
        ' moves the list's own rows.
        F.MainFrame.dragVarToTable = 1
        DropOn(lst, Nothing)
    End Sub
    'a drop on the row target (Nothing: below the rows)
    Private Shared Sub DropOn(ByVal lst As ListView, ByVal target As ListViewItem)
        ' The point is 3 pixels inside the target row's corner, or 3 pixels above the bottom of
        ' the client area so that it hits no row. DragEventArgs carries screen coordinates, hence
        ' PointToScreen.
        Dim p As Point = If(target Is Nothing, New Point(3, lst.ClientSize.Height - 3), New Point(target.Bounds.X + 3, target.Bounds.Y + 3))
        p = lst.PointToScreen(p)
        Raise(lst, "OnDragDrop", New DragEventArgs(Nothing, 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move))
    End Sub
    Private Shared Function Names(ByVal lst As ListView, Optional ByVal col As Integer = 1) As String
        ' Joins column col of every row with single spaces, so an empty cell leaves two spaces in
        ' a row.
        Return Join(lst.Items.Cast(Of ListViewItem).Select(Function(it) it.SubItems(col).Text).ToArray, " ")
    End Function

    'each modal form (InputBox, file or condition dialog) is handled once by act, run by the form's own
    'loop (not inside the timer's tick, so that message boxes it raises are answered)
    Private Shared Function Once(ByVal act As Action(Of Form)) As Func(Of Form, Boolean)
        ' The returned function captures the set, so a form passed in again on later calls is
        ' skipped and act runs once per form.
        Dim seen As New HashSet(Of Form)
        Return Function(f As Form)
                   ' BeginInvoke posts act to the form's message loop instead of running it in
                   ' this call, so the form is already showing when act fills in or closes it.
                   If seen.Add(f) Then f.BeginInvoke(Sub() act(f))
                   Return True
               End Function
    End Function
    Private Shared Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        ' Depth first: each control comes before its own children, and First takes the earliest
        ' match in that order.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function
    'the InputBoxes asked next get these answers in turn (Nothing: Cancel)
    Private Shared Function Typing(ByVal ParamArray answers() As String) As Func(Of Form, Boolean)
        ' One queue serves every InputBox this function handles, so answers are used in order
        ' across successive dialogs. A dialog after the last answer makes Dequeue throw.
        Dim q As New Queue(Of String)(answers)
        Return Once(Sub(f)
                        Dim a As String = q.Dequeue()
                        If a Is Nothing Then
                            f.DialogResult = DialogResult.Cancel
                        Else
                            AllControls(f).OfType(Of TextBox).First.Text = a
                            f.DialogResult = DialogResult.OK
                        End If
                    End Sub)
    End Function
    'the file dialog picks these names in the project folder
    Private Shared Function Picking(ByVal names As String) As Func(Of Form, Boolean)
        ' The action works on dlg, the main frame's OpenFileDialog1 captured here, not on the form
        ' f it is handed. InitialDirectory points it at the project folder.
        Dim dlg As FileDialog = F.MainFrame.OpenFileDialog1
        dlg.InitialDirectory = F.a0.wkpath
        Return Once(Sub(f)
                        Dim fl As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                        ' The dialog's private name box and open button are reached through
                        ' FileDialog's fields. Several names, each in quotes and separated by a
                        ' space, pick several files.
                        CType(GetType(FileDialog).GetField("fileNameComboBox", fl).GetValue(dlg), ComboBox).Text = names
                        CType(GetType(FileDialog).GetField("openSaveButton", fl).GetValue(dlg), Button).PerformClick()
                    End Sub)
    End Function
    Private Shared Function DataFile(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim p As String = Path.Combine(F.a0.wkpath, name)
        ' Joins lines with LF and ends with one LF, overwriting any file of that name. Returns the
        ' full path for the asserts.
        File.WriteAllText(p, Join(lines, vbLf) & vbLf)
        Return p
    End Function
    'the tree node of data step n, selected as the user clicks it
    Private Shared Function StepNode(ByVal n As Integer) As TreeNode
        ' Step n sits at index n + 1 because two nodes come before the steps. That is why a branch
        ' with one step has 3 nodes in the tests below.
        Return F.MainFrame.trvw.Nodes(1).Nodes(n + 1)
    End Function
#End Region

#Region " d3_dtadd "
    <Fact>
    Public Sub AppendStepSavesItsRecordNodeRHeaderAndAsksTheServerForItsCode()
        UI.Run(Sub()
                   OpenTestProject()
                   ' The menu item's number 41 comes back as the step's index in its title record
                   ' and as idx in the request.
                   Dim d3 As Global.RenvaVex.d3_dtadd = OpenStep("U_41_d3_dtadd")
                   Assert.Same(F.MainFrame.SplitContainer2.Panel1, d3.Parent)
                   Assert.Equal("data_append", d3.txtoutdata.Text)
                   Dim b As String = DataFile("b.csv", "id,alt,ast", "1,20,30", "2,25,35")
                   Dim c As String = DataFile("c.txt", "id x", "1 2", "3 4")
                   ' Two files are picked, then b.csv again. The list then holds the current data
                   ' row and each file once, so picking b.csv a second time adds no row.
                   UI.OnDialog = Picking("""b.csv"" ""c.txt""")
                   d3.btnbrowstothdata.PerformClick()
                   UI.OnDialog = Picking("b.csv")
                   d3.btnbrowstothdata.PerformClick()
                   Assert.Equal("data (current data file)|" & b & "|" & c, Join(d3.lstdata.Items.Cast(Of ListViewItem).Select(Function(it) it.Text).ToArray, "|"))

                   Dim urls As List(Of String) = Requests(F.MainFrame.wbd, Sub() d3.btnOK.PerformClick())
                   Assert.Equal(1, F.a0.ndtmg)
                   Assert.Equal(1, d3.thisDtmgNumber)
                   ' Title, parameter names and values are parallel records. othdata holds the
                   ' files joined by "|", id is empty, and othfmt holds one format code per file:
                   ' CSV for b.csv and TXT for the space-delimited c.txt, the codes getDLM gives
                   ' such files.
                   Assert.Equal(Rec("41", "data_append", "41", "d3_dtadd"), F.a0.strtdtitle(1))
                   Assert.Equal(Rec("othdata", "id", "set", "outfile", "idcompress", "othfmt"), F.a0.strtdparm(1))
                   Assert.Equal(Rec(b & "|" & c, "", "T", "data_append", "0", "CSV TXT"), F.a0.strtdvset(1))
                   Assert.Equal("data_append", StepNode(1).Text)
                   Dim r As String = File.ReadAllText(F.a0.wkpath & "\datastep\data_append.R")
                   Assert.Contains("setwd(""" & F.a0.wkpath & "/datastep"")", r)
                   Assert.Contains("load(""" & F.a0.wkpath & "/data.Rdata"")", r)
                   Assert.Equal(1, urls.Count)
                   ' The request carries the step number as tbn and the output name as fnm. pm
                   ' holds the same values as strtdvset, separated by "$" instead of Chr(0).
                   Assert.StartsWith(F.a0.wb3w & "?p=wrtRdtmg&sr=EN&dd=" & ssid & "&idx=41&tbn=1&fnm=data_append&pm=", urls(0))
                   Assert.Equal(b & "|" & c & "$$T$data_append$0$CSV TXT", Query(urls(0), "pm"))
               End Sub)
    End Sub

    'merge by ID: the flags of the files, and the step reopened from the tree with them, run again in its slot
    <Fact>
    Public Sub MergeStepKeepsIdAndFlagsAndReopensWithThem()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d3 As Global.RenvaVex.d3_dtadd = OpenStep("U_42_d3_dtadd")
                   Assert.Equal("data_update", d3.txtoutdata.Text)
                   Dim labs As String = DataFile("labs.csv", "ID,ALT", "1,20", "2,25")
                   Dim visits As String = DataFile("visits.txt", "id" & vbTab & "v", "1" & vbTab & "2")
                   UI.OnDialog = Picking("""labs.csv"" ""visits.txt""")
                   d3.btnbrowstothdata.PerformClick()
                   d3.cbxid.SelectedIndex = 0
                   d3.lstdata.Items(1).Selected = True
                   d3.btnchgoutput.PerformClick()
                   d3.lstdata.Items(1).Selected = False
                   'the current file (row 0) stays whatever the menu's Delete
                   d3.lstdata.Items(0).Selected = True
                   RightClick(d3.lstdata)
                   Choose("Delete")
                   ' Three rows remain after Delete on row 0: the current data row and the two
                   ' files.
                   Assert.Equal(3, d3.lstdata.Items.Count)
                   d3.btnOK.PerformClick()
                   ' visits.txt is tab-delimited, so its code is TAB even with a .txt extension.
                   Dim saved As String = Rec(labs & "|" & visits, "ID", "21.", "data_update", "1", "CSV TAB")
                   Assert.Equal(saved, F.a0.strtdvset(1))

                   ' Selecting the step's node opens a new form filled from the saved record. It
                   ' keeps step number 1, so its OK below overwrites slot 1 and renames the node
                   ' instead of adding a step; ndtmg 1 and a node count of 3 show this.
                   F.MainFrame.trvw.SelectedNode = StepNode(1)
                   Dim again As Global.RenvaVex.d3_dtadd = F.MainFrame.curFormObj
                   Assert.NotSame(d3, again)
                   Assert.Equal(1, again.thisDtmgNumber)
                   Assert.Equal(". 1 .", Names(again.lstdata))
                   Assert.Equal("ID : Subject id", again.cbxid.Text)
                   Assert.True(again.chkidcompress.Checked)
                   again.txtoutdata.Text = "labs_update"
                   again.btnOK.PerformClick()
                   Assert.Equal(1, F.a0.ndtmg)
                   Assert.Equal(Rec(labs & "|" & visits, "ID", "21.", "labs_update", "1", "CSV TAB"), F.a0.strtdvset(1))
                   Assert.Equal("labs_update", StepNode(1).Text)
                   Assert.Equal(3, F.MainFrame.trvw.Nodes(1).Nodes.Count)
               End Sub)
    End Sub

    'getDLM's format codes: delimiter, quotes, leading blank lines, and the ID check
    <Fact>
    Public Sub FormatCodesOfTextFiles()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d3 As Global.RenvaVex.d3_dtadd = OpenStep("U_41_d3_dtadd")
                   ' The extra "ID" asks for the ID check. The header "id" passes it, so the check
                   ' ignores case.
                   Assert.Equal("CSV", d3.getDLM(DataFile("a.csv", "id,alt,ast", "1,20,30", "2,25,35"), "ID"))
                   Assert.Equal("TAB", d3.getDLM(DataFile("a.tab", "id" & vbTab & "x", "1" & vbTab & "2")))
                   Assert.Equal("TXT", d3.getDLM(DataFile("a.txt", "id x", "1 2", "3 4")))
                   ' Two blank lines ahead of the header give "CSV.2". Double-quoted fields give
                   ' "CSV2" and single-quoted ones "CSV1", and a comma inside quotes does not
                   ' change the code.
                   Assert.Equal("CSV.2", d3.getDLM(DataFile("b.csv", "", "", "id,x", "1,2")))
                   Assert.Equal("CSV2", d3.getDLM(DataFile("q.csv", """id"",""x""", """1"",""2""", """3"",""4""")))
                   Assert.Equal("CSV2", d3.getDLM(DataFile("q2.csv", """id"",""x""", """1"",""a, b""", """3"",""4""")))
                   Assert.Equal("CSV1", d3.getDLM(DataFile("s.csv", "'id','x'", "'1','a, b'", "'2','c'")))
                   'a quote inside a field of an unquoted file, and a blank last line, change nothing
                   Assert.Equal("CSV", d3.getDLM(DataFile("c.csv", "id,comment", "1,He said ""hi""", "2,ok")))
                   Assert.Equal("CSV", d3.getDLM(DataFile("e.csv", "id,alt,ast", "1,20,30", "2,25,35", ""), "ID"))
                   Assert.Empty(UI.Messages)
                   ' A missing ID variable returns "" and posts one message naming the file, with
                   ' a forward slash after the project folder.
                   Assert.Equal("", d3.getDLM(DataFile("d.csv", "id,alt", "1,2"), "SUBJ"))
                   Assert.Equal(F.a0.wkpath & "/d.csv does not have ID variable: SUBJ", UI.Messages.Single)
               End Sub)
    End Sub
#End Region
#Region " d4_mvar2mobs, d5_mobs2mvar "
    'the x of column col of lst, as d4's getcolumn reads a right-click
    Private Shared Function ColumnX(ByVal lst As ListView, ByVal col As Integer) As Integer
        ' The widths of the columns before col, plus 2, put x just past the left edge of column
        ' col.
        Return lst.Columns.Cast(Of ColumnHeader).Take(col).Sum(Function(h) h.Width) + 2
    End Function
    Private Shared Sub SelectRows(ByVal lst As ListView, ByVal ParamArray rows() As Integer)
        For Each it As ListViewItem In lst.Items
            it.Selected = rows.Contains(it.Index)
        Next
    End Sub

    <Fact>
    Public Sub WideToLongStepStacksGroupsOfVariables()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d4 As Global.RenvaVex.d4_mvar2mobs = OpenStep("U_43_d4_mvar2mobs")
                   Assert.Equal("ID SEX AGE", Names(d4.lstvars))
                   Assert.Equal("NEW.VIDX", d4.txtnewvidx.Text)
                   ' Rows 1 and 2 are SEX and AGE. A right-click in column 5 asks for the new name
                   ' ("val"), and one in column 6 asks for the visit indexes ("1:2"), both for the
                   ' selected rows. The record saves the name upper-cased once per variable, VAL
                   ' VAL, and 1:2 as 1 2.
                   SelectRows(d4.lstvars, 1, 2)
                   UI.OnDialog = Typing("val", "1:2")
                   RightClick(d4.lstvars, ColumnX(d4.lstvars, 5))
                   RightClick(d4.lstvars, ColumnX(d4.lstvars, 6))
                   ' Row 0 (ID) is then selected, and a right-click in column 4, answered Yes,
                   ' puts ID in keep.
                   SelectRows(d4.lstvars, 0)
                   UI.Answers.Enqueue(DialogResult.Yes)
                   RightClick(d4.lstvars, ColumnX(d4.lstvars, 4))
                   Dim urls As List(Of String) = Requests(F.MainFrame.wbd, Sub() d4.btnOK.PerformClick())
                   Assert.Equal(Rec("43", "data_tp", "43", "d4_mvar2mobs"), F.a0.strtdtitle(1))
                   Assert.Equal(Rec("var", "newvar", "newvidx", "vidx", "keep", "delmiss", "outdata"), F.a0.strtdparm(1))
                   Assert.Equal(Rec("SEX AGE", "VAL VAL", "NEW.VIDX", "1 2", "ID", "T", "data_tp"), F.a0.strtdvset(1))
                   Assert.True(File.Exists(F.a0.wkpath & "\datastep\data_tp.R"))
                   Assert.Equal("SEX AGE$VAL VAL$NEW.VIDX$1 2$ID$T$data_tp", Query(urls.Single, "pm"))
               End Sub)
    End Sub

    'a step with no variables kept reopens with its columns and no warning of missing variables
    <Fact>
    Public Sub ReopenedWideToLongStepWithoutKeptVariables()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d4 As Global.RenvaVex.d4_mvar2mobs = OpenStep("U_43_d4_mvar2mobs")
                   ' Rows 0 and 2 (ID and AGE) get the name and visits and SEX gets none, so keep
                   ' is saved empty.
                   SelectRows(d4.lstvars, 0, 2)
                   UI.OnDialog = Typing("v", "1:2")
                   RightClick(d4.lstvars, ColumnX(d4.lstvars, 5))
                   RightClick(d4.lstvars, ColumnX(d4.lstvars, 6))
                   d4.btnOK.PerformClick()
                   Assert.Equal(Rec("ID AGE", "V V", "NEW.VIDX", "1 2", "", "T", "data_tp"), F.a0.strtdvset(1))
                   F.MainFrame.trvw.SelectedNode = StepNode(1)
                   Dim again As Global.RenvaVex.d4_mvar2mobs = F.MainFrame.curFormObj
                   ' The reopened list fills columns 5 and 6 again from the record, leaving the
                   ' middle row blank.
                   Assert.Equal("V   V", Names(again.lstvars, 5))
                   Assert.Equal("1   2", Names(again.lstvars, 6))
                   Assert.Empty(UI.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub LongToWideStepSpreadsVariablesOverVisits()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d5 As Global.RenvaVex.d5_mobs2mvar = OpenStep("U_44_d5_mobs2mvar")
                   ' All variables are unhidden first so that DragVars finds each one in varvw.
                   ' ID, AGE and SEX come back as id, var and visit in the saved record.
                   F.MainFrame.act2menuItemName("S_varvw_unHideAllVars")
                   DragVars(d5.lstcovp, "ID")
                   DragVars(d5.lstcovf, "AGE")
                   DragVars(d5.lstadj1, "SEX")
                   ' A click fills cbxkeep with the SEX entries and selects the first; that choice
                   ' is saved as keepvst "1".
                   Raise(d5.cbxkeep, "OnClick", EventArgs.Empty)
                   Assert.Equal("SEX = 1|SEX = 2", Join(d5.cbxkeep.Items.Cast(Of String).ToArray, "|"))
                   Assert.Equal("SEX = 1", d5.cbxkeep.Text)
                   Dim urls As List(Of String) = Requests(F.MainFrame.wbd, Sub() d5.btnOK.PerformClick())
                   Assert.Equal(Rec("44", "data_tp", "44", "d5_mobs2mvar"), F.a0.strtdtitle(1))
                   Assert.Equal(Rec("id", "var", "visit", "suffix", "keep", "keepvst", "outdata"), F.a0.strtdparm(1))
                   Assert.Equal(Rec("ID", "AGE", "SEX", "0", "", "1", "data_tp"), F.a0.strtdvset(1))
                   Assert.Equal("ID$AGE$SEX$0$$1$data_tp", Query(urls.Single, "pm"))
               End Sub)
    End Sub
#End Region
#Region " d8_varstat "
    Private Shared Function Outputs(ByVal d8 As Global.RenvaVex.d8_varstat) As String
        ' Lists each output of sltnv as its text, with "+" when its box is checked, joined by
        ' spaces.
        Return Join(Enumerable.Range(0, d8.sltnv.Items.Count).Select(Function(i) d8.sltnv.Items(i).ToString & If(d8.sltnv.GetItemChecked(i), "+", "")).ToArray, " ")
    End Function
    Private Shared Function NewVarStats() As Global.RenvaVex.d8_varstat
        Dim d8 As Global.RenvaVex.d8_varstat = OpenStep("U_45_d8_varstat")
        F.MainFrame.act2menuItemName("S_varvw_unHideAllVars")
        DragVars(d8.lstcovf, "ID", "SEX", "AGE")
        Return d8
    End Function
    Private Shared Sub AddTimes(ByVal d8 As Global.RenvaVex.d8_varstat, ByVal answer As String)
        UI.OnDialog = Typing(answer)
        ' The label's click asks for times through an InputBox, which Typing answers; a Nothing
        ' answer cancels it.
        Raise(d8.lbladdtime, "OnClick", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub RegressionOnTimeAcrossVariables()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d8 As Global.RenvaVex.d8_varstat = NewVarStats()
                   d8.chkreg.PerformClick()
                   ' 0:2 becomes the three times 0 1 2. With chkreg checked, the outputs are
                   ' REG.SLOPE, REG.SE and REG.P, and only the slope is checked.
                   AddTimes(d8, "0:2")
                   Assert.Equal("0 1 2", Names(d8.lsttime, 0))
                   Assert.Equal("REG.SLOPE+ REG.SE REG.P", Outputs(d8))
                   Dim urls As List(Of String) = Requests(F.MainFrame.wbd, Sub() d8.btnOK.PerformClick())
                   Assert.Equal(Rec("45", "data_REG", "45", "d8_varstat"), F.a0.strtdtitle(1))
                   Assert.Equal(Rec("yvar", "xvar", "time", "vpref", "chkStat", "cbxtime", "vkeep", "outdata"), F.a0.strtdparm(1))
                   ' The default prefix REG names both the outputs and the output data data_REG,
                   ' and vkeep lists only the checked output.
                   Assert.Equal(Rec("ID SEX AGE", "", "0 1 2", "REG", "REG", "Time", "REG.SLOPE", "data_REG"), F.a0.strtdvset(1))
                   Assert.Equal("ID SEX AGE$$0 1 2$REG$REG$Time$REG.SLOPE$data_REG", Query(urls.Single, "pm"))
               End Sub)
    End Sub

    'a prefix of the user's own names the outputs, and the reopened step keeps it and its checked outputs
    <Fact>
    Public Sub ReopenedVariableStatsKeepTheirPrefix()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d8 As Global.RenvaVex.d8_varstat = NewVarStats()
                   d8.chkreg.PerformClick()
                   AddTimes(d8, "0:2")
                   d8.txtvpref.Text = "BP"
                   d8.sltnv.SetItemChecked(2, True)
                   'with the prefix cleared the names stand alone; typed again, it names them again
                   d8.txtvpref.Text = ""
                   Assert.Equal("SLOPE+ SE P+", Outputs(d8))
                   d8.txtvpref.Text = "BP"
                   Assert.Equal("BP.SLOPE+ BP.SE BP.P+", Outputs(d8))
                   d8.btnOK.PerformClick()
                   ' vkeep holds only the checked outputs, BP.SLOPE and BP.P, and the output data
                   ' takes the prefix as data_BP.
                   Dim saved As String = Rec("ID SEX AGE", "", "0 1 2", "BP", "REG", "Time", "BP.SLOPE BP.P", "data_BP")
                   Assert.Equal(saved, F.a0.strtdvset(1))
                   F.MainFrame.trvw.SelectedNode = StepNode(1)
                   Dim again As Global.RenvaVex.d8_varstat = F.MainFrame.curFormObj
                   Assert.Equal("BP", again.txtvpref.Text)
                   Assert.Equal("BP.SLOPE+ BP.SE BP.P+", Outputs(again))
                   ' A second OK on the reopened step leaves ndtmg at 1 and the record unchanged,
                   ' so the step is saved again in its slot.
                   again.btnOK.PerformClick()
                   Assert.Equal(1, F.a0.ndtmg)
                   Assert.Equal(saved, F.a0.strtdvset(1))
               End Sub)
    End Sub

    'the checks count every distinct time or group value, numbers as numbers, and every group, the last one too
    <Fact>
    Public Sub VariableStatsCountEveryTimeAndGroup()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d8 As Global.RenvaVex.d8_varstat = NewVarStats()
                   d8.chkreg.PerformClick()
                   AddTimes(d8, Nothing)
                   Assert.Equal(0, d8.lsttime.Items.Count)
                   ' 9:11 gives three distinct times, and the check behind btnsltnv passes without
                   ' a message.
                   AddTimes(d8, "9:11")
                   d8.btnsltnv.PerformClick()
                   Assert.Empty(UI.Messages)
                   d8.chkanova.PerformClick()
                   ' Each round deletes the three rows, types new group values and checks again.
                   ' In 1,1,2 the last group, 2, has one value; in 9,10,10 the group 9 has one. So
                   ' each round posts the message once.
                   For Each groups As String In {"1,1,2", "9,10,10"}
                       SelectRows(d8.lsttime, 0, 1, 2)
                       RightClick(d8.lsttime)
                       Choose("Delete")
                       AddTimes(d8, groups)
                       d8.btnsltnv.PerformClick()
                   Next
                   Assert.Equal({"Each group must have >=2 observations!", "Each group must have >=2 observations!"}, UI.Messages)
               End Sub)
    End Sub
#End Region

#Region " table lists "
    'variables dragged from the variable list go in where they are dropped, once; the list's own rows move
    'by dragging; its menu deletes or clears; a double-click shows the variable's distribution
    <Fact>
    Public Sub TableListsTakeDraggedVariablesAndHaveTheirOwnMenu()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim d5 As Global.RenvaVex.d5_mobs2mvar = OpenStep("U_44_d5_mobs2mvar")
                   F.MainFrame.act2menuItemName("S_varvw_unHideAllVars")
                   ' AGE is dragged in first. Then every variable but AGE is dropped on row 0 and
                   ' lands ahead of it, and AGE dragged again is not added twice, leaving ID SEX
                   ' AGE numbered 1 2 3.
                   DragVars(d5.lstcovf, "AGE")
                   For Each it As ListViewItem In F.MainFrame.varvw.Items
                       it.Selected = it.SubItems(2).Text <> "AGE"
                   Next
                   DropOn(d5.lstcovf, d5.lstcovf.Items(0))
                   DragVars(d5.lstcovf, "AGE")
                   Assert.Equal("ID SEX AGE", Names(d5.lstcovf))
                   Assert.Equal("1 2 3", Names(d5.lstcovf, 0))
                   SelectRows(d5.lstcovf, 2)
                   ' With -1 the drop moves the selected row, AGE, to the target row 0.
                   F.MainFrame.dragVarToTable = -1
                   DropOn(d5.lstcovf, d5.lstcovf.Items(0))
                   Assert.Equal("AGE ID SEX", Names(d5.lstcovf))

                   SelectRows(d5.lstcovf, 0)
                   ' A double-click on a row shows view_list with that variable selected in dstvw.
                   Raise(d5.lstcovf, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 3, 3, 0))
                   Assert.True(F.view_list.Visible)
                   Assert.StartsWith("AGE", F.MainFrame.dstvw.SelectedItems(0).Text)

                   SelectRows(d5.lstcovf, 1)
                   RightClick(d5.lstcovf)
                   ' Delete removes the selected row, ID; Clear all then empties the list.
                   Choose("Delete")
                   Assert.Equal("AGE SEX", Names(d5.lstcovf))
                   RightClick(d5.lstcovf)
                   Choose("Clear all")
                   Assert.Equal(0, d5.lstcovf.Items.Count)
               End Sub)
    End Sub
#End Region
#Region " steps in the tree and the project "
    'a new append step on b.csv whose output is name
    Private Shared Function AppendStep(ByVal name As String) As Global.RenvaVex.d3_dtadd
        ' Each call opens a fresh append form, picks b.csv and saves the step under the given
        ' output name.
        Dim d3 As Global.RenvaVex.d3_dtadd = OpenStep("U_41_d3_dtadd")
        DataFile("b.csv", "id,alt", "1,20")
        UI.OnDialog = Picking("b.csv")
        d3.btnbrowstothdata.PerformClick()
        d3.txtoutdata.Text = name
        d3.btnOK.PerformClick()
        Return d3
    End Function

    <Fact>
    Public Sub DeletingAStepFromTheTreeDropsItsRecordNodeAndFiles()
        UI.Run(Sub()
                   OpenTestProject()
                   AppendStep("first")
                   AppendStep("second")
                   Dim r As String = F.a0.wkpath & "\datastep\"
                   Assert.True(File.Exists(r & "first.R") And File.Exists(r & "second.R"))
                   ' A right-click on step 1's node and Yes to the confirmation delete it. Step
                   ' 2's records move down to slot 1, slot 2 is emptied, the branch is back to 3
                   ' nodes, and only first.R is removed.
                   Raise(F.MainFrame.trvw, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(StepNode(1), MouseButtons.Right, 1, 0, 0))
                   UI.Answers.Enqueue(DialogResult.Yes)
                   Choose("Delete this output")
                   Assert.Equal(1, F.a0.ndtmg)
                   Assert.Equal(Rec("41", "second", "41", "d3_dtadd"), F.a0.strtdtitle(1))
                   Assert.Equal("", F.a0.strtdtitle(2))
                   Assert.Equal(3, F.MainFrame.trvw.Nodes(1).Nodes.Count)
                   Assert.Equal("second", StepNode(1).Text)
                   Assert.False(File.Exists(r & "first.R"))
                   Assert.True(File.Exists(r & "second.R"))
               End Sub)
    End Sub

    'an output name belongs to one step: another step that names it is not saved nor sent
    <Fact>
    Public Sub AStepIsNotSavedUnderTheOutputNameOfAnother()
        UI.Run(Sub()
                   OpenTestProject()
                   AppendStep("first")
                   ' FIRST differs from first only in case and is still refused: one message, no
                   ' new step or node, and no request sent.
                   Dim urls As List(Of String) = Requests(F.MainFrame.wbd, Sub() AppendStep("FIRST"))
                   Assert.Equal("Data step 1 already creates FIRST, please use another output name!", UI.Messages.Single)
                   Assert.Equal(1, F.a0.ndtmg)
                   Assert.Equal(3, F.MainFrame.trvw.Nodes(1).Nodes.Count)
                   Assert.Empty(urls)
               End Sub)
    End Sub

    <Fact>
    Public Sub SavedStepsGoIntoTheIniAndComeBackWithTheProject()
        UI.Run(Sub()
                   SignIn()
                   Dim ini As String = WriteProject()
                   OpenProject(ini)
                   File.WriteAllText(F.a0.msdpath & "\xfidPackagesR343.txt", "")
                   AppendStep("first")
                   ' The title and value records are kept so they can be found, unchanged, as
                   ' lines of the saved ini.
                   Dim title As String = F.a0.strtdtitle(1), vset As String = F.a0.strtdvset(1)
                   F.MainFrame.act2menuItemName("S_Me_saveproject")
                   Dim lines() As String = File.ReadAllLines(ini)
                   Assert.Contains(title, lines)
                   Assert.Contains(vset, lines)
                   ' The step is cleared from memory before reopening, so the asserts below pass
                   ' only if OpenProject reads it back from the ini and rebuilds its node.
                   F.a0.ndtmg = 0 : F.a0.strtdtitle(1) = ""
                   OpenProject(ini)
                   Assert.Equal(1, F.a0.ndtmg)
                   Assert.Equal(title, F.a0.strtdtitle(1))
                   Assert.Equal(vset, F.a0.strtdvset(1))
                   Assert.Equal("first", StepNode(1).Text)
               End Sub)
    End Sub
#End Region

#Region " conditions "
    'the box of a form that asks for a condition: var_categorize's reference population
    Private Shared Function ConditionBox() As TextBox
        F.MainFrame.act2menuItemName("U_var_categorize")
        ' OpenForms keeps forms in the order they were opened, so Last is the var_categorize this
        ' call just opened; its reference-population box is what the condition tests fill.
        Return Application.OpenForms.OfType(Of Global.RenvaVex.var_categorize).Last.txtrefpopulation
    End Function
    'the variable picked in a condition dialog's list
    Private Shared Sub PickVar(ByVal lst As ListView, ByVal name As String)
        For Each it As ListViewItem In lst.Items
            ' Matches on column 1 and deselects every other row, so the next button adds just that
            ' variable.
            it.Selected = it.SubItems(1).Text = name
        Next
    End Sub

    <Fact>
    Public Sub ComparisonConditionGoesIntoTheBoxThatAsked()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim box As TextBox = ConditionBox()
                   UI.OnDialog = Once(Sub(f)
                                          Dim c As Global.RenvaVex.cond_compare = f
                                          ' The first operator is left unset and reads ">=" in the
                                          ' result. chkor1 joins conditions 1 and 2 with "|"
                                          ' inside parentheses, and chkand2 joins that group to
                                          ' condition 3 with "&".
                                          PickVar(c.lstvars, "AGE") : c.btnvar1.PerformClick() : c.txtvar1s.Text = "30"
                                          c.chkor1.Checked = True
                                          PickVar(c.lstvars, "SEX") : c.btnvar2.PerformClick() : c.cbxc2.Text = "==" : c.txtvar2s.Text = "1"
                                          c.chkand2.Checked = True
                                          PickVar(c.lstvars, "ID") : c.btnvar3.PerformClick() : c.cbxc3.Text = "<" : c.txtvar3s.Text = "25"
                                          c.OK_Button.PerformClick()
                                      End Sub)
                   ' A double-click on the box, then a menu choice, opens the dialog that OnDialog
                   ' handles.
                   Raise(box, "OnDoubleClick", EventArgs.Empty)
                   Choose("Conditions based on comparison")
                   Assert.Equal("(AGE>=30 | SEX==1) & ID<25", box.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub MissingnessConditionGoesIntoTheBoxThatAsked()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim box As TextBox = ConditionBox()
                   UI.OnDialog = Once(Sub(f)
                                          Dim c As Global.RenvaVex.cond_missing = f
                                          ' A variable with no box checked becomes !is.na(...);
                                          ' chkmiss2 turns condition 2 into is.na(SEX).
                                          PickVar(c.lstvars, "AGE") : c.btnvar1.PerformClick()
                                          c.chkor1.Checked = True
                                          PickVar(c.lstvars, "SEX") : c.btnvar2.PerformClick() : c.chkmiss2.Checked = True
                                          c.chkand2.Checked = True
                                          PickVar(c.lstvars, "ID") : c.btnvar3.PerformClick()
                                          c.OK_Button.PerformClick()
                                      End Sub)
                   RightClick(box)
                   Choose("Conditions based on missingness")
                   Assert.Equal("(!is.na(AGE) | is.na(SEX)) & !is.na(ID)", box.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub RangeConditionGoesIntoTheBoxThatAsked()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim box As TextBox = ConditionBox()
                   UI.OnDialog = Once(Sub(f)
                                          Dim c As Global.RenvaVex.cond_range = f
                                          ' Two bounds give >= and <=. Each condition is wrapped
                                          ' with its own !is.na check, and chkand1 joins them with
                                          ' "&".
                                          PickVar(c.lstvars, "AGE") : c.btnvar1.PerformClick() : c.txtc11.Text = "18" : c.txtc12.Text = "65"
                                          c.chkand1.Checked = True
                                          PickVar(c.lstvars, "ID") : c.btnvar2.PerformClick() : c.cbxc21.Text = "<" : c.txtc21.Text = "30"
                                          c.OK_Button.PerformClick()
                                      End Sub)
                   Raise(box, "OnDoubleClick", EventArgs.Empty)
                   Choose("Conditions based on range")
                   Assert.Equal("(!is.na(AGE) & (AGE>=18 & AGE<=65)) & (!is.na(ID) & (ID<30))", box.Text)
               End Sub)
    End Sub

    'OK after a failed check keeps the dialog open; Cancel leaves the box as it was
    <Fact>
    Public Sub AFailedCheckKeepsTheDialogAndCancelKeepsTheBox()
        UI.Run(Sub()
                   OpenTestProject()
                   Dim box As TextBox = ConditionBox()
                   Dim openAfterFail As Boolean
                   UI.OnDialog = Once(Sub(f)
                                          Dim c As Global.RenvaVex.cond_compare = f
                                          PickVar(c.lstvars, "AGE") : c.btnvar1.PerformClick() : c.txtvar1s.Text = "30"
                                          ' An opening "(" with no closing one fails the OK check,
                                          ' which posts the message and keeps the dialog visible.
                                          ' Adding ")" lets the second OK pass.
                                          c.cbxvar1.Text = "("
                                          c.OK_Button.PerformClick()
                                          openAfterFail = c.Visible
                                          c.cbxvar1s.Text = ")"
                                          c.OK_Button.PerformClick()
                                      End Sub)
                   Raise(box, "OnDoubleClick", EventArgs.Empty)
                   Choose("Conditions based on comparison")
                   Assert.Equal("""("" should be matched with "")""!", UI.Messages.Single)
                   Assert.True(openAfterFail)
                   Assert.Equal("(AGE>=30)", box.Text)
                   ' Cancel on the range dialog returns without changing the box.
                   UI.OnDialog = Once(Sub(f) CType(f, Global.RenvaVex.cond_range).Cancel_Button.PerformClick())
                   Raise(box, "OnDoubleClick", EventArgs.Empty)
                   Choose("Conditions based on range")
                   Assert.Equal("(AGE>=30)", box.Text)
               End Sub)
    End Sub
#End Region
End Class
