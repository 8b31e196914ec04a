Imports Microsoft.Win32
Imports System.IO

Public Class clsSettings
    ''' <summary>
    ''' This flag indicated whether we run in real or test mode
    ''' TestMode is set from application arguments
    ''' Simply run the GUI with the command line argument "test"
    ''' True: Test mode,  False: Production mode (default)
    ''' </summary>
    Public Shared TestMode As Boolean = False

    ''' <summary>
    ''' Read only for the host program's install path.
    ''' </summary>
    Private Const cProfilerPath As String = "Software\Invelos Software\DVD Profiler"
    Private Const cSettingsKey As String = "Software\CommandOnEventGUI"
    Private Const cAppPath As String = "AppPath"
    Private Const cCommandPath As String = "CommandPath"
    Private Const cFontSize As String = "Fontsize"
    Private Const cUseBold As String = "useBold"

    'Contains the default path to your command files (.bat, .ps1, .cmd, prg.)
    Public Shared DefaultCommandPath As String

    Public Shared XmlFilePath As String
    'True: Use bold font when appearing on screen
    Public Shared UseBold As Boolean

    'Default font size when appearing on screen
    Public Shared FontSize As Integer

    Private Shared MyRegKey As RegistryKey

    Public Shared Sub Load()
        Try
            'Load app path from Profiler; empty when its key or value is absent
            Dim AppPath As String = CType(If(Registry.CurrentUser.OpenSubKey(cProfilerPath)?.GetValue(cAppPath), String.Empty), String)

            ' CreateSubKey opens the key or creates it, writable. It is kept open for Save, so
            ' Load must run before Save.
            MyRegKey = Registry.CurrentUser.CreateSubKey(cSettingsKey)

            'Set default path for command files
            DefaultCommandPath = MyRegKey.GetValue(cCommandPath, AppPath)

            ' Defaults to 12. Save writes a DWord, so it reads back as a number.
            FontSize = MyRegKey.GetValue(cFontSize, 12)

            ' Stored as the text "True" or "False" and converted implicitly on load.
            UseBold = MyRegKey.GetValue(cUseBold, "False")

            ' Recomputed on every Load, never stored in the registry.
            XmlFilePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "DVD Profiler")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub Save()
        Try
            'Save data
            MyRegKey.SetValue(cCommandPath, DefaultCommandPath, RegistryValueKind.String)
            MyRegKey.SetValue(cFontSize, FontSize, RegistryValueKind.DWord)
            MyRegKey.SetValue(cUseBold, CStr(UseBold), RegistryValueKind.String)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
