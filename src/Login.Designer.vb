<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Login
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Login))
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.chkChangePWD = New System.Windows.Forms.CheckBox()
        Me.chkRegis = New System.Windows.Forms.CheckBox()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.lblPWD2 = New System.Windows.Forms.Label()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.txtPWD2 = New System.Windows.Forms.TextBox()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.chkrememberMe = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.wbChkemail = New System.Windows.Forms.WebBrowser()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.txtpwd = New System.Windows.Forms.TextBox()
        Me.txtemal = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(32, 234)
        Me.lblWarning.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(67, 18)
        Me.lblWarning.TabIndex = 52
        Me.lblWarning.Text = "Warning:"
        Me.lblWarning.Visible = False
        '
        'chkChangePWD
        '
        Me.chkChangePWD.AutoCheck = False
        Me.chkChangePWD.AutoSize = True
        Me.chkChangePWD.Checked = True
        Me.chkChangePWD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkChangePWD.Location = New System.Drawing.Point(357, 32)
        Me.chkChangePWD.Margin = New System.Windows.Forms.Padding(4)
        Me.chkChangePWD.Name = "chkChangePWD"
        Me.chkChangePWD.Size = New System.Drawing.Size(143, 21)
        Me.chkChangePWD.TabIndex = 51
        Me.chkChangePWD.Text = "Change password"
        Me.chkChangePWD.UseVisualStyleBackColor = True
        '
        'chkRegis
        '
        Me.chkRegis.AutoCheck = False
        Me.chkRegis.AutoSize = True
        Me.chkRegis.Checked = True
        Me.chkRegis.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRegis.Location = New System.Drawing.Point(35, 32)
        Me.chkRegis.Margin = New System.Windows.Forms.Padding(4)
        Me.chkRegis.Name = "chkRegis"
        Me.chkRegis.Size = New System.Drawing.Size(166, 21)
        Me.chkRegis.TabIndex = 50
        Me.chkRegis.Text = "Register new account"
        Me.chkRegis.UseVisualStyleBackColor = True
        '
        'btnLogin
        '
        Me.btnLogin.Location = New System.Drawing.Point(356, 270)
        Me.btnLogin.Margin = New System.Windows.Forms.Padding(4)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(113, 39)
        Me.btnLogin.TabIndex = 49
        Me.btnLogin.Text = "Submit"
        '
        'lblPWD2
        '
        Me.lblPWD2.AutoSize = True
        Me.lblPWD2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPWD2.Location = New System.Drawing.Point(353, 167)
        Me.lblPWD2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPWD2.Name = "lblPWD2"
        Me.lblPWD2.Size = New System.Drawing.Size(134, 18)
        Me.lblPWD2.TabIndex = 48
        Me.lblPWD2.Text = "Confirm password:"
        Me.lblPWD2.Visible = False
        '
        'lblCode
        '
        Me.lblCode.AutoSize = True
        Me.lblCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCode.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblCode.Location = New System.Drawing.Point(32, 167)
        Me.lblCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(215, 18)
        Me.lblCode.TabIndex = 47
        Me.lblCode.Text = "Confirmation CODE (resend)："
        Me.lblCode.Visible = False
        '
        'txtPWD2
        '
        Me.txtPWD2.Location = New System.Drawing.Point(357, 191)
        Me.txtPWD2.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPWD2.Name = "txtPWD2"
        Me.txtPWD2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPWD2.Size = New System.Drawing.Size(192, 22)
        Me.txtPWD2.TabIndex = 46
        Me.txtPWD2.Visible = False
        '
        'txtCode
        '
        Me.txtCode.Location = New System.Drawing.Point(35, 191)
        Me.txtCode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(292, 22)
        Me.txtCode.TabIndex = 45
        Me.txtCode.Visible = False
        '
        'chkrememberMe
        '
        Me.chkrememberMe.AutoSize = True
        Me.chkrememberMe.Checked = True
        Me.chkrememberMe.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkrememberMe.Location = New System.Drawing.Point(35, 280)
        Me.chkrememberMe.Margin = New System.Windows.Forms.Padding(4)
        Me.chkrememberMe.Name = "chkrememberMe"
        Me.chkrememberMe.Size = New System.Drawing.Size(122, 21)
        Me.chkrememberMe.TabIndex = 44
        Me.chkrememberMe.Text = "Remember me"
        Me.chkrememberMe.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(353, 102)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 18)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Password:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 102)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 18)
        Me.Label1.TabIndex = 42
        Me.Label1.Text = "Email address:"
        '
        'wbChkemail
        '
        Me.wbChkemail.Location = New System.Drawing.Point(215, 282)
        Me.wbChkemail.Margin = New System.Windows.Forms.Padding(4)
        Me.wbChkemail.MinimumSize = New System.Drawing.Size(27, 25)
        Me.wbChkemail.Name = "wbChkemail"
        Me.wbChkemail.Size = New System.Drawing.Size(53, 27)
        Me.wbChkemail.TabIndex = 41
        Me.wbChkemail.Visible = False
        Me.wbChkemail.WebBrowserShortcutsEnabled = False
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(477, 270)
        Me.Cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(72, 39)
        Me.Cancel.TabIndex = 40
        Me.Cancel.Text = "Cancel"
        '
        'txtpwd
        '
        Me.txtpwd.Location = New System.Drawing.Point(357, 126)
        Me.txtpwd.Margin = New System.Windows.Forms.Padding(4)
        Me.txtpwd.Name = "txtpwd"
        Me.txtpwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtpwd.Size = New System.Drawing.Size(192, 22)
        Me.txtpwd.TabIndex = 39
        '
        'txtemal
        '
        Me.txtemal.Location = New System.Drawing.Point(35, 126)
        Me.txtemal.Margin = New System.Windows.Forms.Padding(4)
        Me.txtemal.Name = "txtemal"
        Me.txtemal.Size = New System.Drawing.Size(292, 22)
        Me.txtemal.TabIndex = 38
        '
        'Login
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(617, 364)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.chkChangePWD)
        Me.Controls.Add(Me.chkRegis)
        Me.Controls.Add(Me.btnLogin)
        Me.Controls.Add(Me.lblPWD2)
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.txtPWD2)
        Me.Controls.Add(Me.txtCode)
        Me.Controls.Add(Me.chkrememberMe)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.wbChkemail)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.txtpwd)
        Me.Controls.Add(Me.txtemal)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Login"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Welcome to Empower(R): Simple & Powerful Statistical Analyzer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents chkChangePWD As System.Windows.Forms.CheckBox
    Friend WithEvents chkRegis As System.Windows.Forms.CheckBox
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents lblPWD2 As System.Windows.Forms.Label
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents txtPWD2 As System.Windows.Forms.TextBox
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents chkrememberMe As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents wbChkemail As System.Windows.Forms.WebBrowser
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents txtpwd As System.Windows.Forms.TextBox
    Friend WithEvents txtemal As System.Windows.Forms.TextBox

End Class
