Public Class ObjectFinder

    ''' <summary>
    ''' Names without a dot get the program's assembly name as a prefix. Any failure, including an
    ''' unknown type, returns Nothing instead of throwing.
    ''' </summary>
    Public Shared Function CreateObjectInstance(ByVal objectName As String) As Object
        Try
            If objectName.LastIndexOf(".") = -1 Then
                ' Named type object has no namespace, use default executable namespace instead..
                objectName = GetType(ObjectFinder).Assembly.GetName.Name & "." & objectName
            End If

            Return GetType(ObjectFinder).Assembly.CreateInstance(objectName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no instance was created, and throws InvalidCastException when the type
    ''' is not a Form.
    ''' </summary>
    Public Shared Function CreateForm(ByVal formName As String) As Form
        Return CType(CreateObjectInstance(formName), Form)
    End Function

End Class
