''' <summary>
''' Menu form that, when it loads, lists in two text boxes what each of two text tools does; its
''' buttons open those tool forms and its link asks showHelp for help using this form's name.
''' </summary>
Public Class textTools
    Private Sub textTools_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Each numbered item is joined on with vbCrLf, so it starts a new line in TextBox1.
        Dim tmp As String = "To:"
        tmp = tmp & vbCrLf & "  (1) remove header and/or footnotes; "
        tmp = tmp & vbCrLf & "  (2) delete column(s) and/or rows;"
        tmp = tmp & vbCrLf & "  (3) change/add column titles;"
        tmp = tmp & vbCrLf & "  (4) change delimiter;"
        tmp = tmp & vbCrLf & "  (5) remove quote(s) if the text file contains quoted strings;"
        tmp = tmp & vbCrLf & "  (6) check if rows and columns lined up;"
        tmp = tmp & vbCrLf & "  (7) create text file by copy and paste"
        tmp = tmp & vbCrLf & "  (8) append text files"

        Me.TextBox1.Text = tmp


        ' The second list uses the same format for TextBox2, and its item (4) has sub-items (a) to
        ' (c).
        Dim tmp2 As String = "To:"
        tmp2 = tmp2 & vbCrLf & "  (1) copy and paste text;"
        tmp2 = tmp2 & vbCrLf & "  (2) delete column(s) and/or rows;"
        tmp2 = tmp2 & vbCrLf & "  (3) change/add column titles;"
        tmp2 = tmp2 & vbCrLf & "  (4) match two files by primary ID column, and output:"
        tmp2 = tmp2 & vbCrLf & "     (a) matched lines; or "
        tmp2 = tmp2 & vbCrLf & "     (b) un-matched lines;  or "
        tmp2 = tmp2 & vbCrLf & "     (c) combined columns"

        Me.TextBox2.Text = tmp2

    End Sub

    Private Sub btntrim_Click(sender As Object, e As EventArgs) Handles btntrim.Click
        ' The form is named by type, so VB's default instance is shown and focused, and repeated
        ' clicks reuse that one instance.
        textTrim.Show()
        textTrim.Focus()
    End Sub

    Private Sub btnmatch_Click(sender As Object, e As EventArgs) Handles btnmatch.Click
        textMatch.Show()
        textMatch.Focus()
    End Sub

    Private Sub lnkfollowme_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkfollowme.LinkClicked
        ' The help shown depends on the Name property, trimmed, not on the window caption.
        Call showHelp(Me.Name.ToString.Trim)

    End Sub
End Class
