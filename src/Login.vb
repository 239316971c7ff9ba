Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Security.Cryptography
Public Class Login
    ''' <summary>
    ''' Holds the upper-cased address a code was last requested for, so that emailCode sends a new
    ''' code only when the address changes; "" means none has been sent yet.
    ''' </summary>
    Dim curEmal = ""
    ''' <summary>
    ''' Holds the last issued confirmation code; "0000" is the starting value and is never produced
    ''' by emailCode, so btnLogin_Click treats it as "no code yet".
    ''' </summary>
    Dim confirmCode = "0000"


    ''' <summary>
    ''' Joins the email, a0.userid, a0.myVerDate, a0.computerName, the password, autoLogin and act
    ''' with "&gt;" after an "r" tag, encodes the string with transEmailPassword and passes it as ee
    ''' to a0.wblogin. Nothing is sent while a0.userid is empty.
    ''' </summary>
    Public Sub send4login(Optional ByVal autoLogin As Object = 0, Optional ByVal act As Object = 0)
        If a0.userid <> "" Then
            Dim pwd = "r>" & a0.useremail & ">" & a0.userid & ">" & a0.myVerDate & ">" & a0.computerName & ">" & a0.userpwd & ">" & autoLogin & ">" & act 'act=1:新用户注册
            Dim ee As String = ""
            Dim upordown As String = ""
            ee = transEmailPassword(pwd, 31)
            upordown = a0.wb3w & "?p=regLogin&ee=" & ee
            a0.wblogin.Navigate(upordown)
        End If
    End Sub
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        ' When a0.loginstatus is 1, only this form closes; any other status closes a0 as well.
        If a0.loginstatus = 1 Then
            Me.Close()
            a0.TopLevel = True
        Else
            a0.Close()
        End If

    End Sub
    Private Sub LoginForm1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Fills the fields from a0 and hides the code and second-password inputs, so the form
        ' opens in plain login mode; with an empty a0.userid the form is left as designed and is
        ' not positioned.
        If a0.userid <> "" Then
            lblWarning.Visible = False
            lblCode.Visible = False
            txtCode.Visible = False
            lblPWD2.Visible = False
            txtPWD2.Visible = False
            chkChangePWD.Checked = False
            chkRegis.Checked = False
            txtemal.Text = a0.useremail
            txtpwd.Text = a0.userpwd
            If a0.rememberme = False Then
                chkrememberMe.Checked = False
            Else
                chkrememberMe.Checked = True
            End If
            SetLoginpos()
            btnLogin.Enabled = True
        End If
    End Sub
    Sub SetLoginpos()
        Me.Visible = True
        Dim x0 = a0.Location.X, y0 = a0.Location.Y, w0 = a0.Size.Width, h0 = a0.Size.Height, w = Me.Width, h = Me.Height
        ' Centers this form over a0, e.g. a0 at X=100 with width 800 and this form 300 wide gives
        ' X = 100 + Int(500/2) = 350.
        Dim x = x0 + Int((w0 - w) / 2), y = y0 + Int((h0 - h) / 2)
        Me.SetDesktopLocation(x, y)
    End Sub
    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Dim act = 0

        a0.rememberme = chkrememberMe.Checked
        Dim temail, tpassword As String
        ' emailCode upper-cases too, so the address compared and sent is the same in both places.
        temail = txtemal.Text.ToString.Trim.ToUpper 'always store email address in upper case.

        If Not IsValidEmail(temail) Then
            MsgBox("Invalid email address!")
            Exit Sub
        End If
        tpassword = txtpwd.Text.ToString.Trim
        ' Register and change-password modes both need the emailed code and a matching second
        ' password; act stays 0 for a plain login.
        If chkRegis.Checked Or chkChangePWD.Checked Then

            Dim c As String = txtCode.Text.ToString.Trim
            If c = "" Or c = "0000" Then MsgBox("Please check email, enter confirmation CODE！") : Exit Sub
            If c <> CStr(confirmCode) Then MsgBox("Incorrect confirmation CODE!") : Exit Sub
            If txtPWD2.Text.ToString.Trim <> tpassword Then MsgBox("Password not match！") : Exit Sub

            If chkRegis.Checked Then act = 1
            ' The checkbox handlers keep at most one mode checked, so act ends as 1 or 2, not
            ' both.
            If chkChangePWD.Checked Then act = 2
        End If
        If Not isValidPassword(tpassword) Then
            MsgBox("Invalid password！")
            Exit Sub
        End If


        a0.useremail = temail
        a0.userpwd = tpassword
        ' autoLogin is 0 here; act 0 logs in, 1 registers, 2 changes the password.
        Me.send4login(0, act)
    End Sub
    Private Sub chkRegis_CheckedChanged(sender As Object, e As EventArgs) Handles chkRegis.Click
        ' The handler runs on Click and flips Checked itself, then unchecks the other mode so the
        ' two stay mutually exclusive.
        If chkRegis.Checked Then
            chkRegis.Checked = False
        Else
            chkRegis.Checked = True
        End If
        If chkRegis.Checked Then chkChangePWD.Checked = False
        Call chkChangeUI()

    End Sub
    Private Sub chkChangePWD_CheckedChanged(sender As Object, e As EventArgs) Handles chkChangePWD.Click
        If chkChangePWD.Checked Then
            chkChangePWD.Checked = False
        Else
            chkChangePWD.Checked = True
        End If
        If chkChangePWD.Checked Then chkRegis.Checked = False
        Call chkChangeUI()
    End Sub
    Private Sub chkChangeUI()
        ' Entering either mode shows the code inputs and asks emailCode to request a code; leaving
        ' both hides them again.
        If chkRegis.Checked Or chkChangePWD.Checked Then
            lblCode.Visible = True
            txtCode.Visible = True
            lblPWD2.Visible = True
            txtPWD2.Visible = True
            Call emailCode()
        Else
            lblCode.Visible = False
            txtCode.Visible = False
            lblPWD2.Visible = False
            txtPWD2.Visible = False
            lblWarning.Text = ""
        End If
    End Sub
    Private Sub txtemal_TextChanged(sender As Object, e As EventArgs) Handles txtemal.LostFocus
        Call emailCode()
    End Sub
    Private Sub txtpwd_TextChanged(sender As Object, e As EventArgs) Handles txtpwd.LostFocus
        If Not isValidPassword(txtpwd.Text.ToString.Trim) Then

            MsgBox("Invalid password！")
            txtpwd.Text = ""
        End If

    End Sub
    Private Sub txtPWD2_TextChanged(sender As Object, e As EventArgs) Handles txtPWD2.LostFocus
        If Not (chkChangePWD.Checked Or chkRegis.Checked) Then Exit Sub
        If txtPWD2.Text.ToString <> txtpwd.Text.ToString Then
            MsgBox("Password not match！")
            txtPWD2.Text = ""
        End If

    End Sub

    Private Sub lblCode_Click(sender As Object, e As EventArgs) Handles lblCode.Click
        ' Clearing curEmal forces emailCode to send a fresh code even for the same address.
        curEmal = ""
        Call emailCode()
    End Sub

    Private Sub txtCode_TextChanged(sender As Object, e As EventArgs) Handles txtCode.LostFocus
        Dim c As String = txtCode.Text.ToString.Trim
        ' An empty box is left alone; any other text must equal confirmCode or it is cleared.
        If c <> "" Then If c <> CStr(confirmCode) Then MsgBox("Incorrect confirmation CODE！") : txtCode.Text = ""
    End Sub
    Private Sub wbChkemail_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles wbChkemail.DocumentCompleted
        Dim c As String
        Dim k As String()
        c = wbChkemail.Url.ToString
        ' Appending "||" makes k(1) and k(2) exist on any reply, e.g. "x|0" becomes "x|0||" with
        ' k(1)="0"; a nonzero k(1) shows k(2) as the warning.
        k = Split(wbChkemail.DocumentText.ToString & "||", "|")
        If InStr(c, "p=chkRegis", CompareMethod.Text) Then
            lblWarning.Visible = True
            If k(1) <> "0" Then
                lblWarning.Text = k(2)
            Else
                lblWarning.Text = "Please check email for confirmation CODE"
            End If
        End If
    End Sub
    Private Sub emailCode()
        Dim curEmal_ = txtemal.Text.ToString.Trim.ToUpper
        If curEmal_ <> "" Then
            If Not IsValidEmail(curEmal_) Then MsgBox("Invalid email address!") : txtemal.Text = "" : Exit Sub
            ' A code is requested only when a mode is checked and the address differs from the
            ' last one sent, so repeated focus loss does not mail again.
            If curEmal <> curEmal_ AndAlso (chkRegis.Checked Or chkChangePWD.Checked) Then
                Dim act = 1
                If chkChangePWD.Checked Then act = 2
                lblWarning.Text = ""
                Dim rndBytes(3) As Byte
                Using rng As New RNGCryptoServiceProvider()
                    rng.GetBytes(rndBytes)
                End Using
                ' The UInt32 mod 8999 lies in 0..8998, so the code is 1001..9999, always four
                ' digits: 0 gives 1001, 8998 gives 9999.
                confirmCode = CInt(BitConverter.ToUInt32(rndBytes, 0) Mod 8999UI) + 1001 'create 4 digit random numbers
                Dim ee As String
                Dim upordown As String
                ee = transEmailPassword(act & ">" & curEmal_ & ">" & a0.userid & ">" & confirmCode, 31) 'use ">" as delimiter.
                upordown = a0.wb3w & "?p=chkRegis&ee=" & ee
                wbChkemail.Navigate(upordown)
                ' Recorded only after the request is sent, so an invalid or empty address never
                ' updates it.
                curEmal = curEmal_
            End If
        End If
    End Sub

End Class
