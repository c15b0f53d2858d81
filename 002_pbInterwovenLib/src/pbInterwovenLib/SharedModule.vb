Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports IManage
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Reflection

Namespace pbInterwovenLib
Module SharedModule
#Region "Define Declaration"
    ''' <summary>
    ''' Folder that holds the configuration file; LoadConfiguration and CreateNewConfigurationEntry
    ''' add a trailing separator through CheckDirectory and then append CONFIGINIFILENAME.
    ''' </summary>
    Friend sConfigurationIniPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/MELRILIX/WorksiteImport"
    ''' <summary>
    ''' Log folder used by CreateLogFile, WriteReport and WriteReportHeader; CreateLogFile creates
    ''' it on demand.
    ''' </summary>
    Friend sLaunchLogFilepath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/MELRILIX/WorksiteImport/Logfile"
    ''' <summary>
    ''' Part of the generated log file name; it stays empty unless assigned before the first
    ''' CreateLogFile call.
    ''' </summary>
    Friend sWindowLogonName As String = ""
    Friend sLaunchLogFilename As String = "WorksiteImportStartup.txt"
    Friend sDefaultLogFileName As String = "WorksiteImport.log"
    ''' <summary>
    ''' Stays empty until the first CreateLogFile call fills it in, and then keeps that name, so
    ''' every later report in the process appends to the same file.
    ''' </summary>
    Friend sFullLogFileName As String
    Friend sExecutingApp As String
    Friend sErrorFileImport As String
    Friend filelist As ArrayList
    ''' <summary>
    ''' Declared without an As clause, so its type is Object.
    ''' </summary>
    Friend filearraycount
    Friend workingfile As String
    Friend origDir As String
    Friend glogonname As String
    ''' <summary>
    ''' Holds the password after LoadConfiguration has decoded it, if it was stored in encoded form.
    ''' </summary>
    Friend glogonpassword As String
    Friend glogondms As String
    Friend gdatabase As String
    Friend gdefaultname As String

    Friend gregdir As String
    Friend gextensiontype As String
    Friend gregstatus As String
    Friend gupdatevalue As String
    Friend gregstring As String
    Friend gpbbackup As String

    Friend errorvalue As Int32
    Friend bUsePBFiles As Boolean = False
    Friend oFileProfile As FileProfileClass = Nothing
    Friend bUseWorkspace As Boolean

    Friend DebugMode As Boolean
    Friend bFolderNotInUse As Boolean

    Friend displayentries As Int32

    Friend txtregdir As String
    Friend txtextenstiontype As String
    Friend txtlogfile As String
    Friend txtlogpath As String
    Friend txtregstatus As String

    Friend txtupdatevalue As String
    Friend txtregstring As String

    Friend pDMS As ManDMS
    Friend pSessions As IManSessions
    Friend pSession As IManSession
    Friend pContext As IMANEXTLib.ContextItems
    Friend pCmd As IMANEXTLib.ImportCmd

    Friend status As Int32
    Friend worksitestatus As Int32
    Friend internalStatus As Int32
    Friend failureatregcheck As Integer
    ''' <summary>
    ''' The upper bound is 42, so the array has 43 slots, indexed 0 to 42.
    ''' </summary>
    Friend metadataarray(42) As String

    Friend Const CONFIGINIFILENAME As String = "import.ini"

    Friend oMainClass As MainClass
#End Region

    ''' <summary>
    ''' Searches only the given collection, not nested levels, using 1-based indexes, and returns
    ''' the SubFolders of the first folder whose Name matches exactly. It returns Nothing when
    ''' nothing matches or the collection is empty. Because of On Error Resume Next, a failing
    ''' statement is skipped rather than raised, so callers must check for Nothing.
    ''' </summary>
    Public Function FindFolder(ByVal inFolder As IManFolders, ByVal inLookupFolder As String) As IManFolders
        On Error Resume Next

        Dim i As Integer
        Dim tmpFolder As IManFolders = Nothing

        If inFolder.Count > 0 Then
            For i = 1 To inFolder.Count
                If inFolder.ItemByIndex(i).Name = inLookupFolder Then
                    tmpFolder = inFolder.ItemByIndex(i).SubFolders
                    Exit For
                End If
            Next
        End If

        Return tmpFolder
    End Function

    Public Function EncodeString(ByVal intext As String) As String
        Dim ibyte() As Byte
        Dim i As Integer
        Dim ipb As String = ""
        ' Encoding.Unicode yields UTF-16 little-endian bytes, two per character, so "A" gives 65
        ' and 0 and becomes "&#65;&#0;".
        ibyte = System.Text.ASCIIEncoding.Unicode.GetBytes(intext)
        For i = 0 To UBound(ibyte)
            ' Only bytes below 127 are emitted; any other byte is left out of the output.
            If ibyte(i) < 127 Then
                ipb = ipb + "&#" + CStr(ibyte(i)) + ";"
            End If
        Next
        EncodeString = ipb
    End Function

    ''' <summary>
    ''' Reverses EncodeString. For "&amp;#65;&amp;#0;", the split on ";" gives "&amp;#65", "&amp;#0"
    ''' and "", and stripping "&amp;#" leaves 65, 0 and "". The 65 becomes "A", the zero byte and
    ''' the empty piece are skipped, and the result is "A". A piece that is not numeric after
    ''' stripping makes CInt throw.
    ''' </summary>
    Public Function DecodeString(ByVal intext As String) As String
        Dim isplit() As String
        Dim i As Integer
        Dim iPb As String = ""
        Dim itmp As String
        isplit = Split(intext, ";")
        For i = 0 To UBound(isplit)
            itmp = Replace(isplit(i), "&#", "")
            If itmp <> "" Then
                If CInt(itmp) <> 0 Then
                    iPb = iPb + Chr(CInt(itmp))
                End If

            End If
        Next
        DecodeString = iPb
    End Function

    ''' <summary>
    ''' When a null is found, the text before it is returned without trimming; only a string with no
    ''' null at all is trimmed. For example, "abc" &amp; vbNullChar &amp; "xyz" gives nStop 4 and
    ''' returns "abc".
    ''' </summary>
    Public Function TrimNull(ByVal sTmp As String) As String
        ' if sTmp doesn't contain a null character, -
        ' InStr() will return 0
        Dim nStop As Long
        nStop = InStr(sTmp, vbNullChar)
        ' if nStop is 0, Trim string and return rest of string -
        ' otherwise return sTmp up to but not including chr(0)
        Select Case nStop
            Case Is > 1
                TrimNull = Left$(sTmp, nStop - 1)
            Case 1
                TrimNull = ""
            Case 0
                TrimNull = Trim(sTmp)
        End Select
    End Function

    ''' <summary>
    ''' Maps the numeric internal status codes 0 to 12 to messages, and any other number to a
    ''' generic message. CInt converts the string first, so text that is not numeric throws instead
    ''' of reaching Case Else.
    ''' </summary>
    Friend Function TranslateInternalErrorCode(ByVal inErrCode As String) As String
        Dim outErr As String = ""
        Select Case CInt(inErrCode)
            Case 0
                outErr = "No error, proceed"
            Case 1
                outErr = "Problem creating log file"
            Case 2
                outErr = "Problem with one or more of the registry keys"
            Case 3
                outErr = "Problem with one or more of the custom fields"
            Case 4
                outErr = "Unable to logon to interwoven - check the login and password for interwoven"
            Case 5
                outErr = "Jalvonix will not permit ACP to proceed"
            Case 6
                outErr = "Some file are not checkin to interwoven"
            Case 7
                outErr = "Database not exists on Current Session that we logon to"
            Case 8
                outErr = "No Session available"
            Case 9
                outErr = "No File to be process"
            Case 10
                outErr = "Configuration migration failed"
            Case 11
                outErr = "Problem with writing to file"
            Case 12
                outErr = "Problem with startup log file"
            Case Else
                outErr = "Unknown error please contact Paper Buster"
        End Select
        Return outErr

    End Function
    ''' <summary>
    ''' Matches on the exact string, so "200" is recognised but " 200" or "0200" falls to Case Else.
    ''' The codes 200 to 210 cover check-in outcomes.
    ''' </summary>
    Friend Function TranslateCheckinErrorCode(ByVal inErrCode As String) As String
        Dim outErr As String = ""
        Select Case inErrCode
            Case "200"
                outErr = "No error, proceed"
            Case "201"
                outErr = "General error Import Document checkinfile"
            Case "202"
                outErr = "Workspace not exists"
            Case "203"
                outErr = "Session disconnected"
            Case "204"
                outErr = "Unable to logon to interwoven - check the login and password for interwoven"
            Case "205"
                outErr = "Can not locate destination folder specified"
            Case "206"
                outErr = "Can not locate destination folder specified file to all workspace"
            Case "207"
                outErr = "workspace not exists file to all workspace"
            Case "208"
                outErr = "Jalvonix will not permit ACP to proceed"
            Case "209"
                outErr = "Jalvonix will not permit ACP to proceed"
            Case "210"
                outErr = "Error opening the PB file"
            Case Else
                outErr = "Unknown error please contact Paper Buster"
        End Select
        Return outErr
    End Function

    '
    ' write a report with status indicator
    ' either info or fatal indicator to the logfile
    '
    ' inReportStatus = 0 info
    ' inReportStatus = 1 fatal
    ' 
    Friend Enum enumReportErrorType
        ''' <summary>
        ''' WriteReport also receives raw integers such as -1; only zero counts as Info.
        ''' </summary>
        Info = 0
        [Error] = 1
    End Enum
    ''' <summary>
    ''' Appends one timestamped line to the current log file and makes sure the file exists first.
    ''' Every call opens and closes the file, so each line is on disk as soon as the call returns.
    ''' </summary>
    Friend Sub WriteReport(ByVal inText As String, Optional ByVal inReportStatus As Integer = enumReportErrorType.Info)
        ' define variable
        Dim aWriteStream As IO.StreamWriter

        ' is this a fatal error
        Dim isfatalerror As Boolean

        ' Converting the Integer to Boolean makes zero False and any other value True. So 1 and
        ' the -1 passed by ValidateConfiguration both produce the "Error - " prefix.
        isfatalerror = inReportStatus
        ' 1. check if log file exists..if not create it
        Try
            ' Sets sFullLogFileName on first use and creates the folder and file. If that fails,
            ' the Exists check below skips the write without raising an error.
            CreateLogFile()


            If System.IO.File.Exists(CheckDirectory(sLaunchLogFilepath) & sFullLogFileName) Then
                ' The second argument True opens the file in append mode, so earlier entries are
                ' kept.
                aWriteStream = New IO.StreamWriter(CheckDirectory(sLaunchLogFilepath) & sFullLogFileName, True)
                'check whether isfatalerror is set
                If isfatalerror = False Then
                    'not set so can set prefix to Info
                    If Not IsNothing(aWriteStream) Then
                        ' The "hh" and "tt" format parts give a 12-hour clock with an AM/PM
                        ' marker, and the spaces between the parts match the header line format.
                        aWriteStream.WriteLine("Info - " & Now.ToString("dd MMM yyyy hh mm ss tt") & vbTab & ": " & inText)
                    End If
                Else
                    'fatal error is set so set prefix to Error
                    If isfatalerror = True Then
                        'fatal error is set so set prefix to Error
                        If Not IsNothing(aWriteStream) Then
                            aWriteStream.WriteLine("Error - " & Now.ToString("dd MMM yyyy hh mm ss tt") & vbTab & ": " & inText)
                        End If
                    Else
                        If Not IsNothing(aWriteStream) Then
                            aWriteStream.WriteLine("Unknown - " & Now.ToString("dd MMM yyyy hh mm ss tt") & vbTab & ": " & inText)
                        End If

                    End If
                End If
                aWriteStream.Close()
            End If

        Catch ex As Exception
            ' Failures are sent to the Windows event log, using the assembly name as the source,
            ' because the log file itself may be the thing that failed.
            EventLog.WriteEntry((Assembly.GetExecutingAssembly().GetName().Name), "Interwoven writeReport, Error writing log - error: " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the log file name once, as dd_MMM_yyyy_hh_mm_ss, then the logon name, then the
    ''' default file name, each joined by "_". It creates the folder and an empty file, and gives
    ''' the Everyone account full control on each one it creates. Nothing is changed when the folder
    ''' or file already exists.
    ''' </summary>
    Friend Sub CreateLogFile()
        Dim txtoutput As FileStream
        Try
            If sFullLogFileName = "" Then
                sFullLogFileName = Now.ToString("dd_MMM_yyyy_hh_mm_ss") & "_" & sWindowLogonName & "_" & sDefaultLogFileName
            End If
            'check if log directory still exists
            If Not Directory.Exists(sLaunchLogFilepath) Then
                Directory.CreateDirectory(sLaunchLogFilepath)
                AddDirectorySecurity(sLaunchLogFilepath, "Everyone", FileSystemRights.FullControl, AccessControlType.Allow)
            End If

            If Not File.Exists(CheckDirectory(sLaunchLogFilepath) & sFullLogFileName) Then
                txtoutput = File.Open(CheckDirectory(sLaunchLogFilepath) & sFullLogFileName, FileMode.Create, FileAccess.ReadWrite)
                ' The stream is closed straight away so that the later StreamWriter in WriteReport
                ' can open the file.
                txtoutput.Close()
                ' add security for file access
                AddFileSecurity(CheckDirectory(sLaunchLogFilepath) & sFullLogFileName, "Everyone", FileSystemRights.FullControl, AccessControlType.Allow)
            End If

        Catch ex As Exception
            ' write to windows event viewer
            EventLog.WriteEntry((Assembly.GetExecutingAssembly().GetName().Name), "Interwoven CreateLogFile, can not create log file, please make sure you have proper access right - error: " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the platform separator only when it is missing; for example, "C:\logs" becomes
    ''' "C:\logs\" and "C:\logs\" is returned unchanged. A path that ends in "/", like the module's
    ''' default paths, still gets the platform separator added.
    ''' </summary>
    Friend Function CheckDirectory(ByVal inpath As String) As String
        CheckDirectory = ""
        If Not inpath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            CheckDirectory = inpath & Path.DirectorySeparatorChar
        Else
            CheckDirectory = inpath
        End If

    End Function

    ''' <summary>
    ''' Writes a banner naming the routine and the database, DMS and user name in use. It leaves out
    ''' the password. It appends to the same file that WriteReport uses.
    ''' </summary>
    Friend Sub WriteReportHeader(ByVal inValidation As String)

        Dim aWriteStream As IO.StreamWriter
        Dim sPath As String
        Dim sFilename As String
        Try
            CreateLogFile()
            ' Because CreateLogFile runs first, the name is normally already set; this branch only
            ' builds a fresh timestamped name if creating the log failed.
            If sFullLogFileName = "" Then
                sFilename = Now.ToString("dd_MMM_yyyy_hh_mm_ss") & "_" & sWindowLogonName & "_" & sDefaultLogFileName
            Else
                sFilename = sFullLogFileName
            End If

            ' write header 
            sPath = CheckDirectory(sLaunchLogFilepath) & sFilename

            aWriteStream = New IO.StreamWriter(sPath, True)
            ' write status register metadata array
            If Not IsNothing(aWriteStream) Then
                aWriteStream.WriteLine("********************* " & inValidation & " routine run on " & Now.ToString("dd MMM yyyy hh mm ss tt") & " using the following *********************")
                aWriteStream.WriteLine("** Interwoven Database: " & gdatabase)
                aWriteStream.WriteLine("** Interwoven DMS: " & glogondms)
                aWriteStream.WriteLine("** Interwoven username: " & glogonname)
                aWriteStream.WriteLine("************************************************************************************************************")
            End If
            aWriteStream.Close()

        Catch ex As Exception
            EventLog.WriteEntry((Assembly.GetExecutingAssembly().GetName().Name), "Interwoven WriteReportHeader - error: " & ex.Message, EventLogEntryType.Error)

        End Try
  
    End Sub
    ''' <summary>
    ''' Records the paths and the extension loaded from configuration. Run it after
    ''' LoadConfiguration, or the values are blank. Each line is a separate WriteReport call, so it
    ''' opens the file once per line.
    ''' </summary>
    Friend Sub WriteImportStartLog()

        WriteReport("*****************************************", enumReportErrorType.Info)
        WriteReport("Start of import transactions" & vbTab, enumReportErrorType.Info)
        WriteReport("Initialisation Section", enumReportErrorType.Info)
        WriteReport("Extension type            - " & vbTab & gextensiontype, enumReportErrorType.Info)
        WriteReport("location of backup files  - " & gupdatevalue, enumReportErrorType.Info)
        WriteReport("location of " & gextensiontype & " files - " & gregdir, enumReportErrorType.Info)
        WriteReport("location of backup pb files - " & gpbbackup, enumReportErrorType.Info)
        WriteReport("******************************************", enumReportErrorType.Info)

    End Sub
    ''' <summary>
    ''' Reads every key from the ACP section of import.ini into the g* globals. It returns False
    ''' when the file is missing or reading throws, and True otherwise. It does not check the
    ''' values; ValidateConfiguration does that afterwards.
    ''' </summary>
    Friend Function LoadConfiguration() As Boolean
        Dim sInifile As String = CheckDirectory(sConfigurationIniPath) & CONFIGINIFILENAME
        ' load configuration
        Try
            EventLog.WriteEntry((Assembly.GetExecutingAssembly().GetName().Name), "Interwoven Optimising configuration... ", EventLogEntryType.Information)

            If Not File.Exists(sInifile) Then
                Return False
            End If

            '- Step 1. Get the registry directory
            gregdir = INIRead(sInifile, "ACP", "regdir", "")
            gextensiontype = INIRead(sInifile, "ACP", "extensiontype", "")
            gregstatus = INIRead(sInifile, "ACP", "regstatus", "")
            gupdatevalue = INIRead(sInifile, "ACP", "updatevalue", "")
            gregstring = INIRead(sInifile, "ACP", "regstring", "")
            gpbbackup = INIRead(sInifile, "ACP", "pbbackup", "")
            glogonname = INIRead(sInifile, "ACP", "logonname", "")
            glogonpassword = INIRead(sInifile, "ACP", "logonpassword", "")
            ' A password that contains the "&#" marker is treated as EncodeString output and
            ' decoded; a password without it is used as written.
            If glogonpassword.Contains("&#") Then
                glogonpassword = DecodeString(glogonpassword)
            End If
            glogondms = INIRead(sInifile, "ACP", "logondms", "")
            gdatabase = INIRead(sInifile, "ACP", "database", "")
            gdefaultname = INIRead(sInifile, "ACP", "defaultname", "")

            EventLog.WriteEntry((Assembly.GetExecutingAssembly().GetName().Name), "Interwoven Optimising configuration... finished", EventLogEntryType.Information)
            Return True

        Catch ex As Exception
            ' and any error listed above that is unhandled will be handled here.
            EventLog.WriteEntry((Assembly.GetExecutingAssembly().GetName().Name), "Interwoven LoadingConfiguration - error: " & ex.Message, EventLogEntryType.Error)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Resets all ACP keys to placeholder text, with regstatus set to "2" and regstring left empty.
    ''' It writes only when import.ini already exists and never creates the file. Running it
    ''' replaces any real values stored under those keys.
    ''' </summary>
    Friend Sub CreateNewConfigurationEntry()
        ' load configuration
        Dim sInifile As String = CheckDirectory(sConfigurationIniPath) & CONFIGINIFILENAME
        Try
            If File.Exists(sInifile) Then
                ' check if the file exists and can be read.
                Try
                    ' write back
                    INIWrite(sInifile, "ACP", "regdir", "<CURRENT USER location of the metadata files>")
                    INIWrite(sInifile, "ACP", "extensiontype", "<extention type of the metadatafiles>")
                    INIWrite(sInifile, "ACP", "regstatus", "2")
                    INIWrite(sInifile, "ACP", "updatevalue", "<Location of the METADATA backup files - Import will backup the file after successfuly imported the file>")
                    INIWrite(sInifile, "ACP", "regstring", "")
                    INIWrite(sInifile, "ACP", "pbbackup", "<Location of the backup file(s) - Import will backup the file after successfuly imported the file>")
                    INIWrite(sInifile, "ACP", "logonname", "<Worksite/Interwoven login username>")
                    INIWrite(sInifile, "ACP", "logonpassword", "<Worksite/Interwoven login password>")
                    INIWrite(sInifile, "ACP", "logondms", "<Worksite/Interwoven DMS>")
                    INIWrite(sInifile, "ACP", "database", "<Worksite/Interwoven database instance>")
                    INIWrite(sInifile, "ACP", "defaultname", "<Default filename for imported file(without extentions)>")
                Catch ex As Exception
                    ' Errors from the writes only go to the console, so the outer handler and the
                    ' event log never see them.
                    Console.WriteLine(ex.Message)
                End Try

            End If
        Catch ex As Exception
            ' and any error listed above that is unhandled will be handled here.
            EventLog.WriteEntry((Assembly.GetExecutingAssembly().GetName().Name), "Interwoven can not write to configuration file - error: " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the folder's current ACL, adds one allow or deny rule for the account, and writes the
    ''' ACL back, so existing rules are kept. Any exception is printed to the console and not
    ''' raised, so the caller carries on as if it worked.
    ''' </summary>
    Friend Sub AddDirectorySecurity(ByVal inFullFilepath As String, ByVal inAccount As String, ByVal inSystemRight As FileSystemRights, ByVal inAccessControl As AccessControlType)

        Try
            Dim dInfo As New DirectoryInfo(inFullFilepath)
            Dim dSecurity As DirectorySecurity = dInfo.GetAccessControl()
            dSecurity.AddAccessRule(New FileSystemAccessRule(inAccount, inSystemRight, inAccessControl))
            dInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Works the same way as AddDirectorySecurity but on a single file; here too, a failure is only
    ''' written to the console.
    ''' </summary>
    Friend Sub AddFileSecurity(ByVal inFullFilepath As String, ByVal inAccount As String, ByVal inSystemRight As FileSystemRights, ByVal inAccessControl As AccessControlType)

        Try
            Dim FileInfo As New IO.FileInfo(inFullFilepath)
            Dim FileSecurity As FileSecurity = FileInfo.GetAccessControl()
            FileSecurity.AddAccessRule(New FileSystemAccessRule(inAccount, inSystemRight, inAccessControl))
            FileInfo.SetAccessControl(FileSecurity)
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Checks the loaded settings in a fixed order and stops at the first problem, logging it as an
    ''' Error and returning False. The backup location must be set and must also exist on disk. The
    ''' regstatus, updatevalue, regstring and defaultname settings are not checked.
    ''' </summary>
    Friend Function ValidateConfiguration() As Boolean
        Try
            If gregdir = "" Then
                ' Passing -1 as the status gives the "Error - " prefix, because WriteReport treats
                ' any non-zero status as an error.
                WriteReport("Import routine cannot find location of METADATA for the application to run import ", -1)
                Return False
            End If

            If glogonname = "" Then
                WriteReport("Import routine cannot proceeds with out LOGIN DETAILS (USERNAME) for the application to run import ", -1)
                Return False
            End If
            If glogonpassword = "" Then
                WriteReport("Import routine cannot proceeds with out LOGIN DETAILS (PASSWORD) for the application to run import ", -1)
                Return False
            End If
            If gextensiontype = "" Then
                WriteReport("Import routine cannot proceeds with out the METADATA EXTENSIONS TYPE for the application to run import ", -1)
                Return False
            End If

            ' gpbbackup check
            If gpbbackup = "" Then
                WriteReport("Import routine cannot proceeds with out the IMPORTED FILES BACKUP LOCATION for the application to use ", -1)
                Return False
            Else
                ' Directory.Exists returns False both for a folder that is missing and for one the
                ' process cannot access.
                If Not Directory.Exists(gpbbackup) Then
                    WriteReport("Import routine cannot proceeds with out the IMPORTED FILES BACKUP LOCATION for the application to use ", -1)
                    Return False
                End If

            End If
            
            If glogondms = "" Then
                WriteReport("Import routine cannot proceeds with out the DMS to use for the application to run import ", -1)
                Return False
            End If
            If gdatabase = "" Then
                WriteReport("Import routine cannot proceeds with out the DATABASE INSTANCE NAME for the application to run import ", -1)
                Return False
            End If
            ' end of import section

        Catch ex As Exception
            WriteReport("ValidateConfiguration, OOOPS there is a problem with your configuration entry. error: " & ex.Message, -1)
        End Try

        Return True

    End Function


End Module
End Namespace
