''' <summary>
''' Shows a text file (MainFrame.viewtxtfile, the R log in a1_newproject).
''' </summary>
Public Class view_text
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read-only, unwrapped, fixed-width text box docked to fill the form.
    ''' </summary>
    Friend WithEvents txt As System.Windows.Forms.TextBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.txt = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        Me.txt.Multiline = True
        Me.txt.ScrollBars = ScrollBars.Both
        Me.txt.WordWrap = False
        Me.txt.ReadOnly = True
        Me.txt.Dock = DockStyle.Fill
        Me.txt.Font = New System.Drawing.Font("Courier New", 9)
        Me.txt.Name = "txt"
        Me.ClientSize = New System.Drawing.Size(700, 600)
        Me.Controls.Add(Me.txt)
        Me.Name = "view_text"
        Me.Text = "view_text"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
