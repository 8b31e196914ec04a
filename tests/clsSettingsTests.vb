Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class clsSettingsTests
    Private Const cInvelosPath As String = "Software\Invelos Software"
    Private Const cProfilerPath As String = "Software\Invelos Software\DVD Profiler"
    Private Const cSettingsKey As String = "Software\CommandOnEventGUI"

    ''' <summary>
    ''' Load as MainWindow_Loaded calls it, then Save as MainWindow_Closing does, then Load again
    ''' as the next start does.
    ''' </summary>
    <Fact>
    Public Sub LoadGivesDefaultsAndReadsBackWhatSaveStored()
        ' True only when the host's Invelos key is absent before the test; only then does the
        ' Finally block delete that tree, so an existing installation's key is left alone.
        Dim MadeHostKey As Boolean = Registry.CurrentUser.OpenSubKey(cInvelosPath) Is Nothing
        Dim AppPath As String = Path.Combine(Path.GetTempPath(), "DVD Profiler")
        ' Removing this tool's key first makes the first Load see defaults rather than values left
        ' by earlier runs; False keeps the call from throwing when the key is absent.
        Registry.CurrentUser.DeleteSubKeyTree(cSettingsKey, False)
        Try
            If MadeHostKey Then
                ' Without the host's key, Load still opens this tool's own key, so Save stores.
                clsSettings.Load()
                clsSettings.Save()
                Using Key As RegistryKey = Registry.CurrentUser.OpenSubKey(cSettingsKey)
                    Assert.Equal(12, Key.GetValue("Fontsize"))
                End Using
                Registry.CurrentUser.DeleteSubKeyTree(cSettingsKey, False)
            End If
            ' A host that is really installed keeps its own AppPath.
            Using HostKey As RegistryKey = Registry.CurrentUser.CreateSubKey(cProfilerPath)
                ' Only a missing AppPath is written, and the next line reads back whichever value
                ' is now there, so the assertion below holds in either case.
                If HostKey.GetValue("AppPath") Is Nothing Then
                    HostKey.SetValue("AppPath", AppPath)
                End If
                AppPath = HostKey.GetValue("AppPath")
            End Using
            clsSettings.Load()
            Assert.Equal(AppPath, clsSettings.DefaultCommandPath)
            Assert.Equal(12, clsSettings.FontSize)
            Assert.False(clsSettings.UseBold)
            Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "DVD Profiler"), clsSettings.XmlFilePath)

            clsSettings.DefaultCommandPath = Path.GetTempPath()
            clsSettings.FontSize = 20
            clsSettings.UseBold = True
            clsSettings.Save()
            Using Key As RegistryKey = Registry.CurrentUser.OpenSubKey(cSettingsKey)
                ' Save stores Fontsize as a registry integer but useBold as the text "True".
                Assert.IsType(Of Integer)(Key.GetValue("Fontsize"))
                Assert.Equal("True", Key.GetValue("useBold"))
            End Using

            ' Clearing the shared settings before reloading shows that the values come back from
            ' the registry, not from what the earlier assignments left in memory.
            clsSettings.DefaultCommandPath = Nothing
            clsSettings.FontSize = 0
            clsSettings.UseBold = False
            clsSettings.Load()
            Assert.Equal(Path.GetTempPath(), clsSettings.DefaultCommandPath)
            Assert.Equal(20, clsSettings.FontSize)
            Assert.True(clsSettings.UseBold)
        Finally
            ' Runs even after a failed assertion, so a half-finished run leaves no settings key
            ' behind.
            Registry.CurrentUser.DeleteSubKeyTree(cSettingsKey, False)
            If MadeHostKey Then
                Registry.CurrentUser.DeleteSubKeyTree(cInvelosPath, False)
            End If
        End Try
    End Sub
End Class
