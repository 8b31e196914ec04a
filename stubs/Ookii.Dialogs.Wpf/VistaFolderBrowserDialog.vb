''' <summary>
''' Replaces the Ookii.Dialogs.Wpf package, which is not to be had here: only the members that
''' winSettings calls, handed on to the framework's own folder picker.
''' </summary>
Public Class VistaFolderBrowserDialog
    Public Property Description As String
    Public Property SelectedPath As String

    ''' <summary>
    ''' Opens at SelectedPath. True with the chosen folder in SelectedPath on OK; False on cancel,
    ''' and SelectedPath stays.
    ''' </summary>
    Public Function ShowDialog() As Boolean?
        Using FBD As New System.Windows.Forms.FolderBrowserDialog
            FBD.Description = Description
            FBD.SelectedPath = SelectedPath
            If FBD.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                SelectedPath = FBD.SelectedPath
                Return True
            End If
            Return False
        End Using
    End Function
End Class
