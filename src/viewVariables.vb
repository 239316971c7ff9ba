''' <summary>
''' The variable list (MainFrame.varvw). Columns: 0 row number, 1 varid (index into a0.vtxt), 2 name,
''' 3 label, 4 number of codes (0 = continuous). Code rows under a variable have an empty column 1.
''' Hidden rows are taken out of the list and kept with their old positions until unHideAllVars.
''' </summary>
Public Class viewVariables
    Inherits ListView

    Dim nrow As Integer, nslt As Integer
    Dim hideIdx As New List(Of Integer)
    Dim hideItm As New List(Of ListViewItem)

    Public Sub New()
        Me.View = System.Windows.Forms.View.Details
        Me.FullRowSelect = True
        Me.GridLines = True
        Me.HideSelection = False
        Me.MultiSelect = True
        Me.Dock = DockStyle.Fill
        Me.Columns.Add("#", 40)
        Me.Columns.Add("ID", 40)
        Me.Columns.Add("Name", 120)
        Me.Columns.Add("Label", 220)
        Me.Columns.Add("Codes", 50)
    End Sub

    ''' <summary>
    ''' Number of variables in the saved selection a0.sltvars (the "selected variables").
    ''' </summary>
    Public ReadOnly Property sltrows() As Integer
        Get
            Return nslt
        End Get
    End Property

    Public ReadOnly Property nhideRows() As Integer
        Get
            Return hideItm.Count
        End Get
    End Property

    Private Function varRow(ByVal vid As Integer) As ListViewItem
        Dim f() As String = Split(a0.vtxt(vid), Chr(0))
        ReDim Preserve f(5)
        nrow = nrow + 1
        Return New ListViewItem(New String() {CStr(nrow), CStr(vid), f(0) & "", f(4) & "", f(1) & ""})
    End Function

    ''' <summary>
    ''' One row per non-blank a0.vtxt(1..nnv); the saved selection a0.sltvars ("3 11 12") is highlighted.
    ''' </summary>
    Public Sub getAllVariables()
        Dim i As Integer, s As String = " " & a0.sltvars & " "
        Dim itm As ListViewItem
        BeginUpdate()
        Items.Clear()
        hideIdx.Clear() : hideItm.Clear()
        nrow = 0 : nslt = 0
        For i = 1 To a0.nnv
            If Trim(a0.vtxt(i)) > "" Then
                itm = Items.Add(varRow(i))
                If InStr(s, " " & i & " ") > 0 Then itm.Selected = True : nslt = nslt + 1
            End If
        Next
        EndUpdate()
        setSltIndex()
    End Sub

    Public Sub addNewVariable(ByVal vid As Integer, ByVal flag As Boolean)
        Dim itm As ListViewItem = Items.Add(varRow(vid))
        If flag Then itm.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Hides every row that is not in the saved selection a0.sltvars.
    ''' </summary>
    Public Sub showSltVars()
        Dim i As Integer, s As String = " " & a0.sltvars & " "
        BeginUpdate()
        dropAllCodeRows()
        unHideAllVars()
        For i = Items.Count - 1 To 0 Step -1
            If InStr(s, " " & Items(i).SubItems(1).Text & " ") = 0 Then
                hideIdx.Insert(0, i)
                hideItm.Insert(0, Items(i))
                Items.RemoveAt(i)
            End If
        Next
        EndUpdate()
    End Sub

    ''' <summary>
    ''' Puts the hidden rows back at their old positions.
    ''' </summary>
    Public Sub unHideAllVars()
        Dim k As Integer
        BeginUpdate()
        For k = 0 To hideItm.Count - 1
            If hideIdx(k) < Items.Count Then
                Items.Insert(hideIdx(k), hideItm(k))
            Else
                Items.Add(hideItm(k))
            End If
        Next
        hideIdx.Clear() : hideItm.Clear()
        EndUpdate()
    End Sub

    ''' <summary>
    ''' -1 when no variable (or a mix of continuous and categorical ones) is highlighted, 0 when all are
    ''' continuous, 2 when all are binary (2 codes), 1 when all are categorical.
    ''' </summary>
    Public Function getVtypeShown() As Integer
        Dim i As Integer, nc As Integer, ncont As Integer = 0, ncat As Integer = 0, nbin As Integer = 0
        For i = 0 To Items.Count - 1
            If Items(i).Selected And Items(i).SubItems(1).Text > "" Then
                nc = Val(Split(a0.vtxt(CInt(Items(i).SubItems(1).Text)), Chr(0))(1))
                If nc = 0 Then
                    ncont = ncont + 1
                Else
                    ncat = ncat + 1
                    If nc = 2 Then nbin = nbin + 1
                End If
            End If
        Next
        If ncont > 0 And ncat = 0 Then Return 0
        If ncat > 0 And ncont = 0 Then
            If nbin = ncat Then Return 2
            Return 1
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Shows the codes of the first highlighted variable as rows "code | label" right under it.
    ''' </summary>
    Public Sub showVarCCode()
        Dim r As Integer, i As Integer, f() As String, c() As String, b() As String, lbl As String
        If SelectedIndices.Count = 0 Then Exit Sub
        r = SelectedIndices(0)
        If Items(r).SubItems(1).Text = "" Then Exit Sub
        dropVarCCode()
        f = Split(a0.vtxt(CInt(Items(r).SubItems(1).Text)), Chr(0))
        ReDim Preserve f(5)
        If Val(f(1)) = 0 Then Exit Sub
        c = Split(f(2), vbTab)
        b = Split(f(5) & "", vbTab)
        For i = 0 To UBound(c)
            lbl = c(i)
            If i <= UBound(b) Then lbl = b(i)
            Items.Insert(r + 1 + i, New ListViewItem(New String() {"", "", "   " & c(i), lbl, ""}))
        Next
    End Sub

    ''' <summary>
    ''' Removes the code rows under the highlighted variables. Rows above them keep their index.
    ''' </summary>
    Public Sub dropVarCCode()
        Dim i As Integer, r As Integer
        Dim sel(SelectedIndices.Count - 1) As Integer
        SelectedIndices.CopyTo(sel, 0)
        Array.Sort(sel)
        For i = UBound(sel) To 0 Step -1
            r = sel(i)
            If Items(r).SubItems(1).Text > "" Then
                Do While r + 1 < Items.Count AndAlso Items(r + 1).SubItems(1).Text = ""
                    Items.RemoveAt(r + 1)
                Loop
            End If
        Next
    End Sub

    Private Sub dropAllCodeRows()
        Dim i As Integer
        For i = Items.Count - 1 To 0 Step -1
            If Items(i).SubItems(1).Text = "" Then Items.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Project menu "Import .ini": imports the derived variables of another project.
    ''' </summary>
    Public Sub openderivedvars()
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Project file(*.ini)|*.ini"
        If dlg.ShowDialog() = DialogResult.OK Then
            importNewVariables(dlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Reads the derived-variable block of a project .ini (layout as in a1_openproject.openProjectIniFile)
    ''' and appends each variable whose name is not in a0.vtxt yet.
    ''' </summary>
    Public Sub importNewVariables(ByVal iniFile As String)
        Dim sr As New IO.StreamReader(iniFile, System.Text.Encoding.GetEncoding(rencode))
        Dim s As String, t() As String, i As Integer, n As Integer
        sr.ReadLine() : sr.ReadLine()   ' project name, paths
        n = sr.ReadLine()               ' original variables
        For i = 1 To n
            sr.ReadLine()
        Next
        t = Split(sr.ReadLine(), vbNullChar)   ' population selections
        For i = 1 To t(0)
            sr.ReadLine()
        Next
        t = Split(sr.ReadLine(), vbNullChar)   ' derived variables: first and last index
        For i = t(0) + 1 To t(1)
            s = Trim(sr.ReadLine())
            If s > "" AndAlso Not IsVNameExist(Split(s, vbNullChar)(0)) Then
                a0.nnv = a0.nnv + 1
                a0.vtxt(a0.nnv) = s
                addNewVariable(a0.nnv, True)
            End If
        Next
        sr.Close()
    End Sub

    ''' <summary>
    ''' a0.vvidx = varids of the highlighted rows; a0.vidx = the focused (or first) of them.
    ''' </summary>
    Private Sub setSltIndex()
        Dim i As Integer, s As String = "", v As Integer = 0
        For i = 0 To Items.Count - 1
            If Items(i).Selected And Items(i).SubItems(1).Text > "" Then
                s = s & " " & Items(i).SubItems(1).Text
                If v = 0 Or Items(i) Is FocusedItem Then v = CInt(Items(i).SubItems(1).Text)
            End If
        Next
        a0.vvidx = Trim(s)
        If v > 0 Then a0.vidx = v
    End Sub

    Private Sub viewVariables_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedIndexChanged
        setSltIndex()
        If a0.vvidx > "" And MainFrame.dstvw IsNot Nothing Then
            MainFrame.dstvw.showSltVarDist(a0.vidx)
        End If
    End Sub

    Private Sub viewVariables_ItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles MyBase.ItemDrag
        ' Any value >= 0 tells the table lists that the drag comes from here.
        MainFrame.dragVarToTable = 1
        DoDragDrop(SelectedItems, DragDropEffects.Move)
    End Sub

    Private Sub viewVariables_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles MyBase.ColumnClick
        dropAllCodeRows()
        allsubs.SortMyListView(Me, e.Column, False, True, "")
    End Sub
End Class
