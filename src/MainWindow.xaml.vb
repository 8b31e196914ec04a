' Edits a table of event-to-command rows (Enabled flag, command type, event name, command file,
' arguments) shown in grdEvents. On load it reads the settings, then either restores the table
' from a JSON file in the user's application-data folder or builds one row per entry of
' clsEvents.Events. On close it writes the table back to that file. The table can also be exported
' through clsXmlFile to clsSettings.XmlFilePath, and saved to or loaded from other JSON files.
' RowChanged sets a dirty flag, which the closing handler uses to decide whether to ask about
' exporting, while m_ErrorExit makes closing skip all saving when startup failed.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports Newtonsoft.Json
Imports Ookii.Dialogs.Wpf

Public Class MainWindow

#Region "Variables"
  ''' <summary>
  ''' Items offered by every ComType ComboBox in the grid, and the only values its selection handler
  ''' can write into a row.
  ''' </summary>
  Dim MyCommandTypes = New ObservableCollection(Of String) From {"Profiler", "Windows"}
  ''' <summary>
  ''' Declared WithEvents, so assigning a new table, whether built or deserialized, moves the
  ''' RowChanged handler onto that table.
  ''' </summary>
  Private WithEvents m_DataTable As DataTable
  ''' <summary>
  ''' Full path of LastUsedConfig.json, which is read at startup and rewritten on each close that is
  ''' not cancelled.
  ''' </summary>
  Private m_DataFile As String
  Private m_DataPath As String
  Dim m_ErrorExit As Boolean = False
  Dim m_IsDirty As Boolean = False
  ''' <summary>
  ''' Path of the last JSON file read; the save dialog uses it to suggest a file name.
  ''' </summary>
  Private m_LoadedFile As String
  Private WithEvents m_Timer As New System.Windows.Threading.DispatcherTimer
#End Region

#Region "Procedures"

#Region "Mouse Events"
  ''' <summary>
  ''' Each ComboBox shares the same collection instance, so all of them list the same command types.
  ''' </summary>
  Private Sub CommandType_Initialized(sender As Object, e As EventArgs)
    Try
      Dim cb As ComboBox = CType(sender, ComboBox)
      cb.ItemsSource = MyCommandTypes
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub CommandType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    Try
      Dim cb As ComboBox = CType(sender, ComboBox)
      Dim drv As DataRowView = TryCast(cb.DataContext, DataRowView)
      ' The ComboBox binding is OneWay, so this handler is what stores the chosen type, in the row
      ' in which the ComboBox stands. A selection made by the binding itself equals the row's
      ' value, and then nothing is written.
      If drv IsNot Nothing AndAlso cb.SelectedValue IsNot Nothing AndAlso Not cb.SelectedValue.Equals(drv.Item("ComType")) Then
        drv.Item("ComType") = cb.SelectedValue
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Any added, changed or deleted-then-accepted row marks the table as unsaved for the closing
  ''' prompt.
  ''' </summary>
  Private Sub m_DataTable_RowChanged(sender As Object, e As DataRowChangeEventArgs) Handles m_DataTable.RowChanged
    m_IsDirty = True
  End Sub

  Private Sub rbAll_Click(sender As Object, e As RoutedEventArgs) Handles rbAll.Click
    ' Shows every row again by swapping the grid back to the table's default view.
    grdEvents.ItemsSource = m_DataTable.DefaultView
  End Sub

  Private Sub rbConfigured_Click(sender As Object, e As RoutedEventArgs) Handles rbConfigured.Click
    Try
      ' A new view over the same table, so edits made while filtered still land in m_DataTable.
      Dim DV As New DataView(m_DataTable)
      DV.RowFilter = "CommandFile <> ''"
      grdEvents.ItemsSource = DV
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub rbEnabled_Click(sender As Object, e As RoutedEventArgs) Handles rbEnabled.Click
    Try
      Dim DV As New DataView(m_DataTable)
      DV.RowFilter = "Enabled = True"
      grdEvents.ItemsSource = DV
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' New rows always start as the "Profiler" type with empty arguments; the caller supplies only
  ''' the enabled flag, the event and the file.
  ''' </summary>
  Private Sub AddRow(IsEnabled As Boolean, EventName As String, CommandFile As String)
    Try
      Dim dr As DataRow = m_DataTable.NewRow
      dr("ComType") = "Profiler"
      dr("Enabled") = IsEnabled
      dr("Event") = EventName
      dr("CommandFile") = CommandFile
      dr("Arguments") = String.Empty
      m_DataTable.Rows.Add(dr)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub InitiateDatatable()
    Try
      ' Once this assignment is made, WithEvents attaches RowChanged, so every row that AddRow
      ' adds below also sets m_IsDirty.
      m_DataTable = New DataTable("Commands")

      ' Only Enabled is typed; the other columns take the DataColumn default of String.
      Dim dcEnabled = New DataColumn("Enabled", Type.GetType("System.Boolean"))
      Dim dcComType = New DataColumn("ComType")
      Dim dcEvent = New DataColumn("Event")
      Dim dcCommandFile = New DataColumn("CommandFile")
      Dim dcArguments = New DataColumn("Arguments")

      m_DataTable.Columns.Add(dcEnabled)
      m_DataTable.Columns.Add(dcComType)
      m_DataTable.Columns.Add(dcEvent)
      m_DataTable.Columns.Add(dcCommandFile)
      m_DataTable.Columns.Add(dcArguments)

      ' Set before any rows exist, so event names are filled in by AddRow and then cannot be
      ' edited in the grid.
      dcEvent.ReadOnly = True

      For Each evt As String In clsEvents.Events
        AddRow(False, evt, String.Empty)
      Next

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Function SaveXmlFile() As Boolean
    Dim IsError As Boolean = False
    Try
      ' Pushes a pending cell or row edit into the table, so the export includes it.
      grdEvents.CommitEdit(DataGridEditingUnit.Row, True)
      ' Replaces any radio-button filter with the full view.
      grdEvents.ItemsSource = m_DataTable.DefaultView
      ' Returns False, and m_IsDirty stays set, when SaveDocument returns False or this throws.
      If clsXmlFile.SaveDocument(m_DataTable, clsSettings.XmlFilePath, m_DataPath) Then
        m_IsDirty = False
      Else
        IsError = True
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
      IsError = True
    End Try
    Return Not IsError
  End Function

