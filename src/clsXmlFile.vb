' Writes the enabled rows of an event-command table to EventCommands.xml, saved into both a target
' directory and a documents directory, and reports success as a Boolean. Each enabled row becomes
' one Event element. Its command path comes from the row when the file name holds a backslash, and
' otherwise from the shared default command path, so settings should be loaded before saving.
Imports System.Windows
Imports System.IO

Public Class clsXmlFile
    ''' <summary>
    ''' Returns False when FilePath does not exist or any step throws. Only FilePath is checked, so
    ''' a missing DocPath fails after the first file has already been written.
    ''' </summary>
    Public Shared Function SaveDocument(Table As DataTable, FilePath As String, DocPath As String) As Boolean
        Dim Res As Boolean = True       'Just an optimist

        Try
            If IO.Directory.Exists(FilePath) Then
                'Create XDocument
                Dim XDoc As New XDocument(New XDeclaration("1.0", "windows-1252", "Yes"),
                                          New XComment(" Commands For Event Actions Table "))

                'Add root element
                Dim XRoot As New XElement("EventCommands")
                XDoc.Add(XRoot)

                'Now add enabled events
                For Each dr As DataRow In Table.Rows
                    ' Disabled rows are left out, and a DBNull in any read column makes the
                    ' conversion throw and aborts the whole save.
                    If CBool(dr("Enabled")) Then
                        Dim EventName As String = CStr(dr("Event"))
                        Dim CommandFile As String = CStr(dr("CommandFile"))
                        Dim CommandType As String = CStr(dr("ComType"))
                        Dim arguments As String = CStr(dr("Arguments"))
                        Dim xEvent As New XElement("Event")
                        Dim ComPath As String = clsSettings.DefaultCommandPath

                        ' Example: "C:\Cmds\run.bat" gives CommandPath "C:\Cmds\" and CommandFile
                        ' "run.bat"; a bare "run.bat" keeps the default path.
                        If CommandFile.Contains("\") Then
                            ComPath = Path.GetDirectoryName(CommandFile) & "\"
                            CommandFile = Path.GetFileName(CommandFile)
                        End If

                        xEvent.SetAttributeValue("Name", EventName)
                        xEvent.SetAttributeValue("Type", CommandType)
                        xEvent.SetAttributeValue("CommandPath", ComPath)
                        xEvent.SetAttributeValue("CommandFile", CommandFile)
                        xEvent.SetAttributeValue("Args", arguments)
                        XRoot.Add(xEvent)
                    End If
                Next

                'Save XML file to target DVD Profiler directory
                XDoc.Save(Path.Combine(FilePath, "EventCommands.xml"))

                'Save XML file to documents directory
                XDoc.Save(Path.Combine(DocPath, "EventCommands.xml"))

                'Tell user
                MessageBox.Show("EventCommands.xml successfully saved", My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Information)
            Else
                'Tell user directory does not exist!
                MessageBox.Show(String.Format("Can't save because directory {0} does not exist!", FilePath), My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Error)

                'Didn't work
                Res = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)

            'Didn't work
            Res = False
        End Try

        Return Res
    End Function
End Class
