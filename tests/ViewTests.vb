''' <summary>
''' Runs one test on the UI thread: it signs in, opens a freshly written project, then checks how
''' the variable and distribution lists react to filtering, row selection and expanding codes.
''' </summary>
Public Class ViewTests
    'the variable list and the distribution list of an opened project: all and selected variables,
    'hide and unhide, the code rows under a categorical variable, its distribution
    <Fact>
    Public Sub OpenedProjectListsItsVariablesAndDistributions()
        UI.Run(Sub()
                   SignIn()
                   OpenProject(WriteProject())
                   Dim vw As Global.RenvaVex.viewVariables = F.MainFrame.varvw, ds As ListView = F.MainFrame.dstvw
                   ' Re-reads the trimmed third column of every current row on each call, so each
                   ' assert sees the list as it is now.
                   Dim names = Function() String.Join(" ", vw.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text.Trim))
                   Assert.Equal("ID SEX AGE", names())
                   Assert.Equal(2, vw.sltrows)
                   Assert.Equal("ID  Subject id", ds.Items(0).Text)
                   Assert.Equal(10, ds.Items.Count)

                   ' After True, SEX drops out and is counted as one hidden row; False brings it
                   ' back.
                   F.MainFrame.nodeVariablesSelected(True)
                   Assert.Equal("ID AGE", names())
                   Assert.Equal(1, vw.nhideRows)
                   F.MainFrame.nodeVariablesSelected(False)
                   Assert.Equal("ID SEX AGE", names())
                   Assert.Equal(0, vw.nhideRows)

                   vw.Items(1).Selected = True
                   ' Selecting row index 1 gives vidx 2, and the distribution list follows to SEX.
                   Assert.Equal(2, F.a0.vidx)
                   Assert.Equal("SEX  Sex", ds.SelectedItems(0).Text)
                   vw.showVarCCode()
                   ' The code rows 1 and 2 go in directly under SEX, so row 3 is code 1, labelled
                   ' in the fourth column.
                   Assert.Equal("ID SEX 1 2 AGE", names())
                   Assert.Equal("Woman", vw.Items(3).SubItems(3).Text)
                   vw.dropVarCCode()
                   Assert.Equal("ID SEX AGE", names())
               End Sub)
    End Sub
End Class