#End Region

#Region "Main Menu"
  Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
    Dim AboutWin As New winAbout
    AboutWin.ShowDialog()
  End Sub

  Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
    Me.Close()
  End Sub

  Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
    Try
      Process.Start(Path.Combine(My.Application.Info.DirectoryPath, "CommandOnEventGUI.chm"))
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuLoadConfig_Click(sender As Object, e As RoutedEventArgs) Handles mnuLoadConfig.Click
    Try
      Dim OFD As New Microsoft.Win32.OpenFileDialog
      OFD.CheckFileExists = True
      OFD.DefaultExt = "json"
      OFD.Filter = "Json files|*.json"
      OFD.FilterIndex = 0
      OFD.InitialDirectory = m_DataPath
      OFD.Title = "Load Configuration"
      If OFD.ShowDialog Then
        Dim json As String = File.ReadAllText(OFD.FileName)
        ' Replaces the whole table with the file's contents; the columns come from the JSON, not
        ' from InitiateDatatable.
        m_DataTable = JsonConvert.DeserializeObject(Of DataTable)(json)
        grdEvents.ItemsSource = m_DataTable.DefaultView
        m_LoadedFile = OFD.FileName
        ' Marked as changed so that closing offers to export the loaded configuration.
        m_IsDirty = True
      End If
      OFD = Nothing
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuSaveConfig_Click(sender As Object, e As RoutedEventArgs) Handles mnuSaveConfig.Click
    Try
      Dim SFD As New Microsoft.Win32.SaveFileDialog
      SFD.CheckFileExists = False
      SFD.DefaultExt = "json"
      SFD.Filter = "Json files|*.json"
      SFD.FilterIndex = 0
      SFD.InitialDirectory = m_DataPath
      SFD.Title = "Save Configuration"
      ' A file name is suggested only when the table came from a file other than
      ' LastUsedConfig.json.
      If m_LoadedFile <> m_DataFile Then
        SFD.FileName = Path.GetFileName(m_LoadedFile)
      End If
      If SFD.ShowDialog Then
        ' Serializes the whole table, whatever filter the grid currently shows.
        Dim json As String = JsonConvert.SerializeObject(m_DataTable)
        File.WriteAllText(SFD.FileName, json)
      End If
      SFD = Nothing
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuSaveXML_Click(sender As Object, e As RoutedEventArgs) Handles mnuSaveXML.Click
    SaveXmlFile()
  End Sub

  Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
    Try
      Dim SettingsWin As New winSettings
      SettingsWin.ShowDialog()
      ' Settings are reapplied after the dialog closes; unlike startup, the else branch below also
      ' resets the weight to Normal.
      Me.FontSize = clsSettings.FontSize
      mnuMain.FontSize = clsSettings.FontSize
      If clsSettings.UseBold Then
        Me.FontWeight = FontWeights.Bold
        mnuMain.FontWeight = FontWeights.Bold
      Else
        Me.FontWeight = FontWeights.Normal
        mnuMain.FontWeight = FontWeights.Normal
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub
#End Region

  Private Sub cmnuDisable_Click(sender As Object, e As RoutedEventArgs) Handles cmnuDisable.Click
    Try
      ' Goes over every row in the table, not just the rows in the current filtered view; the grid
      ' is then reset to show all rows.
      For Each dr As DataRow In m_DataTable.Rows
        dr.Item("Enabled") = False
      Next
      grdEvents.ItemsSource = m_DataTable.DefaultView
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub cmnuEnable_Click(sender As Object, e As RoutedEventArgs) Handles cmnuEnable.Click
    Try
      For Each dr As DataRow In m_DataTable.Rows
        ' Example: a row with CommandFile "" becomes disabled, and one with a file name becomes
        ' enabled.
        dr.Item("Enabled") = dr.Item("CommandFile") <> String.Empty
      Next
      grdEvents.ItemsSource = m_DataTable.DefaultView
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub cmnuEnableAll_Click(sender As Object, e As RoutedEventArgs) Handles cmnuEnableAll.Click
    Try
      For Each dr As DataRow In m_DataTable.Rows
        dr.Item("Enabled") = True
      Next
      grdEvents.ItemsSource = m_DataTable.DefaultView
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Skipped entirely when startup failed. Yes exports the XML file and keeps the window open if
  ''' that fails. A successful export, No, or an unchanged table saves the settings and writes the
  ''' table to LastUsedConfig.json for the next start. Cancel keeps the window open.
  ''' </summary>
  Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
    Try
      If Not m_ErrorExit Then
        grdEvents.CommitEdit(DataGridEditingUnit.Row, True)

        ' Defaults to No, so an unchanged table skips the prompt and goes straight to saving the
        ' settings and the JSON.
        Dim MsgAnswer As MessageBoxResult = MessageBoxResult.No
        If m_IsDirty Then
          MsgAnswer = MessageBox.Show(String.Format("You have made some changes.{0}", vbNewLine) &
                                    "Do you want to save them to the EventCommands file before exiting?",
                                    My.Application.Info.ProductName, MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
        End If
        ' AndAlso means SaveXmlFile runs only on Yes; a failed export cancels the close.
        If MsgAnswer = MessageBoxResult.Yes AndAlso Not SaveXmlFile() Then
          e.Cancel = True
        Else
          If MsgAnswer <> MessageBoxResult.Cancel Then
            clsSettings.Save()
            ' Committed again so that the JSON file also receives any edit still pending.
            grdEvents.CommitEdit(DataGridEditingUnit.Row, True)
            Dim json As String = JsonConvert.SerializeObject(m_DataTable)
            File.WriteAllText(m_DataFile, json)
          Else
            e.Cancel = True
          End If
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
      clsSettings.Load()
      Me.FontSize = clsSettings.FontSize
      mnuMain.FontSize = clsSettings.FontSize
      If clsSettings.UseBold Then
        Me.FontWeight = FontWeights.Bold
        mnuMain.FontWeight = FontWeights.Bold
      End If
      ' The data folder and file paths are set only when the export folder exists; otherwise the
      ' window shuts down.
      If Directory.Exists(clsSettings.XmlFilePath) Then
        m_DataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CommandOnEvent")
        m_DataFile = Path.Combine(m_DataPath, "LastUsedConfig.json")
        If Not Directory.Exists(m_DataPath) Then
          ' Created on first run so that the JSON written on close has a folder to go into.
          Directory.CreateDirectory(m_DataPath)
        End If
        If File.Exists(m_DataFile) Then
          Dim json As String = File.ReadAllText(m_DataFile)
          m_DataTable = JsonConvert.DeserializeObject(Of DataTable)(json)
          ' Recorded as the loaded file, so the save dialog suggests no name until another file is
          ' loaded.
          m_LoadedFile = m_DataFile
        Else
          InitiateDatatable()
        End If
        grdEvents.ItemsSource = m_DataTable.DefaultView
      Else
        MessageBox.Show(String.Format("Directory {0} not found!", clsSettings.XmlFilePath),
                        My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Error)
        ' Set before Shutdown, because Shutdown closes this window and raises Closing, which must
        ' then skip every save step.
        m_ErrorExit = True
        Application.Current.Shutdown()
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub
End Class
