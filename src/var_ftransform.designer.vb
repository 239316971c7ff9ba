<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class var_ftransform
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(var_ftransform))
        Me.lblnewname = New System.Windows.Forms.Label()
        Me.lbloldname = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chklog = New System.Windows.Forms.CheckBox()
        Me.chklog10 = New System.Windows.Forms.CheckBox()
        Me.chkexp = New System.Windows.Forms.CheckBox()
        Me.chkexp10 = New System.Windows.Forms.CheckBox()
        Me.chksqrt = New System.Windows.Forms.CheckBox()
        Me.chkinv = New System.Windows.Forms.CheckBox()
        Me.chkfloor = New System.Windows.Forms.CheckBox()
        Me.chkround = New System.Windows.Forms.CheckBox()
        Me.cbxround = New System.Windows.Forms.ComboBox()
        Me.chkx2 = New System.Windows.Forms.CheckBox()
        Me.chkceiling = New System.Windows.Forms.CheckBox()
        Me.btncancel = New System.Windows.Forms.Button()
        Me.btnsave = New System.Windows.Forms.Button()
        Me.chkabs = New System.Windows.Forms.CheckBox()
        Me.chkexp2 = New System.Windows.Forms.CheckBox()
        Me.chklog2 = New System.Windows.Forms.CheckBox()
        Me.chk2str = New System.Windows.Forms.CheckBox()
        Me.txtstrl = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtstrc = New System.Windows.Forms.TextBox()
        Me.chk2num = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkreplace = New System.Windows.Forms.CheckBox()
        Me.txtorigin = New System.Windows.Forms.TextBox()
        Me.chknum2date = New System.Windows.Forms.CheckBox()
        Me.chkuniqueNum = New System.Windows.Forms.CheckBox()
        Me.chk2percentile = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtrescale1 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtrescale0 = New System.Windows.Forms.TextBox()
        Me.chkrescale = New System.Windows.Forms.CheckBox()
        Me.txtID1 = New System.Windows.Forms.TextBox()
        Me.chkrepeats = New System.Windows.Forms.CheckBox()
        Me.txt2find = New System.Windows.Forms.TextBox()
        Me.chkfindStr = New System.Windows.Forms.CheckBox()
        Me.chkbcpower = New System.Windows.Forms.CheckBox()
        Me.txtzsbyvar = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtzsref = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtzssd = New System.Windows.Forms.TextBox()
        Me.chkzscore = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtzsmean = New System.Windows.Forms.TextBox()
        Me.Panl0 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtzstratum = New System.Windows.Forms.TextBox()
        Me.lblzstratum = New System.Windows.Forms.Label()
        Me.Panl1 = New System.Windows.Forms.Panel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtformula = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtorigin2 = New System.Windows.Forms.TextBox()
        Me.chkdate2num = New System.Windows.Forms.CheckBox()
        Me.chkdate2ymd = New System.Windows.Forms.CheckBox()
        Me.cbxdatefmt = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txt4blank = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.sufstr = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.prestr = New System.Windows.Forms.TextBox()
        Me.lstStr2 = New System.Windows.Forms.TextBox()
        Me.lstStr1 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnaboutme = New System.Windows.Forms.Button()
        Me.chksumby = New System.Windows.Forms.CheckBox()
        Me.txtID2 = New System.Windows.Forms.TextBox()
        Me.Panl0.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panl1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblnewname
        '
        Me.lblnewname.AutoSize = True
        Me.lblnewname.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblnewname.Location = New System.Drawing.Point(638, 56)
        Me.lblnewname.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblnewname.Name = "lblnewname"
        Me.lblnewname.Size = New System.Drawing.Size(137, 25)
        Me.lblnewname.TabIndex = 10
        Me.lblnewname.Text = "New var name"
        '
        'lbloldname
        '
        Me.lbloldname.AutoSize = True
        Me.lbloldname.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lbloldname.Location = New System.Drawing.Point(22, 58)
        Me.lbloldname.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lbloldname.Name = "lbloldname"
        Me.lbloldname.Size = New System.Drawing.Size(100, 25)
        Me.lbloldname.TabIndex = 9
        Me.lbloldname.Text = "Var Name"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 16)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(212, 25)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Original variable name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(638, 14)
        Me.Label2.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(245, 25)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Output new variable name:"
        '
        'chklog
        '
        Me.chklog.AutoSize = True
        Me.chklog.Location = New System.Drawing.Point(18, 21)
        Me.chklog.Margin = New System.Windows.Forms.Padding(6)
        Me.chklog.Name = "chklog"
        Me.chklog.Size = New System.Drawing.Size(53, 29)
        Me.chklog.TabIndex = 13
        Me.chklog.Text = "ln"
        Me.chklog.UseVisualStyleBackColor = True
        '
        'chklog10
        '
        Me.chklog10.AutoSize = True
        Me.chklog10.Location = New System.Drawing.Point(351, 21)
        Me.chklog10.Margin = New System.Windows.Forms.Padding(6)
        Me.chklog10.Name = "chklog10"
        Me.chklog10.Size = New System.Drawing.Size(86, 29)
        Me.chklog10.TabIndex = 15
        Me.chklog10.Text = "log10"
        Me.chklog10.UseVisualStyleBackColor = True
        '
        'chkexp
        '
        Me.chkexp.AutoSize = True
        Me.chkexp.Location = New System.Drawing.Point(18, 64)
        Me.chkexp.Margin = New System.Windows.Forms.Padding(6)
        Me.chkexp.Name = "chkexp"
        Me.chkexp.Size = New System.Drawing.Size(66, 29)
        Me.chkexp.TabIndex = 16
        Me.chkexp.Text = "e^x"
        Me.chkexp.UseVisualStyleBackColor = True
        '
        'chkexp10
        '
        Me.chkexp10.AutoSize = True
        Me.chkexp10.Location = New System.Drawing.Point(351, 64)
        Me.chkexp10.Margin = New System.Windows.Forms.Padding(6)
        Me.chkexp10.Name = "chkexp10"
        Me.chkexp10.Size = New System.Drawing.Size(77, 29)
        Me.chkexp10.TabIndex = 17
        Me.chkexp10.Text = "10^x"
        Me.chkexp10.UseVisualStyleBackColor = True
        '
        'chksqrt
        '
        Me.chksqrt.AutoSize = True
        Me.chksqrt.Location = New System.Drawing.Point(188, 108)
        Me.chksqrt.Margin = New System.Windows.Forms.Padding(6)
        Me.chksqrt.Name = "chksqrt"
        Me.chksqrt.Size = New System.Drawing.Size(70, 29)
        Me.chksqrt.TabIndex = 18
        Me.chksqrt.Text = "sqrt"
        Me.chksqrt.UseVisualStyleBackColor = True
        '
        'chkinv
        '
        Me.chkinv.AutoSize = True
        Me.chkinv.Location = New System.Drawing.Point(18, 108)
        Me.chkinv.Margin = New System.Windows.Forms.Padding(6)
        Me.chkinv.Name = "chkinv"
        Me.chkinv.Size = New System.Drawing.Size(65, 29)
        Me.chkinv.TabIndex = 19
        Me.chkinv.Text = "1/x"
        Me.chkinv.UseVisualStyleBackColor = True
        '
        'chkfloor
        '
        Me.chkfloor.AutoSize = True
        Me.chkfloor.Location = New System.Drawing.Point(18, 152)
        Me.chkfloor.Margin = New System.Windows.Forms.Padding(6)
        Me.chkfloor.Name = "chkfloor"
        Me.chkfloor.Size = New System.Drawing.Size(165, 29)
        Me.chkfloor.TabIndex = 20
        Me.chkfloor.Text = "floor (3.45 = 3)"
        Me.chkfloor.UseVisualStyleBackColor = True
        '
        'chkround
        '
        Me.chkround.AutoSize = True
        Me.chkround.Location = New System.Drawing.Point(18, 195)
        Me.chkround.Margin = New System.Windows.Forms.Padding(6)
        Me.chkround.Name = "chkround"
        Me.chkround.Size = New System.Drawing.Size(116, 29)
        Me.chkround.TabIndex = 21
        Me.chkround.Text = "Round to"
        Me.chkround.UseVisualStyleBackColor = True
        '
        'cbxround
        '
        Me.cbxround.FormattingEnabled = True
        Me.cbxround.Items.AddRange(New Object() {"1", "0.1", "0.01", "0.001", "0.0001"})
        Me.cbxround.Location = New System.Drawing.Point(188, 190)
        Me.cbxround.Margin = New System.Windows.Forms.Padding(6)
        Me.cbxround.Name = "cbxround"
        Me.cbxround.Size = New System.Drawing.Size(357, 32)
        Me.cbxround.TabIndex = 22
        '
        'chkx2
        '
        Me.chkx2.AutoSize = True
        Me.chkx2.Location = New System.Drawing.Point(351, 108)
        Me.chkx2.Margin = New System.Windows.Forms.Padding(6)
        Me.chkx2.Name = "chkx2"
        Me.chkx2.Size = New System.Drawing.Size(66, 29)
        Me.chkx2.TabIndex = 23
        Me.chkx2.Text = "x^2"
        Me.chkx2.UseVisualStyleBackColor = True
        '
        'chkceiling
        '
        Me.chkceiling.AutoSize = True
        Me.chkceiling.Location = New System.Drawing.Point(351, 152)
        Me.chkceiling.Margin = New System.Windows.Forms.Padding(6)
        Me.chkceiling.Name = "chkceiling"
        Me.chkceiling.Size = New System.Drawing.Size(183, 29)
        Me.chkceiling.TabIndex = 30
        Me.chkceiling.Text = "ceiling (3.45 = 4)"
        Me.chkceiling.UseVisualStyleBackColor = True
        '
        'btncancel
        '
        Me.btncancel.Location = New System.Drawing.Point(1344, 1018)
        Me.btncancel.Margin = New System.Windows.Forms.Padding(6)
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(135, 61)
        Me.btncancel.TabIndex = 31
        Me.btncancel.Text = "Cancel"
        Me.btncancel.UseVisualStyleBackColor = True
        '
        'btnsave
        '
        Me.btnsave.Location = New System.Drawing.Point(1082, 1018)
        Me.btnsave.Margin = New System.Windows.Forms.Padding(6)
        Me.btnsave.Name = "btnsave"
        Me.btnsave.Size = New System.Drawing.Size(252, 61)
        Me.btnsave.TabIndex = 32
        Me.btnsave.Text = "Save"
        Me.btnsave.UseVisualStyleBackColor = True
        '
        'chkabs
        '
        Me.chkabs.AutoSize = True
        Me.chkabs.Location = New System.Drawing.Point(18, 238)
        Me.chkabs.Margin = New System.Windows.Forms.Padding(6)
        Me.chkabs.Name = "chkabs"
        Me.chkabs.Size = New System.Drawing.Size(94, 29)
        Me.chkabs.TabIndex = 33
        Me.chkabs.Text = "abs(x)"
        Me.chkabs.UseVisualStyleBackColor = True
        '
        'chkexp2
        '
        Me.chkexp2.AutoSize = True
        Me.chkexp2.Location = New System.Drawing.Point(188, 64)
        Me.chkexp2.Margin = New System.Windows.Forms.Padding(6)
        Me.chkexp2.Name = "chkexp2"
        Me.chkexp2.Size = New System.Drawing.Size(66, 29)
        Me.chkexp2.TabIndex = 35
        Me.chkexp2.Text = "2^x"
        Me.chkexp2.UseVisualStyleBackColor = True
        '
        'chklog2
        '
        Me.chklog2.AutoSize = True
        Me.chklog2.Location = New System.Drawing.Point(188, 21)
        Me.chklog2.Margin = New System.Windows.Forms.Padding(6)
        Me.chklog2.Name = "chklog2"
        Me.chklog2.Size = New System.Drawing.Size(75, 29)
        Me.chklog2.TabIndex = 34
        Me.chklog2.Text = "log2"
        Me.chklog2.UseVisualStyleBackColor = True
        '
        'chk2str
        '
        Me.chk2str.AutoSize = True
        Me.chk2str.Location = New System.Drawing.Point(18, 412)
        Me.chk2str.Margin = New System.Windows.Forms.Padding(6)
        Me.chk2str.Name = "chk2str"
        Me.chk2str.Size = New System.Drawing.Size(181, 29)
        Me.chk2str.TabIndex = 36
        Me.chk2str.Text = "To String, length"
        Me.chk2str.UseVisualStyleBackColor = True
        '
        'txtstrl
        '
        Me.txtstrl.Location = New System.Drawing.Point(252, 414)
        Me.txtstrl.Margin = New System.Windows.Forms.Padding(6)
        Me.txtstrl.Name = "txtstrl"
        Me.txtstrl.Size = New System.Drawing.Size(82, 29)
        Me.txtstrl.TabIndex = 37
        Me.txtstrl.Text = "6"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(358, 418)
        Me.Label4.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 25)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "prefix:"
        '
        'txtstrc
        '
        Me.txtstrc.Location = New System.Drawing.Point(443, 416)
        Me.txtstrc.Margin = New System.Windows.Forms.Padding(6)
        Me.txtstrc.Name = "txtstrc"
        Me.txtstrc.Size = New System.Drawing.Size(103, 29)
        Me.txtstrc.TabIndex = 39
        Me.txtstrc.Text = "0"
        '
        'chk2num
        '
        Me.chk2num.AutoSize = True
        Me.chk2num.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk2num.Location = New System.Drawing.Point(18, 736)
        Me.chk2num.Margin = New System.Windows.Forms.Padding(6)
        Me.chk2num.Name = "chk2num"
        Me.chk2num.Size = New System.Drawing.Size(537, 29)
        Me.chk2num.TabIndex = 40
        Me.chk2num.Text = "Remove non-numeric character, clean to numeric"
        Me.chk2num.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(450, 27)
        Me.Label5.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 25)
        Me.Label5.TabIndex = 43
        Me.Label5.Text = "with"
        '
        'chkreplace
        '
        Me.chkreplace.AutoSize = True
        Me.chkreplace.Location = New System.Drawing.Point(16, 21)
        Me.chkreplace.Margin = New System.Windows.Forms.Padding(6)
        Me.chkreplace.Name = "chkreplace"
        Me.chkreplace.Size = New System.Drawing.Size(114, 29)
        Me.chkreplace.TabIndex = 41
        Me.chkreplace.Text = "Replace "
        Me.chkreplace.UseVisualStyleBackColor = True
        '
        'txtorigin
        '
        Me.txtorigin.Location = New System.Drawing.Point(252, 458)
        Me.txtorigin.Margin = New System.Windows.Forms.Padding(6)
        Me.txtorigin.Name = "txtorigin"
        Me.txtorigin.Size = New System.Drawing.Size(294, 29)
        Me.txtorigin.TabIndex = 56
        Me.txtorigin.Text = "1899-12-30"
        '
        'chknum2date
        '
        Me.chknum2date.AutoSize = True
        Me.chknum2date.Location = New System.Drawing.Point(18, 458)
        Me.chknum2date.Margin = New System.Windows.Forms.Padding(6)
        Me.chknum2date.Name = "chknum2date"
        Me.chknum2date.Size = New System.Drawing.Size(216, 29)
        Me.chknum2date.TabIndex = 55
        Me.chknum2date.Text = "Num. to date, origin: "
        Me.chknum2date.UseVisualStyleBackColor = True
        '
        'chkuniqueNum
        '
        Me.chkuniqueNum.AutoSize = True
        Me.chkuniqueNum.Location = New System.Drawing.Point(663, 906)
        Me.chkuniqueNum.Margin = New System.Windows.Forms.Padding(6)
        Me.chkuniqueNum.Name = "chkuniqueNum"
        Me.chkuniqueNum.Size = New System.Drawing.Size(345, 29)
        Me.chkuniqueNum.TabIndex = 57
        Me.chkuniqueNum.Text = "Unique code, by variable (optional):"
        Me.chkuniqueNum.UseVisualStyleBackColor = True
        '
        'chk2percentile
        '
        Me.chk2percentile.AutoSize = True
        Me.chk2percentile.Location = New System.Drawing.Point(18, 326)
        Me.chk2percentile.Margin = New System.Windows.Forms.Padding(6)
        Me.chk2percentile.Name = "chk2percentile"
        Me.chk2percentile.Size = New System.Drawing.Size(265, 29)
        Me.chk2percentile.TabIndex = 64
        Me.chk2percentile.Text = "Convert to percentile (0-1)"
        Me.chk2percentile.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(346, 381)
        Me.Label8.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(0, 25)
        Me.Label8.TabIndex = 63
        '
        'txtrescale1
        '
        Me.txtrescale1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtrescale1.Location = New System.Drawing.Point(443, 364)
        Me.txtrescale1.Margin = New System.Windows.Forms.Padding(6)
        Me.txtrescale1.Name = "txtrescale1"
        Me.txtrescale1.Size = New System.Drawing.Size(103, 33)
        Me.txtrescale1.TabIndex = 62
        Me.txtrescale1.Text = "1"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(358, 374)
        Me.Label7.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 25)
        Me.Label7.TabIndex = 61
        Me.Label7.Text = "to"
        '
        'txtrescale0
        '
        Me.txtrescale0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtrescale0.Location = New System.Drawing.Point(252, 364)
        Me.txtrescale0.Margin = New System.Windows.Forms.Padding(6)
        Me.txtrescale0.Name = "txtrescale0"
        Me.txtrescale0.Size = New System.Drawing.Size(82, 33)
        Me.txtrescale0.TabIndex = 60
        Me.txtrescale0.Text = "0"
        '
        'chkrescale
        '
        Me.chkrescale.AutoSize = True
        Me.chkrescale.Location = New System.Drawing.Point(18, 369)
        Me.chkrescale.Margin = New System.Windows.Forms.Padding(6)
        Me.chkrescale.Name = "chkrescale"
        Me.chkrescale.Size = New System.Drawing.Size(136, 29)
        Me.chkrescale.TabIndex = 59
        Me.chkrescale.Text = "Re-scale to"
        Me.chkrescale.UseVisualStyleBackColor = True
        '
        'txtID1
        '
        Me.txtID1.Location = New System.Drawing.Point(1082, 906)
        Me.txtID1.Margin = New System.Windows.Forms.Padding(6)
        Me.txtID1.Name = "txtID1"
        Me.txtID1.Size = New System.Drawing.Size(179, 29)
        Me.txtID1.TabIndex = 65
        '
        'chkrepeats
        '
        Me.chkrepeats.AutoSize = True
        Me.chkrepeats.Location = New System.Drawing.Point(662, 1008)
        Me.chkrepeats.Margin = New System.Windows.Forms.Padding(6)
        Me.chkrepeats.Name = "chkrepeats"
        Me.chkrepeats.Size = New System.Drawing.Size(267, 29)
        Me.chkrepeats.TabIndex = 67
        Me.chkrepeats.Text = "Counts of repeated coding"
        Me.chkrepeats.UseVisualStyleBackColor = True
        '
        'txt2find
        '
        Me.txt2find.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt2find.Location = New System.Drawing.Point(243, 104)
        Me.txt2find.Margin = New System.Windows.Forms.Padding(6)
        Me.txt2find.Name = "txt2find"
        Me.txt2find.Size = New System.Drawing.Size(381, 31)
        Me.txt2find.TabIndex = 69
        '
        'chkfindStr
        '
        Me.chkfindStr.AutoSize = True
        Me.chkfindStr.Location = New System.Drawing.Point(14, 20)
        Me.chkfindStr.Margin = New System.Windows.Forms.Padding(6)
        Me.chkfindStr.Name = "chkfindStr"
        Me.chkfindStr.Size = New System.Drawing.Size(126, 29)
        Me.chkfindStr.TabIndex = 68
        Me.chkfindStr.Text = "To search"
        Me.chkfindStr.UseVisualStyleBackColor = True
        '
        'chkbcpower
        '
        Me.chkbcpower.AutoSize = True
        Me.chkbcpower.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkbcpower.Location = New System.Drawing.Point(18, 282)
        Me.chkbcpower.Margin = New System.Windows.Forms.Padding(6)
        Me.chkbcpower.Name = "chkbcpower"
        Me.chkbcpower.Size = New System.Drawing.Size(239, 28)
        Me.chkbcpower.TabIndex = 77
        Me.chkbcpower.Text = "Box-Cox Transformation"
        Me.chkbcpower.UseVisualStyleBackColor = True
        '
        'txtzsbyvar
        '
        Me.txtzsbyvar.Location = New System.Drawing.Point(338, 36)
        Me.txtzsbyvar.Margin = New System.Windows.Forms.Padding(6)
        Me.txtzsbyvar.Name = "txtzsbyvar"
        Me.txtzsbyvar.Size = New System.Drawing.Size(203, 29)
        Me.txtzsbyvar.TabIndex = 98
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(186, 36)
        Me.Label16.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(120, 25)
        Me.Label16.TabIndex = 97
        Me.Label16.Text = "Stratified by:"
        '
        'txtzsref
        '
        Me.txtzsref.Location = New System.Drawing.Point(261, 327)
        Me.txtzsref.Margin = New System.Windows.Forms.Padding(6)
        Me.txtzsref.Name = "txtzsref"
        Me.txtzsref.Size = New System.Drawing.Size(280, 29)
        Me.txtzsref.TabIndex = 96
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(48, 327)
        Me.Label15.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(162, 25)
        Me.Label15.TabIndex = 95
        Me.Label15.Text = "Reference group:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(36, 268)
        Me.Label14.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(452, 25)
        Me.Label14.TabIndex = 94
        Me.Label14.Text = "Apply Mean/SD from reference group (eg. POP=1)"
        '
        'txtzssd
        '
        Me.txtzssd.Location = New System.Drawing.Point(132, 219)
        Me.txtzssd.Margin = New System.Windows.Forms.Padding(6)
        Me.txtzssd.Name = "txtzssd"
        Me.txtzssd.Size = New System.Drawing.Size(410, 29)
        Me.txtzssd.TabIndex = 93
        '
        'chkzscore
        '
        Me.chkzscore.AutoSize = True
        Me.chkzscore.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkzscore.Location = New System.Drawing.Point(14, 33)
        Me.chkzscore.Margin = New System.Windows.Forms.Padding(6)
        Me.chkzscore.Name = "chkzscore"
        Me.chkzscore.Size = New System.Drawing.Size(108, 28)
        Me.chkzscore.TabIndex = 88
        Me.chkzscore.Text = "Z-score"
        Me.chkzscore.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(36, 86)
        Me.Label11.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(449, 25)
        Me.Label11.TabIndex = 90
        Me.Label11.Text = "Apply Mean/SD (If stratified, separated by comma)"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(40, 172)
        Me.Label12.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(62, 25)
        Me.Label12.TabIndex = 91
        Me.Label12.Text = "Mean"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(40, 219)
        Me.Label13.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(42, 25)
        Me.Label13.TabIndex = 92
        Me.Label13.Text = "Std"
        '
        'txtzsmean
        '
        Me.txtzsmean.Location = New System.Drawing.Point(132, 174)
        Me.txtzsmean.Margin = New System.Windows.Forms.Padding(6)
        Me.txtzsmean.Name = "txtzsmean"
        Me.txtzsmean.Size = New System.Drawing.Size(410, 29)
        Me.txtzsmean.TabIndex = 89
        '
        'Panl0
        '
        Me.Panl0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panl0.Controls.Add(Me.chk2str)
        Me.Panl0.Controls.Add(Me.txtstrl)
        Me.Panl0.Controls.Add(Me.GroupBox1)
        Me.Panl0.Controls.Add(Me.Label4)
        Me.Panl0.Controls.Add(Me.chklog)
        Me.Panl0.Controls.Add(Me.txtstrc)
        Me.Panl0.Controls.Add(Me.chklog10)
        Me.Panl0.Controls.Add(Me.chkexp)
        Me.Panl0.Controls.Add(Me.chkexp10)
        Me.Panl0.Controls.Add(Me.chksqrt)
        Me.Panl0.Controls.Add(Me.chkinv)
        Me.Panl0.Controls.Add(Me.chknum2date)
        Me.Panl0.Controls.Add(Me.txtorigin)
        Me.Panl0.Controls.Add(Me.chkfloor)
        Me.Panl0.Controls.Add(Me.chkround)
        Me.Panl0.Controls.Add(Me.cbxround)
        Me.Panl0.Controls.Add(Me.chkx2)
        Me.Panl0.Controls.Add(Me.chkceiling)
        Me.Panl0.Controls.Add(Me.chkabs)
        Me.Panl0.Controls.Add(Me.chkbcpower)
        Me.Panl0.Controls.Add(Me.chklog2)
        Me.Panl0.Controls.Add(Me.chkexp2)
        Me.Panl0.Controls.Add(Me.chkrescale)
        Me.Panl0.Controls.Add(Me.chk2percentile)
        Me.Panl0.Controls.Add(Me.txtrescale0)
        Me.Panl0.Controls.Add(Me.Label8)
        Me.Panl0.Controls.Add(Me.Label7)
        Me.Panl0.Controls.Add(Me.txtrescale1)
        Me.Panl0.Location = New System.Drawing.Point(26, 111)
        Me.Panl0.Margin = New System.Windows.Forms.Padding(4)
        Me.Panl0.Name = "Panl0"
        Me.Panl0.Size = New System.Drawing.Size(577, 926)
        Me.Panl0.TabIndex = 99
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.txtzstratum)
        Me.GroupBox1.Controls.Add(Me.lblzstratum)
        Me.GroupBox1.Controls.Add(Me.chkzscore)
        Me.GroupBox1.Controls.Add(Me.txtzsmean)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.txtzsref)
        Me.GroupBox1.Controls.Add(Me.txtzsbyvar)
        Me.GroupBox1.Controls.Add(Me.txtzssd)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 520)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(557, 393)
        Me.GroupBox1.TabIndex = 78
        Me.GroupBox1.TabStop = False
        '
        'txtzstratum
        '
        Me.txtzstratum.Enabled = False
        Me.txtzstratum.Location = New System.Drawing.Point(132, 128)
        Me.txtzstratum.Margin = New System.Windows.Forms.Padding(6)
        Me.txtzstratum.Name = "txtzstratum"
        Me.txtzstratum.Size = New System.Drawing.Size(410, 29)
        Me.txtzstratum.TabIndex = 101
        '
        'lblzstratum
        '
        Me.lblzstratum.AutoSize = True
        Me.lblzstratum.Enabled = False
        Me.lblzstratum.Location = New System.Drawing.Point(40, 130)
        Me.lblzstratum.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblzstratum.Name = "lblzstratum"
        Me.lblzstratum.Size = New System.Drawing.Size(80, 25)
        Me.lblzstratum.TabIndex = 102
        Me.lblzstratum.Text = "Stratum"
        '
        'Panl1
        '
        Me.Panl1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panl1.Controls.Add(Me.GroupBox3)
        Me.Panl1.Controls.Add(Me.GroupBox2)
        Me.Panl1.Controls.Add(Me.lstStr2)
        Me.Panl1.Controls.Add(Me.lstStr1)
        Me.Panl1.Controls.Add(Me.Label18)
        Me.Panl1.Controls.Add(Me.Label10)
        Me.Panl1.Controls.Add(Me.chkreplace)
        Me.Panl1.Controls.Add(Me.Label5)
        Me.Panl1.Controls.Add(Me.chk2num)
        Me.Panl1.Location = New System.Drawing.Point(645, 111)
        Me.Panl1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panl1.Name = "Panl1"
        Me.Panl1.Size = New System.Drawing.Size(837, 776)
        Me.Panl1.TabIndex = 100
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.txtformula)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.txtorigin2)
        Me.GroupBox3.Controls.Add(Me.chkdate2num)
        Me.GroupBox3.Controls.Add(Me.chkdate2ymd)
        Me.GroupBox3.Controls.Add(Me.cbxdatefmt)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 495)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Size = New System.Drawing.Size(828, 222)
        Me.GroupBox3.TabIndex = 99
        Me.GroupBox3.TabStop = False
        '
        'txtformula
        '
        Me.txtformula.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtformula.Location = New System.Drawing.Point(544, 170)
        Me.txtformula.Margin = New System.Windows.Forms.Padding(6)
        Me.txtformula.Name = "txtformula"
        Me.txtformula.Size = New System.Drawing.Size(261, 31)
        Me.txtformula.TabIndex = 93
        Me.txtformula.Text = "Y, M, D, W"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 26)
        Me.Label6.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(255, 25)
        Me.Label6.TabIndex = 92
        Me.Label6.Text = "Date/time String， format as:"
        '
        'txtorigin2
        '
        Me.txtorigin2.Location = New System.Drawing.Point(342, 69)
        Me.txtorigin2.Margin = New System.Windows.Forms.Padding(6)
        Me.txtorigin2.Name = "txtorigin2"
        Me.txtorigin2.Size = New System.Drawing.Size(165, 29)
        Me.txtorigin2.TabIndex = 61
        Me.txtorigin2.Text = "1899-12-30"
        '
        'chkdate2num
        '
        Me.chkdate2num.AutoSize = True
        Me.chkdate2num.Location = New System.Drawing.Point(14, 70)
        Me.chkdate2num.Margin = New System.Windows.Forms.Padding(6)
        Me.chkdate2num.Name = "chkdate2num"
        Me.chkdate2num.Size = New System.Drawing.Size(199, 29)
        Me.chkdate2num.TabIndex = 89
        Me.chkdate2num.Text = "To numeric, origin:"
        Me.chkdate2num.UseVisualStyleBackColor = True
        '
        'chkdate2ymd
        '
        Me.chkdate2ymd.AutoSize = True
        Me.chkdate2ymd.Location = New System.Drawing.Point(14, 134)
        Me.chkdate2ymd.Margin = New System.Windows.Forms.Padding(6)
        Me.chkdate2ymd.Name = "chkdate2ymd"
        Me.chkdate2ymd.Size = New System.Drawing.Size(755, 29)
        Me.chkdate2ymd.TabIndex = 47
        Me.chkdate2ymd.Text = "To Year,Month,Day,Hour,miNute,Second,Weekday,Fraction of year,fRaction of day"
        Me.chkdate2ymd.UseVisualStyleBackColor = True
        '
        'cbxdatefmt
        '
        Me.cbxdatefmt.FormattingEnabled = True
        Me.cbxdatefmt.Items.AddRange(New Object() {"1999-1-21", "1999-1-21 13:01:01", "1/21/1999", "1/21/1999 13:01:01", "21/1/1999", "21/1/1999 13:01:01", "1/21/99", "1/21/99 13:01:01", "21/1/99", "21/1/99 13:01:01", "99-1-21", "99-1-21 13:01:01", "1999/1/21", "1999/1/21 13:01:01", "99/1/21", "99/1/21 13:01:01", "21-Jan-1999", "21-Jan-1999 13:01:01", "21-Jan-99", "21-Jan-99 13:01:01", "Jan 21, 1999", "Jan 21, 1999 13:01:01"})
        Me.cbxdatefmt.Location = New System.Drawing.Point(341, 21)
        Me.cbxdatefmt.Margin = New System.Windows.Forms.Padding(6)
        Me.cbxdatefmt.Name = "cbxdatefmt"
        Me.cbxdatefmt.Size = New System.Drawing.Size(459, 32)
        Me.cbxdatefmt.TabIndex = 90
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.chkfindStr)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.txt2find)
        Me.GroupBox2.Controls.Add(Me.txt4blank)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.sufstr)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.prestr)
        Me.GroupBox2.Location = New System.Drawing.Point(4, 278)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(828, 208)
        Me.GroupBox2.TabIndex = 98
        Me.GroupBox2.TabStop = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(272, 164)
        Me.Label17.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(218, 25)
        Me.Label17.TabIndex = 97
        Me.Label17.Text = "Code non-searched as:"
        '
        'txt4blank
        '
        Me.txt4blank.Location = New System.Drawing.Point(535, 159)
        Me.txt4blank.Margin = New System.Windows.Forms.Padding(6)
        Me.txt4blank.Name = "txt4blank"
        Me.txt4blank.Size = New System.Drawing.Size(89, 29)
        Me.txt4blank.TabIndex = 96
        Me.txt4blank.Text = "0"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(635, 69)
        Me.Label3.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 25)
        Me.Label3.TabIndex = 91
        Me.Label3.Text = "post-text"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(307, 72)
        Me.Label9.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(230, 25)
        Me.Label9.TabIndex = 95
        Me.Label9.Text = "Searching text or number"
        '
        'sufstr
        '
        Me.sufstr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sufstr.Location = New System.Drawing.Point(637, 100)
        Me.sufstr.Margin = New System.Windows.Forms.Padding(6)
        Me.sufstr.Name = "sufstr"
        Me.sufstr.Size = New System.Drawing.Size(168, 33)
        Me.sufstr.TabIndex = 92
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(111, 72)
        Me.Label19.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(78, 25)
        Me.Label19.TabIndex = 94
        Me.Label19.Text = "pre-text"
        '
        'prestr
        '
        Me.prestr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.prestr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.prestr.Location = New System.Drawing.Point(63, 104)
        Me.prestr.Margin = New System.Windows.Forms.Padding(6)
        Me.prestr.Name = "prestr"
        Me.prestr.Size = New System.Drawing.Size(168, 31)
        Me.prestr.TabIndex = 93
        '
        'lstStr2
        '
        Me.lstStr2.Location = New System.Drawing.Point(529, 18)
        Me.lstStr2.Margin = New System.Windows.Forms.Padding(4)
        Me.lstStr2.Multiline = True
        Me.lstStr2.Name = "lstStr2"
        Me.lstStr2.Size = New System.Drawing.Size(282, 205)
        Me.lstStr2.TabIndex = 89
        Me.lstStr2.WordWrap = False
        '
        'lstStr1
        '
        Me.lstStr1.Location = New System.Drawing.Point(136, 18)
        Me.lstStr1.Margin = New System.Windows.Forms.Padding(4)
        Me.lstStr1.Multiline = True
        Me.lstStr1.Name = "lstStr1"
        Me.lstStr1.Size = New System.Drawing.Size(272, 205)
        Me.lstStr1.TabIndex = 88
        Me.lstStr1.WordWrap = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(132, 230)
        Me.Label18.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(643, 25)
        Me.Label18.TabIndex = 87
        Me.Label18.Text = "(...): parenthesis and its contents;  X...Y: string start with X and end with Y"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(433, 70)
        Me.Label10.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(83, 25)
        Me.Label10.TabIndex = 86
        Me.Label10.Text = "by order"
        '
        'btnaboutme
        '
        Me.btnaboutme.BackColor = System.Drawing.Color.Yellow
        Me.btnaboutme.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnaboutme.Location = New System.Drawing.Point(1427, 16)
        Me.btnaboutme.Margin = New System.Windows.Forms.Padding(6)
        Me.btnaboutme.Name = "btnaboutme"
        Me.btnaboutme.Size = New System.Drawing.Size(54, 42)
        Me.btnaboutme.TabIndex = 486
        Me.btnaboutme.Text = "?"
        Me.btnaboutme.UseVisualStyleBackColor = False
        '
        'chksumby
        '
        Me.chksumby.AutoSize = True
        Me.chksumby.Location = New System.Drawing.Point(663, 958)
        Me.chksumby.Margin = New System.Windows.Forms.Padding(6)
        Me.chksumby.Name = "chksumby"
        Me.chksumby.Size = New System.Drawing.Size(316, 29)
        Me.chksumby.TabIndex = 487
        Me.chksumby.Text = "Sum within stratum, stratified by:"
        Me.chksumby.UseVisualStyleBackColor = True
        '
        'txtID2
        '
        Me.txtID2.Location = New System.Drawing.Point(1082, 956)
        Me.txtID2.Margin = New System.Windows.Forms.Padding(6)
        Me.txtID2.Name = "txtID2"
        Me.txtID2.Size = New System.Drawing.Size(203, 29)
        Me.txtID2.TabIndex = 488
        '
        'var_ftransform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1508, 1094)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtID2)
        Me.Controls.Add(Me.chksumby)
        Me.Controls.Add(Me.chkuniqueNum)
        Me.Controls.Add(Me.txtID1)
        Me.Controls.Add(Me.btnaboutme)
        Me.Controls.Add(Me.Panl1)
        Me.Controls.Add(Me.Panl0)
        Me.Controls.Add(Me.chkrepeats)
        Me.Controls.Add(Me.btnsave)
        Me.Controls.Add(Me.btncancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblnewname)
        Me.Controls.Add(Me.lbloldname)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.Name = "var_ftransform"
        Me.Text = "Variable transformation by function"
        Me.Panl0.ResumeLayout(False)
        Me.Panl0.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panl1.ResumeLayout(False)
        Me.Panl1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblnewname As System.Windows.Forms.Label
    Friend WithEvents lbloldname As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chklog As System.Windows.Forms.CheckBox
    Friend WithEvents chklog10 As System.Windows.Forms.CheckBox
    Friend WithEvents chkexp As System.Windows.Forms.CheckBox
    Friend WithEvents chkexp10 As System.Windows.Forms.CheckBox
    Friend WithEvents chksqrt As System.Windows.Forms.CheckBox
    Friend WithEvents chkinv As System.Windows.Forms.CheckBox
    Friend WithEvents chkfloor As System.Windows.Forms.CheckBox
    Friend WithEvents chkround As System.Windows.Forms.CheckBox
    Friend WithEvents cbxround As System.Windows.Forms.ComboBox
    Friend WithEvents chkx2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkceiling As System.Windows.Forms.CheckBox
    Friend WithEvents btncancel As System.Windows.Forms.Button
    Friend WithEvents btnsave As System.Windows.Forms.Button
    Friend WithEvents chkabs As System.Windows.Forms.CheckBox
    Friend WithEvents chkexp2 As System.Windows.Forms.CheckBox
    Friend WithEvents chklog2 As System.Windows.Forms.CheckBox
    Friend WithEvents chk2str As System.Windows.Forms.CheckBox
    Friend WithEvents txtstrl As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtstrc As System.Windows.Forms.TextBox
    Friend WithEvents chk2num As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkreplace As System.Windows.Forms.CheckBox
    Friend WithEvents txtorigin As System.Windows.Forms.TextBox
    Friend WithEvents chknum2date As System.Windows.Forms.CheckBox
    Friend WithEvents chkuniqueNum As System.Windows.Forms.CheckBox
    Friend WithEvents chk2percentile As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtrescale1 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtrescale0 As System.Windows.Forms.TextBox
    Friend WithEvents chkrescale As System.Windows.Forms.CheckBox
    Friend WithEvents txtID1 As System.Windows.Forms.TextBox
    Friend WithEvents chkrepeats As System.Windows.Forms.CheckBox
    Friend WithEvents txt2find As System.Windows.Forms.TextBox
    Friend WithEvents chkfindStr As System.Windows.Forms.CheckBox
    Friend WithEvents chkbcpower As System.Windows.Forms.CheckBox
    Friend WithEvents txtzsbyvar As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtzsref As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtzssd As System.Windows.Forms.TextBox
    Friend WithEvents chkzscore As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtzsmean As System.Windows.Forms.TextBox
    Friend WithEvents Panl0 As System.Windows.Forms.Panel
    Friend WithEvents Panl1 As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lstStr2 As System.Windows.Forms.TextBox
    Friend WithEvents lstStr1 As System.Windows.Forms.TextBox
    Friend WithEvents txtformula As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkdate2num As System.Windows.Forms.CheckBox
    Friend WithEvents cbxdatefmt As System.Windows.Forms.ComboBox
    Friend WithEvents chkdate2ymd As System.Windows.Forms.CheckBox
    Friend WithEvents txtorigin2 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txt4blank As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents prestr As System.Windows.Forms.TextBox
    Friend WithEvents sufstr As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnaboutme As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtzstratum As System.Windows.Forms.TextBox
    Friend WithEvents lblzstratum As System.Windows.Forms.Label
    Friend WithEvents chksumby As System.Windows.Forms.CheckBox
    Friend WithEvents txtID2 As System.Windows.Forms.TextBox
End Class
