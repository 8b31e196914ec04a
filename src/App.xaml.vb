' Turns on test mode in the shared settings when the first startup argument is "test", in any
' letter case.
Imports System.Windows

Public Class Application

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        If e.Args.Count > 0 AndAlso e.Args(0).ToLower = "test" Then
            clsSettings.TestMode = True
        End If

    End Sub
End Class
