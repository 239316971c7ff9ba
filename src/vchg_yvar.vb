''' <summary>
''' Edits the distribution family and link for one row of MainFrame.curLstObj, or for every row. On
''' load it reads the first selected row, titles the form from column 2 and presets the family and
''' link from the type in column 3. Changing the family fills in its default link through dist2Link.
''' Saving validates the family, offers to reset a non-default link, writes the family to column 4
''' and the link to column 5, then closes. Save and cancel both close the form, but only save writes
''' anything.
''' </summary>
Public Class vchg_yvar
    ''' <summary>
    ''' thelstobj holds the same list as MainFrame.curLstObj, and theidx is set in Load and used by
    ''' save, so save relies on Load having run first.
    ''' </summary>
    Private thelstobj As Object, thetype As Integer
    Private theidx As Integer
    Private Sub btnsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsave.Click
        ' Only the text before the first colon counts, lowercased and trimmed, so an entry like
        ' "Poisson: counts" yields "poisson".
        Dim m_fml As String = Split(cbxdist.Text, ":")(0).ToLower().Trim()
        Dim m_link As String = Split(cbxlink.Text, ":")(0).ToLower().Trim()
        Select Case m_fml
            Case "gaussian"
                ' Jumps straight on when the link already equals the family default or the user
                ' answers No, which keeps the typed link; only a Yes falls through to replace it,
                ' so binomial with "probit" and Yes stores "logit".
                If m_link = "identity" OrElse MsgBox("Default link function is identity, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "identity"
                GoTo fml_valid
            Case "quasigaussian", "quasi"
                If m_link = "identity" OrElse MsgBox("Default link function is identity, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "identity"
                GoTo fml_valid
            Case "binomial"
                If m_link = "logit" OrElse MsgBox("Default link function is logit, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "logit"
                GoTo fml_valid
            Case "quasibinomial"
                If m_link = "logit" OrElse MsgBox("Default link function is logit, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "logit"
                GoTo fml_valid
            Case "poisson"
                If m_link = "log" OrElse MsgBox("Default link function is log, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "log"
                GoTo fml_valid
            Case "quasipoisson"
                If m_link = "log" OrElse MsgBox("Default link function is log, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "log"
                GoTo fml_valid
            Case "nb"
                If m_link = "log" OrElse MsgBox("Default link function is log, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "log"
                GoTo fml_valid
            Case "gamma"
                If m_link = "inverse" OrElse MsgBox("Default link function is inverse, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "inverse"
                GoTo fml_valid
            Case "inverse.gaussian"
                If m_link = "1/mu^2" OrElse MsgBox("Default link function is 1/mu^2, do you want to change to the default?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo fml_valid
                cbxlink.Text = "1/mu^2"
                GoTo fml_valid
            ' An unrecognized family ends the save with nothing written and the form left open for
            ' correction.
            Case Else
                MsgBox("invalid distribution")
                Exit Sub
        End Select
fml_valid:
        ' Reads the combo box again so that a default written by the Select above is the value
        ' stored.
        m_link = Split(cbxlink.Text, ":")(0).ToLower()
        ' Stores the family with a capital G, matching the Gamma entry shown in the help text.
        If m_fml = "gamma" Then
            m_fml = "Gamma"
        End If
        If chkforall.Checked Then
            Dim ii
            ' Applies the same family and link to all rows, not just the selected one.
            For ii = 0 To MainFrame.curLstObj.Items.Count - 1
                MainFrame.curLstObj.Items(ii).SubItems(4).Text = m_fml
                MainFrame.curLstObj.Items(ii).SubItems(5).Text = m_link
            Next
        Else
            MainFrame.curLstObj.Items(theidx).SubItems(4).Text = m_fml
            MainFrame.curLstObj.Items(theidx).SubItems(5).Text = m_link
        End If
        Me.Close()
    End Sub

    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Me.Close()
    End Sub

    Private Sub vchg_yvar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        thelstobj = MainFrame.curLstObj
        ' Needs at least one selected row; only the first selected row is edited.
        theidx = MainFrame.curLstObj.selectedindices(0)
        Me.Text = thelstobj.Items(theidx).SubItems(2).Text
        ' Column 3 is read as an integer; 0 selects the gaussian/identity defaults, and any other
        ' value selects binomial/logit.
        thetype = thelstobj.Items(theidx).SubItems(3).Text
        ' Replaces the first entry of the family list with "gaussian".
        cbxdist.Items(0) = "gaussian"
        'message 
        If thetype = 0 Then
            txtmsg.Text = "is a continuous variable, the default is using family=Gaussioan link=Identity, if you want to change it, please select from following list:"
            cbxdist.Text = "gaussian"
            cbxlink.Text = "identity"
        Else
            txtmsg.Text = "is a categorical variable, the default is using family=binomial link=logit, if you want to change it, please select from following list:"
            cbxdist.Text = "binomial"
            cbxlink.Text = "logit"
        End If
    End Sub

    Private Sub lblhelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblhelp.LinkClicked
        Dim altext As String
        ' Lists each family with its default link, the same pairs that dist2Link and the save
        ' check apply.
        altext = "binomial(link = ""logit"")" + vbCrLf + _
                 "gaussian(link = ""identity"")" + vbCrLf + _
                 "Gamma(link = ""inverse"")" + vbCrLf + _
                 "inverse.gaussian(link = ""1/mu^2"")" + vbCrLf + _
                 "poisson(link = ""log"")" + vbCrLf + _
                 "quasi(link = ""identity"", variance = ""constant"")" + vbCrLf + _
                 "quasibinomial(link = ""logit"")" + vbCrLf + _
                 "quasipoisson(link = ""log"")" + vbCrLf + vbCrLf + _
                 "negative binomial(link=""log"")"

        MsgBox(altext, , "Distribution family and like functions")
    End Sub
    ''' <summary>
    ''' Picks the default link whenever the family changes; a family with no default here, such as a
    ''' typed unknown one, blanks the link.
    ''' </summary>
    Private Sub dist2Link()
        ' Uses the same parsing as save, so a family maps to the same default link in both places.
        Dim m_fml As String = Split(cbxdist.Text, ":")(0).ToLower().Trim()
        Select Case m_fml
            Case "gaussian"
                cbxlink.Text = "identity"
            Case "quasigaussian", "quasi"
                cbxlink.Text = "identity"
            Case "binomial"
                cbxlink.Text = "logit"
            Case "quasibinomial"
                cbxlink.Text = "logit"
            Case "poisson"
                cbxlink.Text = "log"
            Case "quasipoisson"
                cbxlink.Text = "log"
            Case "nb"
                cbxlink.Text = "log"
            Case "gamma"
                cbxlink.Text = "inverse"
            Case "inverse.gaussian"
                cbxlink.Text = "1/mu^2"
            Case Else
                cbxlink.Text = ""
        End Select
    End Sub

    ''' <summary>
    ''' Every family change overwrites the link, so a hand-edited link must be entered after the
    ''' family is chosen.
    ''' </summary>
    Private Sub cbxdist_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxdist.SelectedIndexChanged
        dist2Link()
    End Sub
End Class
