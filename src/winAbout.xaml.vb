''' <summary>
''' Fills the About window with the application's product name and version when it loads, reporting
''' any failure through clsError; the OK button closes it.
''' </summary>
Public Class winAbout
    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            txtProductName.Text = My.Application.Info.ProductName
            txtVersion.Text = String.Format("Version {0}", My.Application.Info.Version)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
