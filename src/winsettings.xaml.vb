' Dialog for editing the shared settings. On load it copies the default command path, font size
' and bold flag into the controls. OK writes them back only after validation and closes with
' DialogResult True. Cancel closes with False and leaves the shared values unchanged. The folder
' button only fills the text box.
Imports Ookii.Dialogs.Wpf
Imports System.Windows

Public Class winSettings
    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            Dim msg As String

            msg = "This is where this program will look for your Profiler command files " &
                    String.Format("if you specify them with just a file name.{0}", vbNewLine) &
                    String.Format("You can override this by specifying a full file path as command file for spedcific events.{0}", vbNewLine) &
                    "NOTE: File names for Windows commands must be specified in full!"
            txtDescription.Text = msg
            txtCommandDirectory.Text = clsSettings.DefaultCommandPath
            txtFontSize.Text = clsSettings.FontSize.ToString
            chkBold.IsChecked = clsSettings.UseBold

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' The font size must parse and lie from 8 to 36 inclusive, so "7" or "abc" shows the
            ' error and keeps the dialog open. IsNumeric also accepts "12.6", which CInt rounds to
            ' 13.
            If IsNumeric(txtFontSize.Text) AndAlso (CInt(txtFontSize.Text) >= 8 AndAlso CInt(txtFontSize.Text) <= 36) Then
                ' The trimmed directory must already exist, and the trimmed text is what gets
                ' stored.
                If IO.Directory.Exists(txtCommandDirectory.Text.Trim) Then
                    clsSettings.DefaultCommandPath = txtCommandDirectory.Text.Trim
                    clsSettings.FontSize = CInt(txtFontSize.Text)
                    clsSettings.UseBold = chkBold.IsChecked.Value
                    ' Setting DialogResult closes a window that was opened with ShowDialog.
                    Me.DialogResult = True
                Else
                    MessageBox.Show(String.Format("{0} is not a valid existing directory!", txtCommandDirectory.Text), My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            Else
                MessageBox.Show("Fontsize must be numeric, between 8 and 36!", My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnComDir_Click(sender As Object, e As RoutedEventArgs) Handles btnComDir.Click
        Try
            Dim FBD As New VistaFolderBrowserDialog

            With FBD
                .Description = "Select default directory for command files"
                ' The browser starts at the current text, and the text box changes only when the
                ' user confirms a choice.
                .SelectedPath = txtCommandDirectory.Text
                If .ShowDialog() Then
                    txtCommandDirectory.Text = .SelectedPath
                End If
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
