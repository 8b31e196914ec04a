Public Class clsError
    ''' <summary>
    ''' Reports an exception to the user. In test mode (clsSettings.TestMode) the whole exception
    ''' is shown, stack trace included; otherwise only its message.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        Dim msg As String = ex.Message
        If clsSettings.TestMode Then
            msg = ex.ToString
        End If
        MessageBox.Show(msg, My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub
End Class
