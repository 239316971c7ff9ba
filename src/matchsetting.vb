''' <summary>
''' A dialog offers two rules for matching duplicate IDs between two files and shows a worked
''' example of the chosen rule in txtdupid. Load builds both example texts and then checks chkdup1,
''' whose handler fills txtdupid. The two check boxes clear each other like option buttons. OK
''' closes the dialog with DialogResult.OK for the caller to read.
''' </summary>
Public Class matchsetting
    ''' <summary>
    ''' These are the example texts for the two check boxes. The handlers copy them into txtdupid.
    ''' </summary>
    Private txt1 As String
    Private txt2 As String

#Region " Windows Form Designer generated code "

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

    Private Sub matchsetting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim t As String
        t = "Eg.  File I:  line   ID      File II:  line   ID" & vbNewLine
        t = t & "                1    ID01              11     ID01" & vbNewLine
        t = t & "                2    ID01              12     ID01" & vbNewLine
        t = t & "                                       13     ID01"
        txt1 = t & vbNewLine & "File I line 1 will match with File II line 11; line 2 will match with line 12; output 2 lines"
        txt2 = t & vbNewLine & "File I line 1 will match with File II line 11, and then line 2 with line 11, output 2 lines"
        ' Setting Checked raises chkdup1_CheckedChanged, which shows txt1, so txt1 must already be
        ' built.
        chkdup1.Checked = True
        chkdup2.Checked = False
    End Sub

    Private Sub chkdup1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkdup1.CheckedChanged
        If chkdup1.Checked Then
            ' The other box is cleared only when this one becomes checked, so unchecking a box by
            ' hand leaves both unchecked.
            chkdup2.Checked = False
            txtdupid.Text = txt1
        End If
    End Sub

    Private Sub chkdup2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkdup2.CheckedChanged
        If chkdup2.Checked Then
            chkdup1.Checked = False
            txtdupid.Text = txt2
        End If
    End Sub
End Class
