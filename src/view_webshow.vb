' Shows image output files (gif and png) in an embedded web browser, either as a generated
' thumbnail gallery or one image at a time. showPng and showOutputs fill the shared pngf list,
' npngf and curidx, write a tmp.htm page and navigate to it. Back/forward buttons step through
' that list, and DocumentCompleted keeps curidx and the window title in step with whatever page is
' loaded. The size buttons read the current size back from the page's own style text, scale it,
' and write a new page straight into the browser document.
Imports System.Drawing
Imports System.IO
Imports System.Text

Public Class view_webshow
    ''' <summary>
    ''' Slot 0 holds the gallery page path, and slots 1..npngf hold image paths; showOutputs fills
    ''' at most 1000 of them.
    ''' </summary>
    Dim pngf(3000) As String
    ''' <summary>
    ''' Count of listed images; below 1 the back and forward buttons fall back to the browser's own
    ''' history.
    ''' </summary>
    Dim npngf As Integer
    ''' <summary>
    ''' 0 means the gallery page is shown; otherwise it is the pngf position of the image shown.
    ''' </summary>
    Dim curidx As Integer
    ''' <summary>
    ''' DocumentCompleted only syncs curidx and the title while this is False, and each show method
    ''' here sets it False.
    ''' </summary>
    Dim showhtm As Boolean
    Private Sub btnback_Click(sender As Object, e As EventArgs) Handles btnback.Click
        ' With a list, back stops at the gallery (curidx 0) rather than wrapping.
        If npngf < 1 Then 'npngf = 0/-1
            WebBrowser1.GoBack()
        ElseIf curidx <> 0 Then 'have multiple pngf- curidx varaible is 1..
            curidx -= 1
            WebBrowser1.Navigate(pngf(curidx))
        End If
    End Sub

    Private Sub btnforward_Click(sender As Object, e As EventArgs) Handles btnforward.Click
        If npngf < 1 Then 'npngf = 0/-1
            WebBrowser1.GoForward()
        Else
            ' Forward wraps past the last image to the gallery: with npngf=3, curidx 3 becomes 0.
            If curidx < npngf Then 'have multiple pngf- curidx = 1..
                curidx += 1
            Else
                curidx = 0
            End If
            WebBrowser1.Navigate(pngf(curidx))
        End If
    End Sub

    Sub showPng(pngfname As String, Optional fpath As String = "", Optional fname As String = "")
        Dim tablename As String = fpath
        ' The folder comes from the image path only when no fpath is given and no tree node is
        ' selected; otherwise it defaults to the workspace folder named after the selected node.
        If fpath = "" And MainFrame.trvw.SelectedNode Is Nothing Then fpath = fname2path(pngfname)
        If fpath = "" Then
            fname = fname2name(MainFrame.trvw.SelectedNode.Text)
            fpath = a0.wkpath & "\" & fname
        End If

        showhtm = False
        btnback.Visible = True
        btnforward.Visible = True
        ' The page size is fixed at 720x560, and getCurHeight/getCurWidth later parse these style
        ' values back out.
        If MainFrame.trvw.SelectedNode Is Nothing Then 'show png not from workspace write out local same-folder tmp.htm
            Dim pnghtm As String = "<!DOCTYPE html><html><body>"
            pnghtm &= vbCrLf + "<img src=""" + pngfname + """ style=""width: 720px; height: 560px"">"
            pnghtm &= vbCrLf + "</body></html>"
            ' tmp.htm in the image's folder is overwritten on each call.
            Dim s As StreamWriter = _
            New StreamWriter(fpath & "\tmp.htm", False, System.Text.Encoding.GetEncoding(rencode))
            s.WriteLine(pnghtm)
            s.Close()
            WebBrowser1.Navigate(fpath & "\tmp.htm")
        Else
            ' The original fpath argument is passed through, so an empty one still makes
            ' showOutputs default to the workspace folder for the table.
            showOutputs(fname, pngfname, tablename)
        End If
    End Sub

    Sub showOutputs(tableName As String, pngfname As String, Optional fpath As String = "")
        ''' finish building display page satsify pngfname option
        If fpath = "" Then
            fpath = a0.wkpath & "\" & tableName
        End If

        showhtm = False
        btnback.Visible = True
        btnforward.Visible = True
        Dim gif As String = ""
        Dim pnghtm As String = "<!DOCTYPE html><html><body>"
        ' Reset the list before refilling it, so a previous table's images never stay counted.
        npngf = 0
        curidx = 0
        Dim pngi As String
        ' Gif files are listed before png files, so they take the lower indices; only names
        ' starting with the table name match.
        For Each gif In Directory.GetFiles(fpath, tableName & "*.gif") 'get all image output file names of the selected working table 
            ' Only the first 1000 images are listed and counted, as only 1000 paths are stored in pngf.
            If npngf = 1000 Then Exit For
            npngf += 1
            If npngf <= 1000 Then pngf(npngf) = gif
            ' The whole path is compared, ignoring case, so pngfname must be a full path in the
            ' form GetFiles returns to select that image.
            If pngfname > "" AndAlso StrComp(pngfname, gif, vbTextCompare) = 0 Then curidx = npngf
            pnghtm &= vbCrLf + "<a href=""" + gif + """><img src=""" + gif + """ width=""180"" height=""180""></a>"
        Next

        For Each pngi In Directory.GetFiles(fpath, tableName & "*.png")
            If npngf = 1000 Then Exit For
            npngf += 1
            If npngf <= 1000 Then pngf(npngf) = pngi
            If pngfname > "" AndAlso StrComp(pngfname, pngi, vbTextCompare) = 0 Then curidx = npngf
            pnghtm &= vbCrLf + "<a href=""" + pngi + """><img src=""" + pngi + """ width=""180"" height=""180""></a>"
        Next
        pnghtm &= vbCrLf + "</body></html>"

        ''prepare web page with code like below: "file:///208013images/link.html
        If npngf > 0 Then
            Dim s As StreamWriter = _
            New StreamWriter(fpath & "\tmp.htm", False, System.Text.Encoding.GetEncoding(rencode))
            s.WriteLine(pnghtm)
            s.Close()
            pngf(0) = fpath & "\tmp.htm"
            ' Load the gallery first, then the requested image; when nothing matched, curidx is 0
            ' and the gallery is loaded twice.
            WebBrowser1.Navigate(pngf(0))
            WebBrowser1.Navigate(pngf(curidx))
        Else
            Me.Close() 'no image in this Outputs folder , close- should not be!
        End If
    End Sub

    Private Sub view_webshow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = MainFrame.Text
        ' Place the form so its right and bottom edges sit near 80% of the working area, but never
        ' closer than 10 pixels to the corner: a 1920-wide area and an 800-wide form give x =
        ' 1536-800 = 736.
        Dim tX = Math.Max((Screen.PrimaryScreen.WorkingArea.Width * 0.8 - Width), 10)
        Dim tY = Math.Max((Screen.PrimaryScreen.WorkingArea.Height * 0.8 - Height), 10)
        SetDesktopLocation(CInt(tX), CInt(tY))
    End Sub

    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        If Not showhtm Then
            Dim url As String = WebBrowser1.Url.ToString
            ' Re-find the loaded page in the list so that clicking a gallery thumbnail also moves
            ' curidx; with no match curidx keeps its old value.
            For i = 0 To npngf
                If StrComp(WebBrowser1.Url.LocalPath, pngf(i), vbTextCompare) = 0 Then
                    curidx = i
                    Exit For
                End If
            Next
            Dim fname = fname2fname(url)
            ' The title is "Graphs" for the generated page, the help title for pages under
            ' /manuals/, and otherwise the loaded file's name.
            If fname <> "tmp.htm" Then
                If InStr(url, "/manuals/", vbTextCompare) > 0 Then
                    Text = "EmpowerStats Help"
                Else
                    Text = fname
                End If
            Else
                Text = "Graphs"
            End If
        End If
    End Sub

    Sub showhtmfile(htmfname As String)
        'show a html file !not begin with /, but ends with page name 
        WebBrowser1.Navigate(htmfname)
    End Sub

    Private Sub btnLarge_Click(sender As Object, e As EventArgs) Handles btnLarge.Click
        ''enlarge 0.1
        If curidx > 0 Then
            Dim eht = getCurHeight() * 1.1
            Dim ewd = getCurWidth() * 1.1
            Dim pnghtm As String = "<!DOCTYPE html><html><body><a href=""" + pngf(curidx) + """><img src=""" + pngf(curidx) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a></body></html>"
            ' The new page is written into the current document rather than to tmp.htm.
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        ElseIf npngf > 0 Then
            Dim fpath = fname2path(pngf(0))
            Dim eht = getCurHeight() * 1.1
            Dim ewd = getCurWidth() * 1.1
            Dim pnghtm As String = "<!DOCTYPE html><html><body>"
            For i = 1 To npngf
                pnghtm = pnghtm & vbCrLf + "<a href=""" + pngf(i) + """><img src=""" + pngf(i) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a>"
            Next
            pnghtm &= vbCrLf + "</body></html>"
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        End If
    End Sub

    ''' <summary>
    ''' Same as enlarge, with a 0.9 factor.
    ''' </summary>
    Private Sub btnSmall_Click(sender As Object, e As EventArgs) Handles btnSmall.Click
        ''shrink 0.1
        If curidx > 0 Then
            Dim eht = getCurHeight() * 0.9
            Dim ewd = getCurWidth() * 0.9
            Dim pnghtm As String = "<!DOCTYPE html><html><body><a href=""" + pngf(curidx) + """><img src=""" + pngf(curidx) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a></body></html>"
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        ElseIf npngf > 0 Then
            Dim fpath = fname2path(pngf(0))
            Dim eht = getCurHeight() * 0.9
            Dim ewd = getCurWidth() * 0.9
            Dim pnghtm As String = "<!DOCTYPE html><html><body>"
            For i = 1 To npngf
                pnghtm = pnghtm & vbCrLf + "<a href=""" + pngf(i) + """><img src=""" + pngf(i) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a>"
            Next
            pnghtm &= vbCrLf + "</body></html>"
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        End If
    End Sub

    Private Function getCurHeight(Optional curht As Integer = 0)
        ''get  current image height
        If curht = 0 And curidx > 0 Then
            Dim img = New Bitmap(pngf(curidx))
            curht = img.Height
        Else
            curht = 180
        End If
        ''check html code for value of height
        Dim htmlCode = WebBrowser1.DocumentText.ToString
        Dim icnt = InStr(htmlCode, "height:", vbTextCompare)
        ' A "height:" style in the current page overrides the starting value, so repeated clicks
        ' compound.
        If icnt > 0 Then
            Dim icnt2 = InStr(icnt, htmlCode, "px", vbTextCompare)
            ' For "height: 560px" the number starts 8 characters after "height:" begins (past the
            ' colon and space) and ends before "px", giving 560; a written 217.8 is read back as
            ' 218 by CInt.
            curht = CInt(Mid(htmlCode, icnt + 8, icnt2 - icnt - 8)) 'skip true "height:" 
        End If
        Return curht
    End Function

    Private Function getCurWidth(Optional curwd As Integer = 0)
        ''get current image width 
        If curwd = 0 And curidx > 0 Then
            Dim img = New Bitmap(pngf(curidx))
            curwd = img.Width
        Else
            curwd = 180
        End If
        ''check html code for value of width
        Dim htmlCode = WebBrowser1.DocumentText.ToString
        Dim icnt = InStr(htmlCode, "width:", vbTextCompare)
        If icnt > 0 Then
            Dim icnt2 = InStr(icnt, htmlCode, "px", vbTextCompare)
            ' "width:" plus its space is 7 characters, so "width: 720px" yields 720; the gallery's
            ' width="180" attribute is not matched because it has no colon.
            curwd = CInt(Mid(htmlCode, icnt + 7, icnt2 - icnt - 7)) 'skip true "width:" 
        End If
        Return curwd
    End Function

    Private Sub btnWide_Click(sender As Object, e As EventArgs) Handles btnWide.Click
        ''widen 0.1
        If curidx > 0 Then
            Dim ewd = getCurWidth() * 1.1
            Dim eht = getCurHeight()
            Dim pnghtm As String = "<!DOCTYPE html><html><body><a href=""" + pngf(curidx) + """><img src=""" + pngf(curidx) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a></body></html>"
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        ElseIf npngf > 0 Then
            Dim fpath = fname2path(pngf(0))
            Dim eht = getCurHeight()
            Dim ewd = getCurWidth() * 1.1
            Dim pnghtm As String = "<!DOCTYPE html><html><body>"
            For i = 1 To npngf
                pnghtm = pnghtm & vbCrLf + "<a href=""" + pngf(i) + """><img src=""" + pngf(i) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a>"
            Next
            pnghtm &= vbCrLf + "</body></html>"
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        End If
    End Sub

    Private Sub btnNarrow_Click(sender As Object, e As EventArgs) Handles btnNarrow.Click
        ''narrow 0.1
        If curidx > 0 Then
            Dim ewd = getCurWidth() * 0.9
            Dim eht = getCurHeight()
            Dim pnghtm As String = "<!DOCTYPE html><html><body><a href=""" + pngf(curidx) + """><img src=""" + pngf(curidx) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a></body></html>"
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        ElseIf npngf > 0 Then
            Dim fpath = fname2path(pngf(0))
            Dim eht = getCurHeight()
            Dim ewd = getCurWidth() * 0.9
            Dim pnghtm As String = "<!DOCTYPE html><html><body>"
            For i = 1 To npngf
                pnghtm = pnghtm & vbCrLf + "<a href=""" + pngf(i) + """><img src=""" + pngf(i) + """ style=""height: " & eht & "px; width: " & ewd & "px""></a>"
            Next
            pnghtm &= vbCrLf + "</body></html>"
            WebBrowser1.Document.OpenNew(True)
            WebBrowser1.Document.Write(pnghtm)
        End If
    End Sub
End Class
