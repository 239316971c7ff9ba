''' <summary>
''' Window that hosts MainFrame.dstvw (MainFrame.viewdstvw).
''' </summary>
Public Class view_list
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.ClientSize = New System.Drawing.Size(600, 700)
        Me.Name = "view_list"
        Me.Text = "Data distribution"
        Me.ResumeLayout(False)
    End Sub

    ' Closing would dispose dstvw with the form, so the window is only hidden.
    Private Sub view_list_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
