Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Namespace pbInterwovenLib

''' <summary>
''' The three GUID constants below are handed to the ComClass attribute as the class, interface and
''' events identifiers that COM registration uses. The public members implement InterfaceClass and
''' pass most of the work to a MainClass instance held in oMainClass.
''' </summary>
<ComClass(ComClass.ClassId, ComClass.InterfaceId, ComClass.EventsId)>
Public Class ComClass
    Implements InterfaceClass

    ' A creatable COM class must have a Public Sub New()
    ' with no parameters. Otherwise, the class will not be
    ' registered in the COM registry and cannot be created
    ' via CreateObject.
    Public Const ClassId As String = "92DCC683-1DCC-4273-B282-15C1EA2D8B60"
    Public Const InterfaceId As String = "3976911F-92E6-43C6-8072-8865A9EAF590"
    Public Const EventsId As String = "B21C2BFB-33B5-45AC-8836-83B84A0718A8"

    Public Sub New()
        MyBase.New()
        ' The first event log entry includes the file version from GetVersion. InitAssembly then
        ' sets up the user name, the log file name and the configuration before any interface
        ' method is called.
        EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import starting." & vbCrLf & "Assembly Version: " & GetVersion(), EventLogEntryType.Information)

        InitAssembly()
    End Sub

    Friend Sub InitAssembly()
        EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import initialzing...", EventLogEntryType.Information)
        Try
            sWindowLogonName = WindowsIdentity.GetCurrent.Name.Split(New Char() {"\"c})(1)
        Catch ex As Exception
            sWindowLogonName = WindowsIdentity.GetCurrent.Name.Replace("\", "")
        End Try
        Try
            ' If the calling assembly's name cannot be read, the error is swallowed and
            ' sExecutingApp keeps whatever value it already had.
            sExecutingApp = Assembly.GetCallingAssembly.GetName.Name
        Catch ex As Exception
        End Try
        ' The log name is built as day_abbreviated-month_year_hour_minute_second, then the logon
        ' name, then the default file name. "hh" is a 12-hour clock with no AM/PM marker.
        sFullLogFileName = DateTime.Now.ToString("dd_MMM_yyyy_hh_mm_ss") & "_" & sWindowLogonName & "_" & sDefaultLogFileName
        Try
            EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import loading configuration " & CheckDirectory(sConfigurationIniPath) & CONFIGINIFILENAME, EventLogEntryType.Information)
            ' A missing configuration folder is created and the current Windows identity is
            ' granted full control over it. An existing folder's permissions are left as they are.
            If Not Directory.Exists(CheckDirectory(sConfigurationIniPath)) Then
                Directory.CreateDirectory(CheckDirectory(sConfigurationIniPath))
                AddDirectorySecurity(sConfigurationIniPath, WindowsIdentity.GetCurrent.Name, FileSystemRights.FullControl, AccessControlType.Allow)
            End If
            ' When the INI file is absent, an empty file is created and closed first, so the
            ' security call and CreateNewConfigurationEntry work on a file that exists. The
            ' message box then blocks until the user dismisses it. Execution continues into
            ' loading either way.
            If Not File.Exists(CheckDirectory(sConfigurationIniPath) & CONFIGINIFILENAME) Then
                Dim fs As FileStream = File.Open(CheckDirectory(sConfigurationIniPath) & CONFIGINIFILENAME, FileMode.Create)
                fs.Close()

                AddFileSecurity(CheckDirectory(sConfigurationIniPath) & CONFIGINIFILENAME, _
                    WindowsIdentity.GetCurrent.Name, FileSystemRights.FullControl, AccessControlType.Allow)

                EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import configuration entry not found; New configuration file created.", EventLogEntryType.Information)
                CreateNewConfigurationEntry()
                MsgBox("Configuration entry not found, please look at Eventlog for more details")
            End If
            EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import running the import process." & vbCrLf & "Please look at logfiles created at " & CheckDirectory(sConfigurationIniPath) & sFullLogFileName & " for further information.", EventLogEntryType.Information)

            ' The log file is created before LoadConfiguration, so a configuration failure can
            ' still be recorded through WriteReport in the inner catch. That inner catch keeps
            ' such failures away from the outer event-log handler.
            CreateLogFile()
            Try
                LoadConfiguration()
                WriteReportHeader(Assembly.GetExecutingAssembly.GetName.Name)
                WriteReport("Interwoven import running script checking all component...")
            Catch ex As Exception
                WriteReport("Interwoven import running script check error... error: " & ex.Message)
            End Try

        Catch ex As Exception
            ' Only failures outside the inner block, such as folder or file creation and
            ' permission errors, reach this event log entry. The constructor still completes
            ' normally.
            EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import encounter error in InitAssembly... " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each call replaces oMainClass with a new MainClass and records the mode. A True argument
    ''' switches to automatic PB-file import, which makes LoginToInterwoven refuse to log in. Errors
    ''' are reported and then rethrown to the COM caller. On success the result is always an empty
    ''' string.
    ''' </summary>
    Public Function Initialised(Optional ByVal inUsePBFiles As Boolean = False) As String Implements InterfaceClass.Initialised

        Try
            EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import executing please check log file at " & CheckDirectory(sLaunchLogFilepath) & sFullLogFileName, EventLogEntryType.Information)
            WriteReport("Interwoven import initialising...")
            oMainClass = New MainClass

            bUsePBFiles = inUsePBFiles
            If bUsePBFiles Then
                WriteReport("Interwoven auto import all pb files... ready")
            Else
                WriteReport("Interwoven manual import... ready")
            End If
        Catch ex As Exception
            WriteReport("Interwoven import encounter error in Initialised, error: " & ex.Message, enumReportErrorType.Error)
            Throw ex
        End Try
        Return String.Empty
    End Function

    Public Sub Dispose() Implements InterfaceClass.Dispose

    End Sub

    ''' <summary>
    ''' Reads the file version attribute, not the assembly version. If the attribute is absent,
    ''' GetCustomAttribute yields Nothing and reading Version throws.
    ''' </summary>
    Public Function GetVersion() As String Implements InterfaceClass.GetVersion
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' Get the version number from the AssemblyFileVersionAttribute. 
        Dim myCustomAttribute As System.Reflection.AssemblyFileVersionAttribute = DirectCast(Attribute.GetCustomAttribute(myAssembly, GetType(System.Reflection.AssemblyFileVersionAttribute)), System.Reflection.AssemblyFileVersionAttribute)
        Return myCustomAttribute.Version
    End Function
    Public Function LoginToInterwoven(ByVal inServerName As String, ByVal inUsername As String, ByVal inPassword As String, ByVal inDMS As String) As Boolean Implements InterfaceClass.LoginToInterwoven
        ' In automatic PB-file mode no login is attempted and the result is False.
        If bUsePBFiles Then
            Return False
        End If
        ' The MainClass is created lazily here and in the check-in and backup methods, so they
        ' still work when Initialised was never called.
        If oMainClass Is Nothing Then
            oMainClass = New MainClass
        End If
        Return oMainClass.LoginToInterwoven(inServerName, inUsername, inPassword, inDMS)
    End Function
    Public Sub LogoutFrominterwoven() Implements InterfaceClass.LogoutFrominterwoven
        ' Nothing happens when no MainClass has been created yet.
        If oMainClass IsNot Nothing Then
            oMainClass.LogoutFromInterwoven()
        End If
    End Sub
    Public Function GetInterwovenCheckInErrorCode(ByVal inErrCode As String) As String Implements InterfaceClass.GetInterwovenCheckInErrorCode
        Return TranslateCheckinErrorCode(inErrCode)
    End Function

    Function GetInternalErrorCode(ByVal inErrorCode As String) As String Implements InterfaceClass.GetInternalErrorCode
        Return TranslateInternalErrorCode(inErrorCode)
    End Function
    Public Function CheckInFiles() As Boolean Implements InterfaceClass.CheckInFiles
        Try

            If oMainClass Is Nothing Then
                oMainClass = New MainClass
            End If
            oMainClass.RunAutoImport()
            ' A nonzero internalStatus after the import returns False without opening the log.
            ' Only a zero status shows the log and returns True.
            If internalStatus <> 0 Then
                Return False
            End If
            DisplayLog()

        Catch ex As Exception
            WriteReport("Interwoven import encounter error in CheckInFiles, error: " & ex.Message, enumReportErrorType.Error)
            Return False
        End Try

        Return True
    End Function
    Public Function CheckInFile(ByVal inFileToBeImportFullPath As String) As String Implements InterfaceClass.CheckInFile
        If oMainClass Is Nothing Then
            oMainClass = New MainClass
        End If
        Return oMainClass.CheckInFile(inFileToBeImportFullPath)
    End Function
    Public Function BackupImportedFiles(ByVal inSourceFileToBackup As String, ByVal inDestinationFolderToBackup As String) As Boolean Implements InterfaceClass.BackupImportedFile
        If oMainClass Is Nothing Then
            oMainClass = New MainClass
        End If
        Return oMainClass.BackupWorkingFile(inSourceFileToBackup, inDestinationFolderToBackup)
    End Function
    ''' <summary>
    ''' Each entry loses its first 17 characters. Entries of 17 characters or fewer, or whose
    ''' remainder is blank, become "cchnovalue". For example, a 21-character entry whose last four
    ''' characters are " ABC" is stored as " ABC", untrimmed.
    ''' </summary>
    Public Function ProcessMetaData(ByRef inMetaDataArray() As String) As Boolean Implements InterfaceClass.ProcessMetaData

        Dim _ArrayValue As String
        Dim _Count As Integer = 0
        Dim _ArrayTotal As Integer = 0

        Try
            _ArrayTotal = inMetaDataArray.Count
            ' Resizing to 0 To count leaves one more slot than there are entries. Preserve keeps
            ' any earlier value in that last slot, because the loop never writes it. A Nothing
            ' argument makes Count throw, which is caught and returns False.
            ReDim Preserve metadataarray(0 To _ArrayTotal)
            For Each _ArrayValue In inMetaDataArray
                If Len(_ArrayValue) <= 17 Then
                    metadataarray(_Count) = "cchnovalue"
                Else
                    If Trim(Right(_ArrayValue, Len(_ArrayValue) - 17)) = "" Then
                        metadataarray(_Count) = "cchnovalue"
                    Else
                        metadataarray(_Count) = Right(_ArrayValue, Len(_ArrayValue) - 17)
                    End If
                End If

                _Count = _Count + 1
            Next
        Catch ex As Exception
            MsgBox("ProcessMetaData - " & ex.Message)
            Return False

        End Try
        Return True
    End Function
    Public Sub DisplayLog() Implements InterfaceClass.DisplayLog
        If sFullLogFileName = "" Then
            ' This fallback name uses only the date, without the time part built in InitAssembly.
            ' It therefore points at a different file from the one created at startup.
            sFullLogFileName = Now.ToString("dd_MMM_yyyy") & "_" & sWindowLogonName & "_" & sDefaultLogFileName

        End If
        Try

            ' The log is marked read-only before Notepad opens it. Any failure, such as a missing
            ' file, goes to the event log instead of the caller.
            File.SetAttributes(CheckDirectory(sLaunchLogFilepath) & sFullLogFileName, FileAttributes.ReadOnly)
            Process.Start("notepad.exe", CheckDirectory(sLaunchLogFilepath) & sFullLogFileName)

        Catch ex As Exception
            EventLog.WriteEntry(Assembly.GetExecutingAssembly.GetName.Name, "Interwoven import encounter error in DisplayLog... " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub
End Class
End Namespace
