''' <summary>
''' The data distribution view (MainFrame.dstvw): one line per row of a0.vt, variable by variable.
''' </summary>
Public Class viewdatadist
    Inherits ListView

    ' First and last row of each variable's block, 1-based (0 = not shown).
    Dim vrow(3000) As Integer, vend(3000) As Integer

    Public Sub New()
        Me.View = System.Windows.Forms.View.Details
        Me.HeaderStyle = ColumnHeaderStyle.None
        Me.FullRowSelect = True
        Me.MultiSelect = False
        Me.HideSelection = False
        Me.Dock = DockStyle.Fill
        Me.Font = New Font("Courier New", 9)
        Me.Columns.Add("Distribution", 1000)
    End Sub

    ''' <summary>
    ''' Lines a0.vt(a0.bgn(i)..a0.edn(i)) for i = 1..a0.nnv (derived variables follow a0.nvt, see a0.ReadNewVarDst).
    ''' </summary>
    Public Sub showAllVarDist()
        Dim i As Integer, k As Integer
        BeginUpdate()
        Items.Clear()
        For i = 1 To a0.nnv
            vrow(i) = 0 : vend(i) = 0
            If Trim(a0.vtxt(i)) > "" And a0.bgn(i) > 0 And a0.edn(i) >= a0.bgn(i) Then
                vrow(i) = Items.Count + 1
                For k = a0.bgn(i) To a0.edn(i)
                    Items.Add(Replace(a0.vt(k) & "", vbTab, " ") & "")
                Next
                vend(i) = Items.Count
            End If
        Next
        EndUpdate()
    End Sub

    ''' <summary>
    ''' Scrolls to variable vid's block and highlights its first line.
    ''' </summary>
    Public Sub showSltVarDist(ByVal vid As Integer)
        If vid < 1 Or vid > a0.nnv Then Exit Sub
        If vrow(vid) = 0 Or vend(vid) > Items.Count Then Exit Sub
        SelectedItems.Clear()
        Items(vend(vid) - 1).EnsureVisible()
        Items(vrow(vid) - 1).EnsureVisible()
        Items(vrow(vid) - 1).Selected = True
    End Sub
End Class
