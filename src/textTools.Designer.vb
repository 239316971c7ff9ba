<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class textTools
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(textTools))
        Me.btntrim = New System.Windows.Forms.Button()
        Me.btnmatch = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.lnkfollowme = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout
        '
        'btntrim
        '
        Me.btntrim.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btntrim.Location = New System.Drawing.Point(18, 32)
        Me.btntrim.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btntrim.Name = "btntrim"
        Me.btntrim.Size = New System.Drawing.Size(280, 103)
        Me.btntrim.TabIndex = 0
        Me.btntrim.Text = "Trim a text file"
        Me.btntrim.UseVisualStyleBackColor = true
        '
        'btnmatch
        '
        Me.btnmatch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnmatch.Location = New System.Drawing.Point(18, 312)
        Me.btnmatch.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnmatch.Name = "btnmatch"
        Me.btnmatch.Size = New System.Drawing.Size(280, 103)
        Me.btnmatch.TabIndex = 1
        Me.btnmatch.Text = "Trim, match and combine two text files"
        Me.btnmatch.UseVisualStyleBackColor = true
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.TextBox1.Location = New System.Drawing.Point(351, 32)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox1.Multiline = true
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = true
        Me.TextBox1.Size = New System.Drawing.Size(582, 258)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.TextBox2.Location = New System.Drawing.Point(351, 312)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox2.Multiline = true
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = true
        Me.TextBox2.Size = New System.Drawing.Size(582, 258)
        Me.TextBox2.TabIndex = 4
        Me.TextBox2.Text = resources.GetString("TextBox2.Text")
        '
        'lnkfollowme
        '
        Me.lnkfollowme.AutoSize = true
        Me.lnkfollowme.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lnkfollowme.Location = New System.Drawing.Point(18, 606)
        Me.lnkfollowme.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lnkfollowme.Name = "lnkfollowme"
        Me.lnkfollowme.Size = New System.Drawing.Size(178, 25)
        Me.lnkfollowme.TabIndex = 5
        Me.lnkfollowme.TabStop = true
        Me.lnkfollowme.Text = "Follow me exercise"
        '
        'textTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9!, 20!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = true
        Me.ClientSize = New System.Drawing.Size(964, 657)
        Me.Controls.Add(Me.lnkfollowme)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnmatch)
        Me.Controls.Add(Me.btntrim)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "textTools"
        Me.Text = "EmpowerStats: Trim, match, combine, and convert text file(s)"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents btntrim As System.Windows.Forms.Button
    Friend WithEvents btnmatch As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents lnkfollowme As System.Windows.Forms.LinkLabel
End Class
