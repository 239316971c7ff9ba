''' <summary>
''' A settings dialog that loads the PDF width and height and the default R version and bitness from
''' shared a0 state into its boxes, and writes them back when OK is pressed. OK stores only numeric
''' sizes. It accepts the R choice only if that version's bin folder exists under msdpath, and then
''' fetches the package list file if it is missing. Double-clicking the install box deletes the
''' local R folder, downloads it again, saves the settings and closes the main form.
''' </summary>
Public Class aboutme
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim tmpv As String = pdfwd.Text
        If IsNumeric(tmpv) Then
            a0.pdfwd = CInt(tmpv)
        End If
        tmpv = pdfht.Text
        If IsNumeric(tmpv) Then
            a0.pdfht = CInt(tmpv)
        End If

        ' For example, version "3.5.1" with bitness "x64" gives msdpath\R351\bin\x64.
        Dim rb As String = a0.msdpath + "\R" + Trim(txtRver.Text.Replace(".", "")) + "\bin\" + Trim(txtosbit.Text)
        ' The PDF sizes are already stored when this exits, but the R settings are left unchanged.
        If Not IO.Directory.Exists(rb) Then
            MsgBox(rb + " not exist, must re-install R")
            Exit Sub
        End If
        a0.RdefaultVersion = "R" + Trim(txtRver.Text.Replace(".", ""))
        a0.osbitstr = txtosbit.Text
        ' The list file is named after the version, for example xfidPackagesR351.txt.
        If Not IO.File.Exists(a0.msdpath + "\xfidPackages" + a0.RdefaultVersion + ".txt") Then
            downloadfiles(a0.RSourcePath + a0.RdefaultVersion + "/xfidPackages" + a0.RdefaultVersion + ".txt", "", False, True, True)
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub aboutme_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        wb.Navigate(a0.wb3w + "?m=aboutRCH")
        lblversion.Text = "This version was built on " + a0.myVerDate
        pdfwd.Text = a0.pdfwd
        pdfht.Text = a0.pdfht
        ' Mid takes characters 2 to 4, so "R351" becomes "3.5.1". This works only for single-digit
        ' version parts.
        Dim myrv As String = Mid(a0.RdefaultVersion, 2, 1) + "." + Mid(a0.RdefaultVersion, 3, 1) + "." + Mid(a0.RdefaultVersion, 4, 1)
        txtRver.Text = myrv
        txtosbit.Text = a0.osbitstr
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click
        MsgBox(a0.wb3w)
    End Sub

    Private Sub txtRinstall_dClick(sender As Object, e As EventArgs) Handles txtRinstall.DoubleClick
        Dim ans = MsgBox("Do you want to re-install R?", MsgBoxStyle.YesNo, "Re-install R")
        If ans = MsgBoxResult.Yes Then
            ' This is set before writemsd runs below, so the chosen version is what gets saved.
            a0.RdefaultVersion = "R" + Trim(txtRver.Text.Replace(".", ""))
            Dim localrfolder As String = a0.msdpath + "\" + a0.RdefaultVersion
            Dim rzipfile As String = a0.RSourcePath + a0.RdefaultVersion + "/" + a0.RdefaultVersion + ".zip"
            If IO.Directory.Exists(localrfolder) Then
                ' The whole folder is deleted recursively, so nothing old mixes with the new
                ' download.
                IO.Directory.Delete(localrfolder, True)
            End If
            downloadfiles(rzipfile, "", True, True, True)
            MsgBox("Please re-start Empower(R)")
            a1_openproject.writemsd()
            a0.Close()
        End If
    End Sub

    Private Sub txtRverOrOsbit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtRver.SelectedIndexChanged, txtosbit.SelectedIndexChanged
        ' This checks the version and bitness boxes together; the choice is only kept when OK is pressed.
        Dim rb As String = a0.msdpath + "\R" + Trim(txtRver.Text.Replace(".", "")) + "\bin\" + Trim(txtosbit.Text)
        If Not IO.Directory.Exists(rb) Then
            MsgBox(rb + " not exist, must re-install R")
            Exit Sub
        End If
    End Sub
End Class
