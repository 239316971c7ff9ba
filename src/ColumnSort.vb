' Four IComparer classes order ListView rows by one column. The column sorter and the date sort
' parse cells as dates, the string sort compares trimmed text ordinally, and the numeric sort
' parses decimals. Each class is built with a column index and a direction and keeps both. Its
' Compare reads column 0 from the row's Text and any other column from SubItems. It works out the
' ascending result first and negates it for Descending, so any other direction value sorts
' ascending.
Imports System.Collections
Imports System.Windows.Forms

''' <summary>
''' Inside this class SortOrder names the nested enum below, not the Windows Forms one, so the
''' constructor and field take Ascending = 0 or Descending = 1.
''' </summary>
Public Class ListViewColumnSorter
    Implements System.Collections.IComparer
    Private mSortColumn As Integer
    Private mSortOrder As SortOrder

    Public Sub New(ByVal sortColumn As Integer, ByVal sortOrder As SortOrder)
        mSortColumn = sortColumn
        mSortOrder = sortOrder
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim retval As Integer
        Dim item1 As ListViewItem = CType(x, ListViewItem)
        Dim item2 As ListViewItem = CType(y, ListViewItem)
        ' Both cells are parsed with CDate, so text that is not a date raises an exception out of
        ' the sort instead of placing the row.
        If (mSortColumn = 0) Then
            retval = Date.Compare(CDate(item1.Text), CDate(item2.Text))
        Else
            retval = Date.Compare(CDate(item1.SubItems(mSortColumn).Text), _
            CDate(item2.SubItems(mSortColumn).Text))
        End If
        ' Negating swaps the order: a row with the earlier date compares below zero ascending and
        ' above zero descending.
        If (mSortOrder = SortOrder.Descending) Then
            Return -retval
        Else
            Return retval
        End If

    End Function

    Public Enum SortOrder As Integer
        Ascending = 0
        Descending = 1
    End Enum

End Class

''' <summary>
''' SortOrder here resolves to System.Windows.Forms.SortOrder. String comparison puts "10" before
''' "9", so numeric columns need ListViewNumericSort.
''' Trimmed texts compare ordinally, as VB's = < > do, so textMatch's ID walks agree with this order.
''' A cell that a short row lacks compares as empty text.
''' </summary>
Public Class ListViewStringSort
    Implements System.Collections.IComparer
    Private mSortColumn As Integer
    Private mSortOrder As SortOrder

    Public Sub New( _
    ByVal sortColumn As Integer, _
    ByVal sortOrder As SortOrder)
        mSortColumn = sortColumn
        mSortOrder = sortOrder
    End Sub
    Public Function Compare( _
    ByVal x As Object, _
    ByVal y As Object) As Integer _
    Implements System.Collections.IComparer.Compare
        Dim lvi1 As ListViewItem = _
        CType(x, ListViewItem)
        Dim lvi2 As ListViewItem = _
        CType(y, ListViewItem)
        Dim retval As Integer
        If mSortColumn = 0 Then
            ' Trim drops surrounding spaces first, so "  b" and "b" compare equal.
            retval = String.CompareOrdinal(lvi1.Text.Trim, lvi2.Text.Trim)
        Else
            ' A missing cell becomes empty text, which ordinally precedes any non-empty text, so
            ' short rows lead in ascending order and trail in descending order.
            retval = String.CompareOrdinal(If(mSortColumn < lvi1.SubItems.Count, lvi1.SubItems(mSortColumn).Text.Trim, ""), _
            If(mSortColumn < lvi2.SubItems.Count, lvi2.SubItems(mSortColumn).Text.Trim, ""))
        End If
        If (mSortOrder = SortOrder.Descending) Then
            Return -retval
        Else
            Return retval
        End If
    End Function
End Class

''' <summary>
''' Cells that IsNumeric rejects, or that a short row lacks, compare as 9999999. In ascending
''' order they follow every smaller number, and in descending order they come first.
''' </summary>
Public Class ListViewNumericSort
    Implements System.Collections.IComparer
    Private mSortColumn As Integer
    Private mSortOrder As SortOrder

    Public Sub New( _
         ByVal sortColumn As Integer, _
         ByVal sortOrder As SortOrder)
        mSortColumn = sortColumn
        mSortOrder = sortOrder
    End Sub
    Public Function Compare( _
    ByVal x As Object, _
    ByVal y As Object) As Integer _
    Implements System.Collections.IComparer.Compare
        Dim lvi1 As ListViewItem = _
        CType(x, ListViewItem)
        Dim lvi2 As ListViewItem = _
        CType(y, ListViewItem)
        Dim retval As Integer
        ' Decimal holds the parsed value without binary rounding, so "0.1" and "0.10" compare
        ' equal.
        Dim fl1, fl2 As Decimal
        If mSortColumn = 0 Then
            ' IsNumeric guards CDec, so text it rejects never reaches the conversion. For example
            ' "12" becomes 12 while "n/a" becomes 9999999, giving the ascending order "9", "12",
            ' "n/a".
            If IsNumeric(lvi1.Text) Then
                fl1 = CDec(lvi1.Text)
            Else : fl1 = 9999999
            End If
            If IsNumeric(lvi2.Text) Then
                fl2 = CDec(lvi2.Text)
            Else : fl2 = 9999999
            End If
            ' Compare them.
            retval = Decimal.Compare(fl1, fl2)
        Else
            ' AndAlso skips the SubItems lookup when the row has too few cells, so a short row is
            ' never indexed past its end.
            If mSortColumn < lvi1.SubItems.Count AndAlso IsNumeric(lvi1.SubItems(mSortColumn).Text) Then
                fl1 = CDec(lvi1.SubItems(mSortColumn).Text)
            Else : fl1 = 9999999
            End If
            If mSortColumn < lvi2.SubItems.Count AndAlso IsNumeric(lvi2.SubItems(mSortColumn).Text) Then
                fl2 = CDec(lvi2.SubItems(mSortColumn).Text)
            Else : fl2 = 9999999
            End If
            retval = Decimal.Compare(fl1, fl2)
        End If
        If (mSortOrder = SortOrder.Descending) Then
            Return -retval
        Else
            Return retval
        End If
    End Function
End Class
''' <summary>
''' Orders rows the same way as ListViewColumnSorter but takes the Windows Forms SortOrder rather
''' than a nested enum.
''' </summary>
Public Class ListViewDateSort
    Implements System.Collections.IComparer
    Private mSortColumn As Integer
    Private mSortOrder As SortOrder

    Public Sub New(ByVal sortColumn As Integer, ByVal sortOrder As SortOrder)
        mSortColumn = sortColumn
        mSortOrder = sortOrder
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
    Implements System.Collections.IComparer.Compare
        Dim lvi1 As ListViewItem = CType(x, ListViewItem)
        Dim lvi2 As ListViewItem = CType(y, ListViewItem)
        Dim retval As Integer
        If mSortColumn = 0 Then
            retval = Date.Compare(CDate(lvi1.Text), CDate(lvi2.Text))
        Else
            ' Both rows must have this column and both cells must parse as dates; otherwise
            ' SubItems or CDate raises an exception.
            retval = Date.Compare(CDate(lvi1.SubItems(mSortColumn).Text), _
            CDate(lvi2.SubItems(mSortColumn).Text))
        End If
        If (mSortOrder = SortOrder.Descending) Then
            Return -retval
        Else
            Return retval
        End If
    End Function
End Class
