Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Runs every test on one UI thread, so that the program's default form instances (My.Forms, one set
'a thread) are those of one program. Message boxes are answered and recorded while a test runs.
Public Module UI
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private ReadOnly ui As Thread = StartThread()
    Public ReadOnly Messages As New List(Of String)
    Public Answers As New Queue(Of DialogResult)
    'called for any other modal form (a dialog of the program); return True when it was handled
    Public OnDialog As Func(Of Form, Boolean)

    Private Function StartThread() As Thread
        Dim t As New Thread(Sub()
                                For Each a In work.GetConsumingEnumerable()
                                    a()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    Public Sub Run(ByVal a As Action)
        Dim err As Exception = Nothing, done As New ManualResetEventSlim()
        work.Add(Sub()
                     Dim t As New Windows.Forms.Timer With {.Interval = 50}
                     AddHandler t.Tick, AddressOf Tick
                     t.Start()
                     Try
                         a()
                     Catch ex As Exception
                         err = ex
                     Finally
                         t.Stop() : t.Dispose()
                         Messages.Clear() : Answers.Clear() : OnDialog = Nothing
                         done.Set()
                     End Try
                 End Sub)
        done.Wait()
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType.Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            ElseIf f.Modal AndAlso OnDialog IsNot Nothing Then
                OnDialog(f)
            End If
        Next
    End Sub

    'the item of the context menu the program has just shown, clicked
    Public Sub Choose(ByVal text As String)
        Dim strips As List(Of WeakReference) = GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim cm As ContextMenuStrip = strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Last(Function(c) c IsNot Nothing AndAlso c.Visible)
        Dim it As ToolStripItem = cm.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = text)
        cm.Close()
        it.PerformClick()
    End Sub

    'a new empty data folder for the program (Mono takes ApplicationData from XDG_CONFIG_HOME)
    Public Function NewHome() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "renvavex-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(d, "RenvaVex"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", d)
        Return d
    End Function
End Module
