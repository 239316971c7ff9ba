Public Class ViewTests
    'the variable list and the distribution list of an opened project
    <Fact>
    Public Sub OpenedProjectListsItsVariablesAndDistributions()
        UI.Run(Sub()
                   SignIn()
                   OpenProject(WriteProject())
                   Dim vw As Global.RenvaVex.viewVariables = F.MainFrame.varvw
                   Assert.Equal(3, vw.Items.Count)
                   Assert.Equal("SEX", vw.Items(1).SubItems(2).Text)
                   Assert.Equal(2, vw.sltrows)
                   Assert.True(F.MainFrame.dstvw.Items.Count >= 10)
               End Sub)
    End Sub
End Class
