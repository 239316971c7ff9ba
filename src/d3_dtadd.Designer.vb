<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class d3_dtadd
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(d3_dtadd))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnbrowstothdata = New System.Windows.Forms.Button()
        Me.lbltitle = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.txtoutdata = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btncancel = New System.Windows.Forms.Button()
        Me.lblid = New System.Windows.Forms.Label()
        Me.cbxid = New System.Windows.Forms.ComboBox()
        Me.lstdata = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.txtoutputnotes = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btndeldata = New System.Windows.Forms.Button()
        Me.btnchgoutput = New System.Windows.Forms.Button()
        Me.btnaboutme = New System.Windows.Forms.Button()
        Me.chkcommonvar = New System.Windows.Forms.CheckBox()
        Me.chkidcompress = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(28, 109)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 25)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "*Data files:"
        '
        'btnbrowstothdata
        '
        Me.btnbrowstothdata.Location = New System.Drawing.Point(1188, 97)
        Me.btnbrowstothdata.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btnbrowstothdata.Name = "btnbrowstothdata"
        Me.btnbrowstothdata.Size = New System.Drawing.Size(152, 44)
        Me.btnbrowstothdata.TabIndex = 2
        Me.btnbrowstothdata.Text = "Add "
        Me.btnbrowstothdata.UseVisualStyleBackColor = True
        '
        'lbltitle
        '
        Me.lbltitle.AutoSize = True
        Me.lbltitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltitle.Location = New System.Drawing.Point(24, 36)
        Me.lbltitle.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lbltitle.Name = "lbltitle"
        Me.lbltitle.Size = New System.Drawing.Size(396, 26)
        Me.lbltitle.TabIndex = 380
        Me.lbltitle.Text = "Append data files (combine records)"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(952, 758)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(186, 81)
        Me.btnOK.TabIndex = 381
        Me.btnOK.Text = "Run"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'txtoutdata
        '
        Me.txtoutdata.Location = New System.Drawing.Point(490, 797)
        Me.txtoutdata.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.txtoutdata.Name = "txtoutdata"
        Me.txtoutdata.Size = New System.Drawing.Size(367, 31)
        Me.txtoutdata.TabIndex = 384
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(484, 758)
        Me.Label5.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(223, 25)
        Me.Label5.TabIndex = 385
        Me.Label5.Text = "Output data file name:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(872, 803)
        Me.Label6.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 25)
        Me.Label6.TabIndex = 386
        Me.Label6.Text = ".xls"
        '
        'btncancel
        '
        Me.btncancel.Location = New System.Drawing.Point(1149, 758)
        Me.btncancel.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(189, 81)
        Me.btncancel.TabIndex = 389
        Me.btncancel.Text = "Cancel"
        Me.btncancel.UseVisualStyleBackColor = True
        '
        'lblid
        '
        Me.lblid.AutoSize = True
        Me.lblid.Location = New System.Drawing.Point(28, 756)
        Me.lblid.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblid.Name = "lblid"
        Me.lblid.Size = New System.Drawing.Size(254, 25)
        Me.lblid.TabIndex = 394
        Me.lblid.Text = "ID (subject identification):"
        '
        'cbxid
        '
        Me.cbxid.AllowDrop = True
        Me.cbxid.FormattingEnabled = True
        Me.cbxid.Location = New System.Drawing.Point(34, 794)
        Me.cbxid.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.cbxid.Name = "cbxid"
        Me.cbxid.Size = New System.Drawing.Size(440, 33)
        Me.cbxid.TabIndex = 393
        Me.cbxid.TabStop = False
        '
        'lstdata
        '
        Me.lstdata.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader2})
        Me.lstdata.FullRowSelect = True
        Me.lstdata.GridLines = True
        Me.lstdata.Location = New System.Drawing.Point(30, 150)
        Me.lstdata.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.lstdata.Name = "lstdata"
        Me.lstdata.Size = New System.Drawing.Size(1306, 482)
        Me.lstdata.TabIndex = 397
        Me.lstdata.UseCompatibleStateImageBehavior = False
        Me.lstdata.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Data file name"
        Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader3.Width = 555
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Output ID*"
        Me.ColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader2.Width = 71
        '
        'txtoutputnotes
        '
        Me.txtoutputnotes.BackColor = System.Drawing.SystemColors.Control
        Me.txtoutputnotes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtoutputnotes.Enabled = False
        Me.txtoutputnotes.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.txtoutputnotes.Location = New System.Drawing.Point(34, 647)
        Me.txtoutputnotes.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.txtoutputnotes.Multiline = True
        Me.txtoutputnotes.Name = "txtoutputnotes"
        Me.txtoutputnotes.Size = New System.Drawing.Size(1306, 69)
        Me.txtoutputnotes.TabIndex = 399
        Me.txtoutputnotes.Text = resources.GetString("txtoutputnotes.Text")
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 200
        '
        'btndeldata
        '
        Me.btndeldata.Location = New System.Drawing.Point(1024, 97)
        Me.btndeldata.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btndeldata.Name = "btndeldata"
        Me.btndeldata.Size = New System.Drawing.Size(152, 44)
        Me.btndeldata.TabIndex = 400
        Me.btndeldata.Text = "Delete "
        Me.btndeldata.UseVisualStyleBackColor = True
        '
        'btnchgoutput
        '
        Me.btnchgoutput.Location = New System.Drawing.Point(780, 97)
        Me.btnchgoutput.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btnchgoutput.Name = "btnchgoutput"
        Me.btnchgoutput.Size = New System.Drawing.Size(232, 44)
        Me.btnchgoutput.TabIndex = 401
        Me.btnchgoutput.Text = "Change output ID"
        Me.btnchgoutput.UseVisualStyleBackColor = True
        '
        'btnaboutme
        '
        Me.btnaboutme.BackColor = System.Drawing.Color.Yellow
        Me.btnaboutme.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnaboutme.Location = New System.Drawing.Point(1280, 22)
        Me.btnaboutme.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.btnaboutme.Name = "btnaboutme"
        Me.btnaboutme.Size = New System.Drawing.Size(60, 50)
        Me.btnaboutme.TabIndex = 402
        Me.btnaboutme.Text = "?"
        Me.btnaboutme.UseVisualStyleBackColor = False
        '
        'chkcommonvar
        '
        Me.chkcommonvar.AutoSize = True
        Me.chkcommonvar.Location = New System.Drawing.Point(416, 108)
        Me.chkcommonvar.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.chkcommonvar.Name = "chkcommonvar"
        Me.chkcommonvar.Size = New System.Drawing.Size(288, 29)
        Me.chkcommonvar.TabIndex = 404
        Me.chkcommonvar.Text = "Output common variables"
        Me.chkcommonvar.UseVisualStyleBackColor = True
        '
        'chkidcompress
        '
        Me.chkidcompress.AutoSize = True
        Me.chkidcompress.Location = New System.Drawing.Point(34, 847)
        Me.chkidcompress.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.chkidcompress.Name = "chkidcompress"
        Me.chkidcompress.Size = New System.Drawing.Size(406, 29)
        Me.chkidcompress.TabIndex = 405
        Me.chkidcompress.Text = "remove leading && trailing spaces of ID"
        Me.chkidcompress.UseVisualStyleBackColor = True
        '
        'd3_dtadd
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.ClientSize = New System.Drawing.Size(1392, 933)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkidcompress)
        Me.Controls.Add(Me.chkcommonvar)
        Me.Controls.Add(Me.btnaboutme)
        Me.Controls.Add(Me.btnchgoutput)
        Me.Controls.Add(Me.btndeldata)
        Me.Controls.Add(Me.txtoutputnotes)
        Me.Controls.Add(Me.lstdata)
        Me.Controls.Add(Me.lblid)
        Me.Controls.Add(Me.cbxid)
        Me.Controls.Add(Me.btncancel)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtoutdata)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lbltitle)
        Me.Controls.Add(Me.btnbrowstothdata)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Name = "d3_dtadd"
        Me.ShowIcon = False
        Me.Text = " "
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnbrowstothdata As System.Windows.Forms.Button
    Friend WithEvents lbltitle As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents txtoutdata As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btncancel As System.Windows.Forms.Button
    Friend WithEvents lblid As System.Windows.Forms.Label
    Friend WithEvents cbxid As System.Windows.Forms.ComboBox
    Friend WithEvents lstdata As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtoutputnotes As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btndeldata As System.Windows.Forms.Button
    Friend WithEvents btnchgoutput As System.Windows.Forms.Button
    Friend WithEvents btnaboutme As System.Windows.Forms.Button
    Friend WithEvents chkcommonvar As System.Windows.Forms.CheckBox
    Friend WithEvents chkidcompress As System.Windows.Forms.CheckBox
End Class
