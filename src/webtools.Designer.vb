<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class webtools
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(webtools))
        Me.wb = New System.Windows.Forms.WebBrowser()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menuOutFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuRunRcode = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuReRunRcode = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuEditRcode = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnback = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnforward = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'wb
        '
        Me.wb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wb.Location = New System.Drawing.Point(0, 35)
        Me.wb.MinimumSize = New System.Drawing.Size(22, 25)
        Me.wb.Name = "wb"
        Me.wb.Size = New System.Drawing.Size(1299, 759)
        Me.wb.TabIndex = 6
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuOutFiles, Me.menuRunRcode, Me.menuHelp, Me.btnback, Me.btnforward})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(9, 3, 0, 3)
        Me.MenuStrip1.Size = New System.Drawing.Size(1299, 35)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'menuOutFiles
        '
        Me.menuOutFiles.Name = "menuOutFiles"
        Me.menuOutFiles.Size = New System.Drawing.Size(89, 29)
        Me.menuOutFiles.Text = "Outputs"
        '
        'menuRunRcode
        '
        Me.menuRunRcode.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuReRunRcode, Me.menuEditRcode})
        Me.menuRunRcode.Name = "menuRunRcode"
        Me.menuRunRcode.Size = New System.Drawing.Size(79, 29)
        Me.menuRunRcode.Text = "R code"
        '
        'menuReRunRcode
        '
        Me.menuReRunRcode.Name = "menuReRunRcode"
        Me.menuReRunRcode.Size = New System.Drawing.Size(196, 30)
        Me.menuReRunRcode.Text = "Re-run R code"
        '
        'menuEditRcode
        '
        Me.menuEditRcode.Name = "menuEditRcode"
        Me.menuEditRcode.Size = New System.Drawing.Size(196, 30)
        Me.menuEditRcode.Text = "Edit R code"
        '
        'menuHelp
        '
        Me.menuHelp.Name = "menuHelp"
        Me.menuHelp.Size = New System.Drawing.Size(61, 29)
        Me.menuHelp.Text = "Help"
        '
        'btnback
        '
        Me.btnback.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnback.Name = "btnback"
        Me.btnback.Size = New System.Drawing.Size(61, 29)
        Me.btnback.Text = "  <<<"
        '
        'btnforward
        '
        Me.btnforward.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnforward.Name = "btnforward"
        Me.btnforward.Size = New System.Drawing.Size(66, 29)
        Me.btnforward.Text = "  >>> "
        '
        'webtools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1299, 794)
        Me.Controls.Add(Me.wb)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "webtools"
        Me.Text = "Empower(R) Statistical Tools: simple & powerful statistical data analyzer"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents wb As System.Windows.Forms.WebBrowser
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents btnback As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnforward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOutFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRunRcode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuReRunRcode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEditRcode As System.Windows.Forms.ToolStripMenuItem
End Class
