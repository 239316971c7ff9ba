<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class d4_mvar2mobs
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
        Me.lstvars = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtnewvidx = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btncancel = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtoutdata = New System.Windows.Forms.TextBox()
        Me.btnaboutme = New System.Windows.Forms.Button()
        Me.chkdelmissing = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lstvars
        '
        Me.lstvars.AllowDrop = True
        Me.lstvars.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader6, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader7})
        Me.lstvars.FullRowSelect = True
        Me.lstvars.Location = New System.Drawing.Point(21, 66)
        Me.lstvars.Margin = New System.Windows.Forms.Padding(4)
        Me.lstvars.Name = "lstvars"
        Me.lstvars.Size = New System.Drawing.Size(824, 555)
        Me.lstvars.TabIndex = 379
        Me.lstvars.TabStop = False
        Me.lstvars.UseCompatibleStateImageBehavior = False
        Me.lstvars.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "varid"
        Me.ColumnHeader1.Width = 0
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 106
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Label"
        Me.ColumnHeader3.Width = 147
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "type"
        Me.ColumnHeader6.Width = 0
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Keep the var"
        Me.ColumnHeader4.Width = 81
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Transpose to new var name"
        Me.ColumnHeader5.Width = 160
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Index var value"
        Me.ColumnHeader7.Width = 98
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 43)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 17)
        Me.Label1.TabIndex = 388
        Me.Label1.Text = "Variables"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(18, 11)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(362, 17)
        Me.Label4.TabIndex = 391
        Me.Label4.Text = "Transpose  Multiple variables to Multiple records"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(851, 74)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(130, 17)
        Me.Label6.TabIndex = 395
        Me.Label6.Text = "New index variable:"
        '
        'txtnewvidx
        '
        Me.txtnewvidx.Location = New System.Drawing.Point(855, 98)
        Me.txtnewvidx.Margin = New System.Windows.Forms.Padding(4)
        Me.txtnewvidx.Name = "txtnewvidx"
        Me.txtnewvidx.Size = New System.Drawing.Size(159, 22)
        Me.txtnewvidx.TabIndex = 396
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(855, 462)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(194, 59)
        Me.btnOK.TabIndex = 397
        Me.btnOK.Text = "Run"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btncancel
        '
        Me.btncancel.Location = New System.Drawing.Point(855, 562)
        Me.btncancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(194, 60)
        Me.btncancel.TabIndex = 397
        Me.btncancel.Text = "Cancel"
        Me.btncancel.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(1019, 310)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 17)
        Me.Label7.TabIndex = 400
        Me.Label7.Text = ".xls"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(851, 286)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(210, 17)
        Me.Label8.TabIndex = 399
        Me.Label8.Text = "Output file name (tab delimited):"
        '
        'txtoutdata
        '
        Me.txtoutdata.Location = New System.Drawing.Point(855, 306)
        Me.txtoutdata.Margin = New System.Windows.Forms.Padding(4)
        Me.txtoutdata.Name = "txtoutdata"
        Me.txtoutdata.Size = New System.Drawing.Size(159, 22)
        Me.txtoutdata.TabIndex = 398
        '
        'btnaboutme
        '
        Me.btnaboutme.BackColor = System.Drawing.Color.Yellow
        Me.btnaboutme.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnaboutme.Location = New System.Drawing.Point(1012, 14)
        Me.btnaboutme.Margin = New System.Windows.Forms.Padding(4)
        Me.btnaboutme.Name = "btnaboutme"
        Me.btnaboutme.Size = New System.Drawing.Size(36, 28)
        Me.btnaboutme.TabIndex = 422
        Me.btnaboutme.Text = "?"
        Me.btnaboutme.UseVisualStyleBackColor = False
        '
        'chkdelmissing
        '
        Me.chkdelmissing.AutoSize = True
        Me.chkdelmissing.Location = New System.Drawing.Point(855, 201)
        Me.chkdelmissing.Margin = New System.Windows.Forms.Padding(4)
        Me.chkdelmissing.Name = "chkdelmissing"
        Me.chkdelmissing.Size = New System.Drawing.Size(157, 21)
        Me.chkdelmissing.TabIndex = 436
        Me.chkdelmissing.Text = "Delete missing visits"
        Me.chkdelmissing.UseVisualStyleBackColor = True
        '
        'd4_mvar2mobs
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.ClientSize = New System.Drawing.Size(1083, 638)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkdelmissing)
        Me.Controls.Add(Me.btnaboutme)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtoutdata)
        Me.Controls.Add(Me.btncancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtnewvidx)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstvars)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "d4_mvar2mobs"
        Me.ShowIcon = False
        Me.Text = "d4_tp"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstvars As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtnewvidx As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btncancel As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtoutdata As System.Windows.Forms.TextBox
    Friend WithEvents btnaboutme As Button
    Friend WithEvents chkdelmissing As CheckBox
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents ColumnHeader5 As ColumnHeader
    Friend WithEvents ColumnHeader7 As ColumnHeader
End Class
