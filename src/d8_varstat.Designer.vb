<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class d8_varstat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(d8_varstat))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtvpref = New System.Windows.Forms.TextBox()
        Me.btnsltnv = New System.Windows.Forms.Button()
        Me.sltnv = New System.Windows.Forms.CheckedListBox()
        Me.lblvpref = New System.Windows.Forms.Label()
        Me.cbxtime = New System.Windows.Forms.ComboBox()
        Me.lbladdtime = New System.Windows.Forms.Label()
        Me.lsttime = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btncancel = New System.Windows.Forms.Button()
        Me.btnaboutme = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblxvar = New System.Windows.Forms.Label()
        Me.lstxvar = New System.Windows.Forms.ListView()
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lstcovf = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblcovf = New System.Windows.Forms.Label()
        Me.chkreg = New System.Windows.Forms.RadioButton()
        Me.chkprofile = New System.Windows.Forms.RadioButton()
        Me.chkanova = New System.Windows.Forms.RadioButton()
        Me.chkpair = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(26, 22)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(282, 17)
        Me.Label4.TabIndex = 580
        Me.Label4.Text = "Calculate statistics within each record"
        '
        'txtvpref
        '
        Me.txtvpref.Location = New System.Drawing.Point(482, 72)
        Me.txtvpref.Margin = New System.Windows.Forms.Padding(4)
        Me.txtvpref.Name = "txtvpref"
        Me.txtvpref.Size = New System.Drawing.Size(58, 22)
        Me.txtvpref.TabIndex = 579
        '
        'btnsltnv
        '
        Me.btnsltnv.Location = New System.Drawing.Point(243, 68)
        Me.btnsltnv.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnsltnv.Name = "btnsltnv"
        Me.btnsltnv.Size = New System.Drawing.Size(177, 30)
        Me.btnsltnv.TabIndex = 577
        Me.btnsltnv.Text = "Select output variables"
        Me.btnsltnv.UseVisualStyleBackColor = True
        '
        'sltnv
        '
        Me.sltnv.FormattingEnabled = True
        Me.sltnv.Location = New System.Drawing.Point(243, 101)
        Me.sltnv.Name = "sltnv"
        Me.sltnv.Size = New System.Drawing.Size(297, 106)
        Me.sltnv.TabIndex = 576
        '
        'lblvpref
        '
        Me.lblvpref.AutoSize = True
        Me.lblvpref.Location = New System.Drawing.Point(427, 75)
        Me.lblvpref.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblvpref.Name = "lblvpref"
        Me.lblvpref.Size = New System.Drawing.Size(47, 17)
        Me.lblvpref.TabIndex = 578
        Me.lblvpref.Text = "Prefix:"
        '
        'cbxtime
        '
        Me.cbxtime.FormattingEnabled = True
        Me.cbxtime.Items.AddRange(New Object() {"Time", "Test"})
        Me.cbxtime.Location = New System.Drawing.Point(600, 223)
        Me.cbxtime.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cbxtime.Name = "cbxtime"
        Me.cbxtime.Size = New System.Drawing.Size(78, 24)
        Me.cbxtime.TabIndex = 575
        Me.cbxtime.Text = "Time"
        '
        'lbladdtime
        '
        Me.lbladdtime.AutoSize = True
        Me.lbladdtime.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lbladdtime.Location = New System.Drawing.Point(558, 226)
        Me.lbladdtime.Name = "lbladdtime"
        Me.lbladdtime.Size = New System.Drawing.Size(33, 17)
        Me.lbladdtime.TabIndex = 574
        Me.lbladdtime.Text = "Add"
        '
        'lsttime
        '
        Me.lsttime.AllowDrop = True
        Me.lsttime.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9})
        Me.lsttime.FullRowSelect = True
        Me.lsttime.HideSelection = False
        Me.lsttime.Location = New System.Drawing.Point(561, 250)
        Me.lsttime.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lsttime.MinimumSize = New System.Drawing.Size(117, 400)
        Me.lsttime.Name = "lsttime"
        Me.lsttime.Size = New System.Drawing.Size(117, 429)
        Me.lsttime.TabIndex = 573
        Me.lsttime.TabStop = False
        Me.lsttime.UseCompatibleStateImageBehavior = False
        Me.lsttime.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Time"
        '
        'btncancel
        '
        Me.btncancel.Location = New System.Drawing.Point(561, 151)
        Me.btncancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(117, 56)
        Me.btncancel.TabIndex = 569
        Me.btncancel.Text = "Cancel"
        Me.btncancel.UseVisualStyleBackColor = True
        '
        'btnaboutme
        '
        Me.btnaboutme.BackColor = System.Drawing.Color.Yellow
        Me.btnaboutme.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnaboutme.Location = New System.Drawing.Point(633, 22)
        Me.btnaboutme.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnaboutme.Name = "btnaboutme"
        Me.btnaboutme.Size = New System.Drawing.Size(35, 28)
        Me.btnaboutme.TabIndex = 567
        Me.btnaboutme.Text = "?"
        Me.btnaboutme.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(561, 68)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(117, 57)
        Me.btnOK.TabIndex = 568
        Me.btnOK.Text = "Run"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblxvar
        '
        Me.lblxvar.AutoSize = True
        Me.lblxvar.Location = New System.Drawing.Point(287, 223)
        Me.lblxvar.Name = "lblxvar"
        Me.lblxvar.Size = New System.Drawing.Size(83, 17)
        Me.lblxvar.TabIndex = 566
        Me.lblxvar.Text = "Variable (X)"
        '
        'lstxvar
        '
        Me.lstxvar.AllowDrop = True
        Me.lstxvar.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader17, Me.ColumnHeader18, Me.ColumnHeader19, Me.ColumnHeader20})
        Me.lstxvar.FullRowSelect = True
        Me.lstxvar.HideSelection = False
        Me.lstxvar.Location = New System.Drawing.Point(290, 250)
        Me.lstxvar.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstxvar.MinimumSize = New System.Drawing.Size(250, 400)
        Me.lstxvar.Name = "lstxvar"
        Me.lstxvar.Size = New System.Drawing.Size(250, 429)
        Me.lstxvar.TabIndex = 565
        Me.lstxvar.TabStop = False
        Me.lstxvar.UseCompatibleStateImageBehavior = False
        Me.lstxvar.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader17
        '
        Me.ColumnHeader17.Text = "varid"
        Me.ColumnHeader17.Width = 0
        '
        'ColumnHeader18
        '
        Me.ColumnHeader18.Text = "Variable"
        Me.ColumnHeader18.Width = 180
        '
        'ColumnHeader19
        '
        Me.ColumnHeader19.Text = "Label"
        Me.ColumnHeader19.Width = 0
        '
        'ColumnHeader20
        '
        Me.ColumnHeader20.Text = "type"
        Me.ColumnHeader20.Width = 0
        '
        'lstcovf
        '
        Me.lstcovf.AllowDrop = True
        Me.lstcovf.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader7, Me.ColumnHeader8})
        Me.lstcovf.FullRowSelect = True
        Me.lstcovf.HideSelection = False
        Me.lstcovf.Location = New System.Drawing.Point(26, 250)
        Me.lstcovf.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstcovf.MinimumSize = New System.Drawing.Size(250, 400)
        Me.lstcovf.Name = "lstcovf"
        Me.lstcovf.Size = New System.Drawing.Size(250, 429)
        Me.lstcovf.TabIndex = 564
        Me.lstcovf.TabStop = False
        Me.lstcovf.UseCompatibleStateImageBehavior = False
        Me.lstcovf.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "varid"
        Me.ColumnHeader4.Width = 0
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Variable"
        Me.ColumnHeader5.Width = 162
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Label"
        Me.ColumnHeader7.Width = 0
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "type"
        Me.ColumnHeader8.Width = 0
        '
        'lblcovf
        '
        Me.lblcovf.AutoSize = True
        Me.lblcovf.Location = New System.Drawing.Point(22, 223)
        Me.lblcovf.Name = "lblcovf"
        Me.lblcovf.Size = New System.Drawing.Size(60, 17)
        Me.lblcovf.TabIndex = 563
        Me.lblcovf.Text = "Variable"
        '
        'chkreg
        '
        Me.chkreg.AutoSize = True
        Me.chkreg.Location = New System.Drawing.Point(26, 68)
        Me.chkreg.Name = "chkreg"
        Me.chkreg.Size = New System.Drawing.Size(101, 21)
        Me.chkreg.TabIndex = 581
        Me.chkreg.TabStop = True
        Me.chkreg.Text = "Regression"
        Me.chkreg.UseVisualStyleBackColor = True
        '
        'chkprofile
        '
        Me.chkprofile.AutoSize = True
        Me.chkprofile.Location = New System.Drawing.Point(26, 107)
        Me.chkprofile.Name = "chkprofile"
        Me.chkprofile.Size = New System.Drawing.Size(146, 21)
        Me.chkprofile.TabIndex = 582
        Me.chkprofile.TabStop = True
        Me.chkprofile.Text = "Profile comparison"
        Me.chkprofile.UseVisualStyleBackColor = True
        '
        'chkanova
        '
        Me.chkanova.AutoSize = True
        Me.chkanova.Location = New System.Drawing.Point(26, 146)
        Me.chkanova.Name = "chkanova"
        Me.chkanova.Size = New System.Drawing.Size(121, 21)
        Me.chkanova.TabIndex = 583
        Me.chkanova.TabStop = True
        Me.chkanova.Text = "ANOVA / t-test"
        Me.chkanova.UseVisualStyleBackColor = True
        '
        'chkpair
        '
        Me.chkpair.AutoSize = True
        Me.chkpair.Location = New System.Drawing.Point(26, 185)
        Me.chkpair.Name = "chkpair"
        Me.chkpair.Size = New System.Drawing.Size(162, 21)
        Me.chkpair.TabIndex = 584
        Me.chkpair.TabStop = True
        Me.chkpair.Text = "Change for each pair"
        Me.chkpair.UseVisualStyleBackColor = True
        '
        'd8_varstat
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.ClientSize = New System.Drawing.Size(729, 720)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkpair)
        Me.Controls.Add(Me.chkanova)
        Me.Controls.Add(Me.chkprofile)
        Me.Controls.Add(Me.chkreg)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtvpref)
        Me.Controls.Add(Me.btnsltnv)
        Me.Controls.Add(Me.sltnv)
        Me.Controls.Add(Me.lblvpref)
        Me.Controls.Add(Me.cbxtime)
        Me.Controls.Add(Me.lbladdtime)
        Me.Controls.Add(Me.lsttime)
        Me.Controls.Add(Me.btncancel)
        Me.Controls.Add(Me.btnaboutme)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblxvar)
        Me.Controls.Add(Me.lstxvar)
        Me.Controls.Add(Me.lstcovf)
        Me.Controls.Add(Me.lblcovf)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "d8_varstat"
        Me.ShowIcon = False
        Me.Text = "d8_varstat"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtvpref As System.Windows.Forms.TextBox
    Friend WithEvents btnsltnv As System.Windows.Forms.Button
    Friend WithEvents sltnv As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblvpref As System.Windows.Forms.Label
    Friend WithEvents cbxtime As System.Windows.Forms.ComboBox
    Friend WithEvents lbladdtime As System.Windows.Forms.Label
    Friend WithEvents lsttime As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btncancel As System.Windows.Forms.Button
    Friend WithEvents btnaboutme As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblxvar As System.Windows.Forms.Label
    Friend WithEvents lstxvar As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader17 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader18 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader19 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader20 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lstcovf As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblcovf As System.Windows.Forms.Label
    Friend WithEvents chkreg As System.Windows.Forms.RadioButton
    Friend WithEvents chkprofile As System.Windows.Forms.RadioButton
    Friend WithEvents chkanova As System.Windows.Forms.RadioButton
    Friend WithEvents chkpair As System.Windows.Forms.RadioButton
End Class
