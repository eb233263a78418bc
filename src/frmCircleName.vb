Public Class frmCircleName

    ''' <summary>
    ''' Sets the window title and the name, selected so that typing replaces it.
    ''' </summary>
    Public Sub PrepareForm(ByRef Title As String, ByRef CircleName As String)
        Text = Title
        txtCircleName.Text = CircleName
        txtCircleName.SelectAll()
        ActiveControl = txtCircleName
    End Sub

End Class
