<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class view_inputlabel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(view_inputlabel))
        Me.cmdnext = New System.Windows.Forms.Button()
        Me.lblslt = New System.Windows.Forms.Label()
        Me.txtinput = New System.Windows.Forms.TextBox()
        Me.txthistory = New System.Windows.Forms.TextBox()
        Me.rbn3 = New System.Windows.Forms.RadioButton()
        Me.rbn4 = New System.Windows.Forms.RadioButton()
        Me.rbn1 = New System.Windows.Forms.RadioButton()
        Me.rbn2 = New System.Windows.Forms.RadioButton()
        Me.lblenter = New System.Windows.Forms.Label()
        Me.cmdexit = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.rbn5 = New System.Windows.Forms.RadioButton()
        Me.btnaboutme = New System.Windows.Forms.Button()
        Me.txtcode = New System.Windows.Forms.TextBox()
        Me.rbn6 = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'cmdnext
        '
        Me.cmdnext.Location = New System.Drawing.Point(474, 272)
        Me.cmdnext.Name = "cmdnext"
        Me.cmdnext.Size = New System.Drawing.Size(206, 38)
        Me.cmdnext.TabIndex = 0
        Me.cmdnext.Text = "Save -> Next >>"
        Me.cmdnext.UseVisualStyleBackColor = True
        '
        'lblslt
        '
        Me.lblslt.AutoSize = True
        Me.lblslt.Location = New System.Drawing.Point(21, 82)
        Me.lblslt.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblslt.Name = "lblslt"
        Me.lblslt.Size = New System.Drawing.Size(132, 20)
        Me.lblslt.TabIndex = 1
        Me.lblslt.Text = "Select coding for:"
        '
        'txtinput
        '
        Me.txtinput.Location = New System.Drawing.Point(26, 38)
        Me.txtinput.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtinput.Name = "txtinput"
        Me.txtinput.Size = New System.Drawing.Size(606, 26)
        Me.txtinput.TabIndex = 2
        '
        'txthistory
        '
        Me.txthistory.BackColor = System.Drawing.SystemColors.Control
        Me.txthistory.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txthistory.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txthistory.Location = New System.Drawing.Point(26, 318)
        Me.txthistory.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txthistory.Multiline = True
        Me.txthistory.Name = "txthistory"
        Me.txthistory.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txthistory.Size = New System.Drawing.Size(654, 226)
        Me.txthistory.TabIndex = 3
        Me.txthistory.WordWrap = False
        '
        'rbn3
        '
        Me.rbn3.AutoSize = True
        Me.rbn3.Location = New System.Drawing.Point(26, 195)
        Me.rbn3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbn3.Name = "rbn3"
        Me.rbn3.Size = New System.Drawing.Size(161, 24)
        Me.rbn3.TabIndex = 7
        Me.rbn3.TabStop = True
        Me.rbn3.Text = "1=Male 2=Female"
        Me.rbn3.UseVisualStyleBackColor = True
        '
        'rbn4
        '
        Me.rbn4.AutoSize = True
        Me.rbn4.Location = New System.Drawing.Point(327, 195)
        Me.rbn4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbn4.Name = "rbn4"
        Me.rbn4.Size = New System.Drawing.Size(161, 24)
        Me.rbn4.TabIndex = 8
        Me.rbn4.TabStop = True
        Me.rbn4.Text = "1=Female 2=Male"
        Me.rbn4.UseVisualStyleBackColor = True
        '
        'rbn1
        '
        Me.rbn1.AutoSize = True
        Me.rbn1.Location = New System.Drawing.Point(26, 160)
        Me.rbn1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbn1.Name = "rbn1"
        Me.rbn1.Size = New System.Drawing.Size(161, 24)
        Me.rbn1.TabIndex = 9
        Me.rbn1.TabStop = True
        Me.rbn1.Text = "0=Male 1=Female"
        Me.rbn1.UseVisualStyleBackColor = True
        '
        'rbn2
        '
        Me.rbn2.AutoSize = True
        Me.rbn2.Location = New System.Drawing.Point(327, 160)
        Me.rbn2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbn2.Name = "rbn2"
        Me.rbn2.Size = New System.Drawing.Size(161, 24)
        Me.rbn2.TabIndex = 10
        Me.rbn2.TabStop = True
        Me.rbn2.Text = "0=Female 1=Male"
        Me.rbn2.UseVisualStyleBackColor = True
        '
        'lblenter
        '
        Me.lblenter.AutoSize = True
        Me.lblenter.Location = New System.Drawing.Point(21, 14)
        Me.lblenter.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblenter.Name = "lblenter"
        Me.lblenter.Size = New System.Drawing.Size(116, 20)
        Me.lblenter.TabIndex = 11
        Me.lblenter.Text = "Enter label for: "
        '
        'cmdexit
        '
        Me.cmdexit.Location = New System.Drawing.Point(250, 272)
        Me.cmdexit.Name = "cmdexit"
        Me.cmdexit.Size = New System.Drawing.Size(206, 38)
        Me.cmdexit.TabIndex = 12
        Me.cmdexit.Text = "Save -> Exit"
        Me.cmdexit.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(26, 272)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(206, 38)
        Me.cmdClear.TabIndex = 13
        Me.cmdClear.Text = "Clear"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'rbn5
        '
        Me.rbn5.AutoSize = True
        Me.rbn5.Location = New System.Drawing.Point(26, 231)
        Me.rbn5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbn5.Name = "rbn5"
        Me.rbn5.Size = New System.Drawing.Size(170, 24)
        Me.rbn5.TabIndex = 15
        Me.rbn5.TabStop = True
        Me.rbn5.Text = "treat as continuous"
        Me.rbn5.UseVisualStyleBackColor = True
        '
        'btnaboutme
        '
        Me.btnaboutme.BackColor = System.Drawing.Color.Yellow
        Me.btnaboutme.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnaboutme.Location = New System.Drawing.Point(664, 34)
        Me.btnaboutme.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnaboutme.Name = "btnaboutme"
        Me.btnaboutme.Size = New System.Drawing.Size(40, 35)
        Me.btnaboutme.TabIndex = 419
        Me.btnaboutme.Text = "?"
        Me.btnaboutme.UseVisualStyleBackColor = False
        '
        'txtcode
        '
        Me.txtcode.Location = New System.Drawing.Point(56, 120)
        Me.txtcode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtcode.Name = "txtcode"
        Me.txtcode.Size = New System.Drawing.Size(576, 26)
        Me.txtcode.TabIndex = 423
        Me.txtcode.Text = "defined coding"
        '
        'rbn6
        '
        Me.rbn6.AutoSize = True
        Me.rbn6.Location = New System.Drawing.Point(26, 125)
        Me.rbn6.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbn6.Name = "rbn6"
        Me.rbn6.Size = New System.Drawing.Size(21, 20)
        Me.rbn6.TabIndex = 422
        Me.rbn6.TabStop = True
        Me.rbn6.UseVisualStyleBackColor = True
        '
        'view_inputlabel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(723, 578)
        Me.Controls.Add(Me.txtcode)
        Me.Controls.Add(Me.rbn6)
        Me.Controls.Add(Me.btnaboutme)
        Me.Controls.Add(Me.rbn5)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdexit)
        Me.Controls.Add(Me.lblenter)
        Me.Controls.Add(Me.rbn2)
        Me.Controls.Add(Me.rbn1)
        Me.Controls.Add(Me.rbn4)
        Me.Controls.Add(Me.rbn3)
        Me.Controls.Add(Me.txthistory)
        Me.Controls.Add(Me.txtinput)
        Me.Controls.Add(Me.lblslt)
        Me.Controls.Add(Me.cmdnext)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "view_inputlabel"
        Me.Text = "Input Labels"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdnext As System.Windows.Forms.Button
    Friend WithEvents lblslt As System.Windows.Forms.Label
    Friend WithEvents txtinput As System.Windows.Forms.TextBox
    Friend WithEvents txthistory As System.Windows.Forms.TextBox
    Friend WithEvents rbn3 As System.Windows.Forms.RadioButton
    Friend WithEvents rbn4 As System.Windows.Forms.RadioButton
    Friend WithEvents rbn1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbn2 As System.Windows.Forms.RadioButton
    Friend WithEvents lblenter As System.Windows.Forms.Label
    Friend WithEvents cmdexit As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents rbn5 As System.Windows.Forms.RadioButton
    Friend WithEvents btnaboutme As Button
    Friend WithEvents txtcode As System.Windows.Forms.TextBox
    Friend WithEvents rbn6 As System.Windows.Forms.RadioButton
End Class
