<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class matchsetting
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.chkdup2 = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkdup1 = New System.Windows.Forms.CheckBox()
        Me.txtdupid = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(684, 97)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(118, 49)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'chkdup2
        '
        Me.chkdup2.AutoSize = True
        Me.chkdup2.Location = New System.Drawing.Point(18, 120)
        Me.chkdup2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkdup2.Name = "chkdup2"
        Me.chkdup2.Size = New System.Drawing.Size(372, 24)
        Me.chkdup2.TabIndex = 8
        Me.chkdup2.Text = "Match each line in File I with the 1st line in File II"
        Me.chkdup2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 23)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(322, 20)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Options for matching lines with duplicated ID"
        '
        'chkdup1
        '
        Me.chkdup1.AutoSize = True
        Me.chkdup1.Location = New System.Drawing.Point(18, 71)
        Me.chkdup1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkdup1.Name = "chkdup1"
        Me.chkdup1.Size = New System.Drawing.Size(268, 24)
        Me.chkdup1.TabIndex = 5
        Me.chkdup1.Text = "Match File I with File II line by line"
        Me.chkdup1.UseVisualStyleBackColor = True
        '
        'txtdupid
        '
        Me.txtdupid.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtdupid.Location = New System.Drawing.Point(18, 177)
        Me.txtdupid.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtdupid.Multiline = True
        Me.txtdupid.Name = "txtdupid"
        Me.txtdupid.ReadOnly = True
        Me.txtdupid.Size = New System.Drawing.Size(790, 181)
        Me.txtdupid.TabIndex = 10
        '
        'matchsetting
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(837, 389)
        Me.ControlBox = False
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.txtdupid)
        Me.Controls.Add(Me.chkdup2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkdup1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "matchsetting"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options for matching File I with File II"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents chkdup2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkdup1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtdupid As System.Windows.Forms.TextBox

End Class
