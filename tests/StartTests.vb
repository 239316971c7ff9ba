Imports System.Reflection

Public Class StartTests
    <Fact>
    Public Sub FirstStartOpensA0ThroughTheStartCode()
        UI.Run(Sub()
                   F.a0 = Nothing
                   Dim home As String = NewHome()
                   Dim app As New Global.RenvaVex.My.MyApplication()
                   ' OnCreateMainForm and MainForm are protected members of the Visual Basic
                   ' application base class, so they are reached by reflection with NonPublic and
                   ' Instance. Calling OnCreateMainForm runs the project's start code for the main
                   ' form without starting the application's message loop.
                   Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                   app.GetType.GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
                   Dim main As Form = app.GetType.GetProperty("MainForm", flags).GetValue(app)
                   ' The start code must hand back the very instance held in F.a0, not a second
                   ' copy of the form; otherwise the field checks below would read a different
                   ' object.
                   Assert.Same(F.a0, main)
                   ' The first Show raises the form's Load event, so the values checked next are
                   ' the ones its load step sets for a fresh data folder.
                   main.Show()
                   ' The settings file name is built from the new home folder. A fresh folder
                   ' gives the first-install values that follow: no remembered sign-in, newinstall
                   ' 1, the x64 processor kind, a localhost server address and a disabled start
                   ' button.
                   Assert.Equal(home & "\RenvaVex\Empower(R).msd", F.a0.msdFName)
                   Assert.False(F.a0.chkmsd)
                   Assert.Equal(1, F.a0.newinstall)
                   Assert.Equal("x64", F.a0.osbitstr)
                   Assert.StartsWith("http://localhost/", F.a0.wb3w)
                   Assert.False(F.a0.btnstart.Enabled)
                   main.Hide()
               End Sub)
    End Sub

    'each form reads its icon, images and texts from its resources
    <Fact>
    Public Sub EveryFormBuildsWithItsResources()
        UI.Run(Sub()
                   ' Every Form subclass in the program's assembly is built with its public
                   ' parameterless constructor and disposed at once. A constructor that cannot
                   ' load its icon, images or texts throws here, and so does a form type without
                   ' such a constructor.
                   For Each t As Type In GetType(Global.RenvaVex.a0).Assembly.GetTypes()
                       If t.IsSubclassOf(GetType(Form)) Then CType(Activator.CreateInstance(t), Form).Dispose()
                   Next
                   ' One text read from the resources is also checked by its value.
                   Assert.StartsWith("Output ID", New Global.RenvaVex.d3_dtadd().txtoutputnotes.Text)
               End Sub)
    End Sub

    'a new start of a0 in a new data folder (or, keep:=True, the same one)
    Private Sub StartA0(Optional ByVal keep As Boolean = False)
        F.a0 = Nothing
        If Not keep Then NewHome()
        ' Show then Hide runs the form's load step once, so its fields are filled, and leaves the
        ' form hidden for the test to drive.
        F.a0.Show()
        F.a0.Hide()
    End Sub
    Private Sub Click(ByVal c As Control)
        ' Button has PerformClick, but a CheckBox or a Label does not, so the protected OnClick is
        ' invoked by reflection. It runs the control's own click behaviour and its Click handlers,
        ' as a mouse click would.
        c.GetType.GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    'aboutme's R version, processor kind and PDF size; the settings file (writemsd) gives them back to the next start
    <Fact>
    Public Sub AboutmeSettingsAreReadBackAtTheNextStart()
        UI.Run(Sub()
                   StartA0()
                   SignIn()
                   Dim msd As String = F.a0.msdpath
                   ' The R 3.6.1 folders for both processor kinds and its package list are put
                   ' into the data folder, so the second OK, which picks 3.6.1 with i386, finds an
                   ' installed R.
                   Directory.CreateDirectory(msd & "\R361\bin\x64")
                   Directory.CreateDirectory(msd & "\R361\bin\i386")
                   File.WriteAllText(msd & "\xfidPackagesR361.txt", "")
                   ' stage counts the OK presses made on the dialog, from 0 before the first to 2
                   ' at the end. busy is True while an edit-and-OK is queued, so a callback for
                   ' the same dialog in that time does nothing.
                   Dim stage As Integer = 0, busy As Boolean = False
                   UI.OnDialog = Function(d As Form)
                                     Dim ab As Global.RenvaVex.aboutme = TryCast(d, Global.RenvaVex.aboutme)
                                     ' Forms other than aboutme are declined with False. An
                                     ' aboutme that arrives while busy is answered True with no
                                     ' action, because the queued step will press its OK.
                                     If ab Is Nothing OrElse busy Then Return ab IsNot Nothing
                                     busy = True
                                     ' BeginInvoke posts the edits to the dialog's thread, so they
                                     ' run later from its message loop, once the dialog is up,
                                     ' rather than inside this callback.
                                     d.BeginInvoke(Sub()
                                                       ' On the first pass only the PDF size changes, to 8
                                                       ' by 5, and the version stays at R 3.4.3 x64, whose
                                                       ' folder was never made. On the second pass 3.6.1
                                                       ' with i386 is chosen, which was made above.
                                                       If stage = 0 Then
                                                           ab.pdfwd.Text = "8" : ab.pdfht.Text = "5"
                                                       Else
                                                           ab.txtRver.Text = "3.6.1" : ab.txtosbit.Text = "i386"
                                                       End If
                                                       ' stage rises before the click, so the next pass
                                                       ' takes the second branch; busy is cleared only
                                                       ' after the click returns.
                                                       stage += 1
                                                       ab.OK_Button.PerformClick()
                                                       busy = False
                                                   End Sub)
                                     Return True
                                 End Function
                   F.MainFrame.act2menuItemName("O_aboutme")
                   ' Exactly two OK presses were made: the one that was refused and the one that
                   ' closed the dialog.
                   Assert.Equal(2, stage)
                   'R 3.4.3 x64 is not in the data folder: the first OK keeps the dialog open
                   Assert.Contains(msd & "\R343\bin\x64 not exist, must re-install R", UI.Messages)
                   Assert.Equal(8, F.a0.pdfwd)
                   Assert.Equal(5, F.a0.pdfht)
                   ' writemsd saves the current settings to the file the next start reads,
                   ' including the PDF size, the R version and the processor kind set through the
                   ' dialog.
                   F.a1_openproject.writemsd()

                   StartA0(True)
                   ' With rememberme left as it was, the settings file brings back the signed-in
                   ' account with its e-mail upper-cased, the i386 kind and R361, and newinstall
                   ' is 0 on this second start.
                   Assert.True(F.a0.chkmsd)
                   Assert.Equal("i386", F.a0.osbitstr)
                   Assert.Equal("R361", F.a0.RdefaultVersion)
                   Assert.Equal("TESTER@EXAMPLE.ORG", F.a0.useremail)
                   Assert.Equal(0, F.a0.newinstall)
                   'without "Remember me" the file keeps a guest, who does not sign in by itself
                   F.a0.rememberme = False
                   F.a1_openproject.writemsd()
                   StartA0(True)
                   ' With rememberme off, the account comes back as the guest and chkmsd is False,
                   ' but the processor kind is still read back.
                   Assert.False(F.a0.chkmsd)
                   Assert.Equal("guest@demo-user.example", F.a0.useremail)
                   Assert.Equal("i386", F.a0.osbitstr)
               End Sub)
    End Sub

    'the update dialog offers the server's newer version; Yes is off for a build of this version's own date
    <Fact>
    Public Sub UpdateDialogTellsWhetherANewVersionIsOut()
        UI.Run(Sub()
                   SignIn()
                   ' shown keeps each update dialog's text, and yes keeps whether its OK (Yes)
                   ' button was enabled, one entry per opening.
                   Dim shown As New List(Of String), yes As New List(Of Boolean)
                   UI.OnDialog = Function(d As Form)
                                     ' Each update dialog is read and then closed with Cancel, so
                                     ' nothing is fetched or replaced; other forms are declined.
                                     Dim u As Global.RenvaVex.a0_updateMe = TryCast(d, Global.RenvaVex.a0_updateMe)
                                     If u Is Nothing Then Return False
                                     shown.Add(u.txtversion.Text) : yes.Add(u.OK_Button.Enabled)
                                     u.Cancel_Button.PerformClick()
                                     Return True
                                 End Function
                   ' empowerDate is the date the dialog reports as the newer build's. A date long
                   ' after this build's makes the offer, with Yes enabled.
                   F.a0.empowerDate = "2099-01-01"
                   F.MainFrame.act2menuItemName("S_a0_updateEmpower")
                   ' This time the date matches this version's own build, which gives the
                   ' up-to-date text with Yes disabled.
                   F.a0.empowerDate = "2026-08-01"
                   F.MainFrame.act2menuItemName("S_a0_updateEmpower")
                   Assert.Equal(2, shown.Count)
                   Assert.StartsWith("New version (built on 2099-01-01) available!", shown(0))
                   Assert.EndsWith("Do you want to update empower(R) now?", shown(0))
                   Assert.True(yes(0))
                   Assert.EndsWith("Your version is up to date!", shown(1))
                   Assert.False(yes(1))
                   ' Cancel leaves the form open and writes no update batch file to the data
                   ' folder.
                   Assert.False(F.a0.IsDisposed)
                   Assert.False(File.Exists(F.a0.msdpath & "\RenvaVex_update.bat"))
               End Sub)
    End Sub

    'Re-Login opens the sign-in form; Submit checks the e-mail, the password, and for a new account
    'the confirmation code and the repeated password, with the code's own messages, then sends the sign-in
    <Fact>
    Public Sub ReLoginOpensTheSignInFormWhoseChecksRun()
        UI.Run(Sub()
                   StartA0()
                   ' StartA0 leaves the form hidden, so it is shown again before its Re-Login
                   ' button is pressed.
                   F.a0.Show()
                   F.a0.btnrelogin.PerformClick()
                   Dim lg As Global.RenvaVex.Login = F.Login
                   Assert.True(lg.Visible)
                   ' confirmCode is a private instance field, read by reflection to learn which
                   ' code the form expects.
                   Dim code As FieldInfo = lg.GetType.GetField("confirmCode", BindingFlags.NonPublic Or BindingFlags.Instance)
                   ' submit clears the messages, fills the e-mail and password boxes and presses
                   ' Login. It returns the first message, or an empty string when none was shown.
                   Dim submit = Function(email As String, pwd As String) As String
                                    UI.Messages.Clear()
                                    lg.txtemal.Text = email : lg.txtpwd.Text = pwd
                                    lg.btnLogin.PerformClick()
                                    'the first message: the box also takes the focus, and the boxes' own LostFocus checks may follow
                                    Return If(UI.Messages.Count > 0, UI.Messages(0), "")
                                End Function
                   Assert.Equal("Invalid email address!", submit("someone@", "secret1"))
                   ' A '>' in the password is refused; '>' is also the field separator in the
                   ' request text built further down.
                   Assert.Equal("Invalid password！", submit("someone@example.org", "ab>c"))

                   'a new account: an invalid e-mail gets no confirmation code
                   lg.txtemal.Text = "someone@"
                   ' With an invalid e-mail, ticking Register shows the code box but leaves
                   ' confirmCode at "0000".
                   Click(lg.chkRegis)
                   Assert.True(lg.txtCode.Visible)
                   Assert.Equal("0000", CStr(code.GetValue(lg)))
                   lg.txtemal.Text = "someone@example.org"
                   ' Clicking the code label with a valid e-mail draws a new code, which must lie
                   ' between 1001 and 9999.
                   Click(lg.lblCode)
                   Dim c As String = CStr(code.GetValue(lg))
                   Assert.InRange(CInt(c), 1001, 9999)
                   Assert.Equal("Please check email, enter confirmation CODE！", submit("someone@example.org", "secret1"))
                   ' "1000" lies below that range, so it can never equal the drawn code.
                   lg.txtCode.Text = "1000"
                   Assert.Equal("Incorrect confirmation CODE!", submit("someone@example.org", "secret1"))
                   lg.txtCode.Text = c : lg.txtPWD2.Text = "secret2"
                   Assert.Equal("Password not match！", submit("someone@example.org", "secret1"))
                   lg.txtPWD2.Text = "secret1"
                   ' Every check passes, so no message is shown, and the e-mail is stored
                   ' upper-cased along with the password.
                   Assert.Equal("", submit("someone@example.org", "secret1"))
                   Assert.Equal("SOMEONE@EXAMPLE.ORG", F.a0.useremail)
                   Assert.Equal("secret1", F.a0.userpwd)
                   'send4login's request (Mono's WebBrowser keeps no URL): the token is URL-safe and decodes to its fields
                   Dim plain As String = "r>SOMEONE@EXAMPLE.ORG>" & F.a0.userid & ">" & F.a0.myVerDate & ">" & F.a0.computerName & ">secret1>0>1"
                   Dim ee As String = Global.RenvaVex.allsubs.transEmailPassword(plain, 31)
                   ' transEmailPassword turns the text into upper-case hexadecimal digits only,
                   ' which need no escaping in a URL query, and revx with 0 gives back the plain
                   ' text exactly.
                   Assert.Matches("^[0-9A-F]+$", ee)
                   Assert.Equal(plain, Global.RenvaVex.allsubs.revx(ee, 0))
                   ' Once built into the sign-in address, the token still leaves localhost as the
                   ' host.
                   Assert.Equal("localhost", New Uri(F.a0.wb3w & "?p=regLogin&ee=" & ee).Host)
                   lg.Close()
                   F.a0 = Nothing
               End Sub)
    End Sub

    'replies that fail the sign-in show the code's own message and nothing starts
    <Fact>
    Public Sub FailedSignInRepliesShowTheirMessage()
        UI.Run(Sub()
                   StartA0()
                   UI.OnDialog = Function(d As Form)
                                     ' Any update dialog raised by a reply is closed with Cancel
                                     ' so nothing waits on it; every other form is declined.
                                     If TypeOf d IsNot Global.RenvaVex.a0_updateMe Then Return False
                                     CType(d, Global.RenvaVex.a0_updateMe).Cancel_Button.PerformClick()
                                     Return True
                                 End Function
                   ' Each reply begins with '|', and the text after it, up to the next '|', is
                   ' what the message shows, as the array check below compares.
                   F.a0.loginPost("|No such account")
                   F.a0.loginPost("|Please update your program")
                   'fewer than 28 fields
                   F.a0.loginPost("|Server busy" & New String("|"c, 24))
                   Assert.Equal({"No such account", "Please update your program", "Server busy"}, UI.Messages.ToArray)
                   ' None of these three replies opens the sign-in form.
                   Assert.False(F.Login.Visible)
                   'all fields, but not for this machine
                   F.a0.loginPost("|" & New String("|"c, 27))
                   Assert.Equal("Please connect to internet and login to your account!", UI.Messages.Last)
                   Assert.True(F.Login.Visible)
                   Assert.Equal(0, F.a0.loginstatus)
                   Assert.False(F.a0.btnstart.Enabled)
                   F.Login.Close()
                   F.a0 = Nothing
               End Sub)
    End Sub

    'behind the sign-in the analysis modules (p=renvaVexDTMG) fill all_Rfunction; the R scripts use them
    <Fact>
    Public Sub AnalysisModulesFillTheRFunctionStore()
        UI.Run(Sub()
                   SignIn()
                   Dim url As String = F.a0.wb3w & "?p=renvaVexDTMG"
                   ' A page without the module markers leaves wrtRfunc False and asks for a retry.
                   Global.RenvaVex.allsubs.wb2text("<html>Not found</html>", url)
                   Assert.False(F.a0.wrtRfunc)
                   Assert.Equal("Analysis modules not downloaded, please retry!", UI.Messages.Last)
                   ' The store text is a run of blocks, ###name###code, each closed by the next
                   ' ###. Here three are given: datadst, rankvar and newfun.
                   Global.RenvaVex.allsubs.wb2text("###datadst###datadst<-function(x) x###rankvar###rankvar<-function(v) v###newfun###newfun<-1###", url)
                   Assert.True(F.a0.wrtRfunc)
                   Assert.Equal("rankvar<-function(v) v", F.all_Rfunction.wrtdtmgfunction("rankvar").Trim)
                   ' A name that is not among the blocks still yields code: newfun's, which is the
                   ' last block sent.
                   Assert.Equal("newfun<-1", F.all_Rfunction.wrtdtmgfunction("somethingelse").Trim)
               End Sub)
    End Sub
End Class
