Imports System.Reflection

Public Class StartTests
    <Fact>
    Public Sub FirstStartOpensA0ThroughTheStartCode()
        UI.Run(Sub()
                   F.a0 = Nothing
                   Dim home As String = NewHome()
                   Dim app As New Global.RenvaVex.My.MyApplication()
                   Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                   app.GetType.GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
                   Dim main As Form = app.GetType.GetProperty("MainForm", flags).GetValue(app)
                   Assert.Same(F.a0, main)
                   main.Show()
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
                   For Each t As Type In GetType(Global.RenvaVex.a0).Assembly.GetTypes()
                       If t.IsSubclassOf(GetType(Form)) Then CType(Activator.CreateInstance(t), Form).Dispose()
                   Next
                   Assert.StartsWith("Output ID", New Global.RenvaVex.d3_dtadd().txtoutputnotes.Text)
               End Sub)
    End Sub
End Class
