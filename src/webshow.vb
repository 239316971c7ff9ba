''' <summary>
''' A browser window that sizes and places itself relative to the primary screen, then keeps the
''' address box showing the current page URL without its query string after loading and after back
''' or forward. Right-clicking the address box opens a menu whose single item copies that trimmed
''' address to the clipboard.
''' </summary>
Public Class webshow

    Private Sub webshow_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = MainFrame.Text
        Me.Width = 900
        ' Height is 80% of the working area, for example 1040 pixels gives 832.
        Me.Height = Screen.PrimaryScreen.WorkingArea.Height * 0.8
        ' Raised to 750 only when the screen is at least that tall.
        If Me.Height < 750 And Screen.PrimaryScreen.WorkingArea.Height >= 750 Then Me.Height = 750
        If WebBrowser1.Url IsNot Nothing Then
            ' Split keeps the text before the first "?", so "a/b?x=1" shows "a/b".
            txtAddress.Text = Split(WebBrowser1.Url.ToString, "?")(0)
        End If
        ' Puts the right edge near 80% of screen width but never nearer the left than 10 pixels,
        ' for example 1920*0.8-900=636.
        Dim x As Double = Math.Max(Screen.PrimaryScreen.WorkingArea.Width * 0.8 - Me.Width, 10)
        Dim y As Double = Math.Max(Screen.PrimaryScreen.WorkingArea.Height * 0.8 - Me.Height, 10)
        Me.SetDesktopLocation(x, y)
    End Sub

    Private Sub menuBack_Click(sender As Object, e As EventArgs) Handles menuBack.Click
        ' The box is updated at once, and again by DocumentCompleted when the page loads.
        WebBrowser1.GoBack()
        If WebBrowser1.Url IsNot Nothing Then
            txtAddress.Text = Split(WebBrowser1.Url.ToString, "?")(0)
        End If
    End Sub

    Private Sub menuForward_Click(sender As Object, e As EventArgs) Handles menuForward.Click
        WebBrowser1.GoForward()
        If WebBrowser1.Url IsNot Nothing Then
            txtAddress.Text = Split(WebBrowser1.Url.ToString, "?")(0)
        End If
    End Sub

    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        If WebBrowser1.Url IsNot Nothing Then
            txtAddress.Text = Split(WebBrowser1.Url.ToString, "?")(0)
        End If
    End Sub

    Private Sub txtAddress_Click(sender As Object, e As MouseEventArgs) Handles txtAddress.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A new menu is built on each right-click.
            Dim pastetxt As New ContextMenuStrip
            pastetxt.Items.Add("Copy", Nothing, Sub()
                                                    copyaddr()
                                                End Sub)
            pastetxt.Show(Cursor.Position, ToolStripDropDownDirection.Right)
        End If
    End Sub

    Private Sub copyaddr()
        Clipboard.SetText(txtAddress.Text)
    End Sub
End Class
