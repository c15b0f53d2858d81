Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Security.Principal
Imports System.Xml
Imports Microsoft.SharePoint.Client
Imports Microsoft.Win32

Namespace BPSWRAPPER
''' <summary>
''' As a VB Module, every field and method here is shared, so each field has one value seen by all
''' callers in the process. The log names, connection string, open import connection and error code
''' all persist between calls until something resets them.
''' </summary>
Module ComSharedModule
    '============================================================================='
    ' ATO JalvoNix Wrapper programmatic module                         '
    '                                                                             '
    ' The module contains the following functions and subs                       '
    ' FUNCTIONS                                                                   '
    ''PUBLIC FUNCTIONS
    ' GetMYOBAECONFIGURATION                                                      '
    '                                                                             '
    ' SUBS                                                                        '
    ' PrepareLogFile                                                              '
    ' WriteLogFiles                                                               '
    ' WriteErrorLog                                                               '
    ' ResetErrorStatus                                                            '
    ' LockedLogFileAndShow                                                        '
    '                                                                             '
    '============================================================================='
    Private _sMyobAECentralPath As String = ""
    ''' <summary>
    ''' Deploy folder read from a native (non-Wow6432Node) registry key by GetMYOBAEConfiguration.
    ''' It stays Nothing until then, and GetMyobAECentralPath only looks at it when the x86 field is
    ''' Nothing.
    ''' </summary>
    Private _sMyobAECentralConfigx64 As String
    ''' <summary>
    ''' Deploy folder read from a Wow6432Node key. When set it takes priority in
    ''' GetMyobAECentralPath, which then never looks at the x64 field, even if lookup.xml is absent
    ''' from this folder.
    ''' </summary>
    Private _sMyobAECentralConfigx86 As String
    ''' <summary>
    ''' File name appended to the chosen deploy folder, so a folder of C:\Deploy yields
    ''' C:\Deploy\lookup.xml once CheckDirectory has added the separator.
    ''' </summary>
    Private _sMyobAECentralConfig As String = "lookup.xml"

    ''' <summary>
    ''' Directory for importer logs. It is set through LOGFILEFOLDER or, while still empty,
    ''' defaulted once by PrepareLogFile to the default log folder plus the requested subfolder, and
    ''' then kept for later calls.
    ''' </summary>
    Private _sLogFileDirectory As String = ""
    ''' <summary>
    ''' Directory that validator log writes go to; PrepareLogFiles fills it with the default folder
    ''' plus DM_Validations only while it is empty.
    ''' </summary>
    Private _sValidatorLofFileDirectory As String = ""
    ''' <summary>
    ''' Cached importer log name built by GetLogFile. While it is non-empty every caller reuses it,
    ''' and PrepareLogFile empties it so that the next write starts a new timestamped file.
    ''' </summary>
    Private _sLogFileName As String = ""
    ''' <summary>
    ''' Cached validation log name. GetValidationLogFile builds it once, and since it is private and
    ''' never emptied in this module, one name holds for the life of the process.
    ''' </summary>
    Private _sValidationLogFilename As String = ""
    ''' <summary>
    ''' Cached by GetErrorLogFile; the error writers below route to the importer or validator log
    ''' rather than to this name.
    ''' </summary>
    Private _sErrorLogFileName As String = ""

    ''' <summary>
    ''' Reused by each GetMYOBAEDataConnectionString call to hold the loaded lookup.xml and its
    ''' selected ConnectionString nodes.
    ''' </summary>
    Private _oXMLDocument As XmlDocument
    Private _oXMLNodeList As XmlNodeList

    ''' <summary>
    ''' Base HKCU path that GetPBFilesPath joins with _ELLERA_PRODUCTNAME and _sNikRegPath to find
    ''' the PBFilesFolder value.
    ''' </summary>
    Private _sJalvoNixRegPath As String = "SOFTWARE\ELLERA\JalvoNix\"
    Private _sNikRegPath As String = "\nik\"
    Private _sPBFilesKey As String = "PBFilesFolder"
    ''' <summary>
    ''' Log subfolder name that PrepareLogFile last used. WriteLogFiles compares it with
    ''' ELLERA_DMIMPORTLOGFOLDER and ELLERA_SHAREPOINTLOGFOLDER to choose the file prefix, and any
    ''' other value leaves the log path empty.
    ''' </summary>
    Private _sLogFileType As String
    ''' <summary>
    ''' Backing field for DEFAULTSETTINGPATH; it is only stored and returned here.
    ''' </summary>
    Private _sOtherSettingsFullPath As String = ""

    ''' <summary>
    ''' The four HKLM keys that GetMYOBAEConfiguration probes in order for DeployFolder. The two
    ''' native keys feed the x64 field and the two Wow6432Node keys feed the x86 field.
    ''' </summary>
    Const MYOBAE_HKLM_CENTRAL_KEY As String = "SOFTWARE\MYOB\Central"
    Const MYOBAE_HKLM_VPM_KEY As String = "SOFTWARE\MYOB\VPM"
    Const MYOBAE_HKLM_WOW_CENTRAL_KEY As String = "SOFTWARE\Wow6432Node\MYOB\Central"
    Const MYOBAE_HKLM_WOW_VPM_KEY As String = "SOFTWARE\Wow6432Node\MYOB\VPM"
    ''' <summary>
    ''' HKCU key holding the EmpId and User values, which are read to set _DM_AUTHORID.
    ''' </summary>
    Const MYOBAE_VB_CENTRAL_LOGIN_KEY As String = "SOFTWARE\VB and VBA Program Settings\CentralConnection\Login"
    Const MYOBAE_DEPLOYFOLDER_KEY As String = "DeployFolder"
    Const MYOBAE_USER_KEY As String = "User"
    Const MYOBAE_EMPID_KEY As String = "EmpId"
    Const MYOBAE_CONNKEY_KEY As String = "ConnKey"

    ''' <summary>
    ''' File name only; a caller combines it with a folder before passing a full path to
    ''' LoadOtherSettings.
    ''' </summary>
    Const OTHERSETTINGSFILENAME As String = "importsettings.xml"

    ''' <summary>
    ''' Every String_Value attribute found in lookup.xml. It is rebuilt from empty on each
    ''' GetMYOBAEDataConnectionString call and handed to the selection dialog when it holds more
    ''' than one entry.
    ''' </summary>
    Public _ELLERAConnectionArray As ArrayList

    '==============================================================================================='
    ' FileSTORE                                                                                     '
    '==============================================================================================='
    Enum AUDITTRAIL
        CREATE = 10
    End Enum
    ''' <summary>
    ''' Selects the line prefix that WriteReport writes: LOG gives ^^Log, ERRORS the ##Error form
    ''' and INFORMATION **Info.
    ''' </summary>
    Enum ERRORTYPE
        LOG = 0
        ERRORS = 1
        INFORMATION = 2
    End Enum
    ''' <summary>
    ''' Chooses which directory and cached name the writers use: IMPORTER selects the importer log
    ''' and VALIDATOR the validation log.
    ''' </summary>
    Enum LOGFILETYPES
        IMPORTER = 0
        VALIDATOR = 1
    End Enum

    ' CCL LOG
    Enum BPSERR
        ERROK = 0
        ERRCONFIGNOTFOUND = 1
        ERRPATHNOTFOUND = 2
        ERRNOCONNECTION = 3
        ERRPBFILEPROBLEM = 4
        ERRMOVEFILETOFILESTORE = 5
        ERRIMPORTDOCUMENTGENERAL = 6
        ERRGENERAL = 100
        ERRTRANSACTION = 200
        ERRROLLBACKTRANSACTION = 201
        ERRDMVALIDATION = 202
        '300-310 is currently used for exception handler for scanning pb files
        ERRDOCNAMEISMISSING = 300
        ERRFILENAMEISMISSING = 301
        ERRCLIENTCODEISMISSING = 302
        ERRFILINGCABINETISMISSING = 303
        ERRCLIENTCODEISNOTEXIST = 304
        ERRFILINGCABINETISNOTEXIST = 305
        ERRCLIENTIDISNOTEXISTS = 306
        ERRFILINGCABINETIDISNOTEXISTS = 307
        ERREXTRAFILINGCABINETNOTEXISTS = 308
        ERRDOCUMENTASSIGNMENTMISSING = 309
        ERRDOCUMENTAPPROVALREQUIREDMISSING = 310

    End Enum
    ''' <summary>
    ''' MoveFileToFileStore matches the upper-cased _DM_FILESTORE_MODE text against these member
    ''' names, not their numbers. The mode must therefore read FILESYSTEM, FSSERVER or
    ''' LOCALFILESTORE, in any letter case.
    ''' </summary>
    Enum FILESTOREMODE
        FILESYSTEM = 1
        FSSERVER = 2
        LOCALFILESTORE = 3
    End Enum
    '==============================================================================================='
    ' ELLERA Files
    '==============================================================================================='
    ' Needed for lookups*
    Friend _StackError As StackTrace
    Friend _oMYOBKMCOREAssembly As Assembly
    ''' <summary>
    ''' Assembly on which MoveFileToFileStore calls CreateInstance to build the file store clients.
    ''' It must be loaded before a file is moved, or that call fails on Nothing.
    ''' </summary>
    Friend _oMYOBKMFILESTORE As Assembly
    Friend _oMYOBKMCOREClass As Object
    Friend _sDM_ProgramFilesPath As String = ""
    Friend _MyobAEConnectionString As String = ""
    ''' <summary>
    ''' Lazily resolves the connection string: while the cached field is empty, each read runs
    ''' GetMYOBAEDataConnectionString, which may show the database selection dialog again. Because
    ''' many error paths empty the field, the first read after a failure repeats the whole lookup.
    ''' </summary>
    Friend ReadOnly Property MYOBAECONNECTIONSTRING() As String
        Get
            If _MyobAEConnectionString = "" Then
                Return GetMYOBAEDataConnectionString()
            Else
                Return _MyobAEConnectionString
            End If
        End Get
    End Property

    ' pb document properties
    Friend _DM_CURRENT_FILES_COUNT As Int32
    Friend _DM_MAXIMUM_NUMBER_OF_FILES As Int32
    Friend _DM_LATEST_FS_FOLDER As String
    Friend _DM_FILESTORE As String
    Friend _DM_DATACONNECTIONSTRING As String
    Friend _DM_FILENAME As String
    Friend _DM_NEWFILENAME As String
    Friend _DM_FILINGCABINETID As String
    Friend _DM_CONTACTID As Integer = 0
    Friend _DM_AUTHORID As Integer
    Friend _DM_ASSIGNMENTTYPEID As Integer
    Friend _DM_STANDARDID As Integer
    Friend _DM_DOCUMENTTYPEID As Integer
    Friend _DM_DOCUMENTDATCREATED As Date
    'connection status based
    Friend _DM_FILESTORE_SERVER As String
    ''' <summary>
    ''' Port and retry count passed, together with _DM_FILESTORE_SERVER, to SetFileStoreServer in
    ''' FSSERVER mode.
    ''' </summary>
    Friend _DM_FILESTORE_PORT As Int32
    ''' <summary>
    ''' Mode text compared with the FILESTOREMODE member names in MoveFileToFileStore.
    ''' </summary>
    Friend _DM_FILESTORE_MODE As String
    Friend _DM_MAXIMUMTRY As Int32
    Friend _DM_APPROVALREQUIRED As Int32
    Friend _DM_LINKDOCUMENT As Int32

    ''' <summary>
    ''' Held as Object, so calls on them are late-bound; their types come from the reflectively
    ''' loaded file store assembly. _DM_FILESTORE_CLIENT and _DM_FILESTORE_LOCALFILESTORE are
    ''' replaced with a new instance on each MoveFileToFileStore call that reaches their mode.
    ''' </summary>
    Friend _DM_FILESTORE_CLIENT As Object
    Friend _DM_FILESTORE_FILESYSTEMFILESTROE As Object
    Friend _DM_FILESTORE_LOCALFILESTORE As Object
    Friend _DM_FILESTORE_COMMAND As Object
    Friend _DM_DIRECTORYUTIL As Object
    Friend _DM_FOLDERDETAILS As Object
    Friend _DM_ASSEMBLYLOADED As Boolean = False

    ' Needed for general
    Friend _pbFilesBackupFolder As String
    Friend _ELLERA_PBFILESFOLDER As String
    Friend _ELLERA_PRODUCTNAME As String
    Friend _ELLERA_FILE_IMPORTED As Int32
    Friend _ELLERA_FILE_NOTIMPORTED As Int32
    ''' <summary>
    ''' Current error code. A catch block sets it, and the Finally block of the same method logs it
    ''' with _BPSERRSTRING and resets both, so it is normally back to ERROK by the time a caller
    ''' regains control.
    ''' </summary>
    Friend _BPSERR As BPSERR
    Friend _BPSERRSTRING As String = ""
    ''' <summary>
    ''' Connection and transaction shared by the import writes. OpenConnectionForImport creates
    ''' both, AddNewDocument and the other writers attach their commands to them, and
    ''' CloseAndCommitConnectionForImport ends them.
    ''' </summary>
    Friend _BPSSQLConnection As SqlConnection
    Friend _BPSSQLTransactions As SqlTransaction
    ''' <summary>
    ''' Read by CloseAndCommitConnectionForImport: ERROK leads to Commit, ERRTRANSACTION leads to
    ''' Rollback, and any other value leads to neither before the connection closes.
    ''' </summary>
    Friend _BPSSQLTRANSACTIONERROR As BPSERR
    Friend _ELLERA_BACKUPFILEPATH As String = "MYOBAEBackupImport"
    Friend _ELLERA_BACKUPSHAREPOINTFILEPATH As String = "SharepointBackupImport"
    Friend _ELLERANumberOfSuccessFiled As Integer = 0
    Friend _ELLERANumberOfFailedFiled As Integer = 0
    Friend bCustomDocStatus As Boolean = False
    Friend _ELLERA_PBFILESARRAY As ArrayList
    Friend _BPSPBFILESITEMSARRAY As ArrayList
    Friend _ELLERA_DM_EXTRAVALUEARRAY As ArrayList
    Friend _ELLERA_BACKUPFILENAME As String
    Friend _ELLERA_BACKUPFILENAMEPATH As String
    ''' <summary>
    ''' Default status for imported documents; GetDocumentStatusIdByEnum turns a member name into
    ''' the lookup key for DM_DocumentStatus.
    ''' </summary>
    Friend _ELLERA_DOCUMENTSTATUS As DOCUMENTSTATUS = DOCUMENTSTATUS.COMPLETE

    ' Needed for logs
    Friend _sDefaultLogFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\ELLERA\ATOJalvoNix\logFiles"

    ' Needed to watch for pb file
    Friend _aPBFilesList As New ArrayList

    Friend _ELLERA_LINKEDDOCUMENT As Boolean

    ' Needed to cross check the other settings file extension and ignore it
    Friend _bUseIgnoreList As Boolean = False
    ''' <summary>
    ''' Extensions to skip. LoadOtherSettings rebuilds this as a new list each time it reads an
    ''' IgnoreList, and the entries are kept as written, without case folding.
    ''' </summary>
    Friend _aOfIgnoreFileExtensions As ArrayList

    ' Needed to read the other settings
    Friend _bOtherSettingsExists As Boolean = False
    ''' <summary>
    ''' Set from the backupfile element text, which must convert to Boolean.
    ''' </summary>
    Friend _bBackupTheFileFirst As Boolean = False
    ''' <summary>
    ''' Folder taken from the backupfilepath element, or a default under CommonApplicationData when
    ''' that element is empty; LoadOtherSettings creates it if it is missing.
    ''' </summary>
    Friend _sBackupFileLocation As String = ""
    ''' <summary>
    ''' Last non-empty extensions text. An empty extensions element leaves the previous value in
    ''' place, and that value is split again.
    ''' </summary>
    Friend _sFullIgnoreFileExtensions As String = ""
    ''' <summary>
    ''' Any of semicolon, colon, hash, at sign or space separates extensions, so "pdf;tmp log"
    ''' splits into pdf, tmp and log. The empty pieces produced by doubled separators are dropped
    ''' when the list is built.
    ''' </summary>
    Friend _aIgnoreListSplitParam As Char() = {";"c, ":"c, "#"c, "@"c, " "c}
    ''' <summary>
    ''' These constants serve both as log subfolder names and as the markers that PrepareLogFile
    ''' stores in _sLogFileType.
    ''' </summary>
    Friend Const ELLERA_DMIMPORTLOGFOLDER As String = "DM_Imports"
    Friend Const ELLERA_DMVALIDATION As String = "DM_Validations"
    Friend Const ELLERA_SHAREPOINTLOGFOLDER As String = "SP_Imports"

    Friend iNumberOfValidated As Integer = 0
    Friend iNumberOfFailedValidated As Integer = 0

    Friend ClientContxt As ClientContext

    ''' <summary>
    ''' Both slash characters used for splitting paths; each appears twice, which makes no
    ''' difference to String.Split.
    ''' </summary>
    Friend aSplitParameters As Char() = {"\"c, "/"c, "\"c, "/"c}
    Friend sSPSiteId As String = ""

    Friend _CheckInAll As Int32 = 0
    '==============================================================================================='
    'All Document Mamanagement(DM) methods below                                                    '
    '==============================================================================================='

    ' MYOB AE Configuration 
    Private Function GetMyobAECentralPath() As String
        Dim sXMLConfigx64 As String
        Dim sXMLConfigx86 As String

        sXMLConfigx86 = ""
        sXMLConfigx64 = ""

        Try
            ' start getting the config.
            ' if we find 32-bit on a 64-bit machine - we'll take that first...
            If Not _sMyobAECentralConfigx86 Is Nothing Then

                ' load the lookup.xml file
                sXMLConfigx86 = CheckDirectory(_sMyobAECentralConfigx86) & _sMyobAECentralConfig
                If System.IO.File.Exists(sXMLConfigx86) Then
                    _sMyobAECentralPath = _sMyobAECentralConfigx86
                End If

            ElseIf Not _sMyobAECentralConfigx64 Is Nothing Then

                ' load the lookup.xml file
                sXMLConfigx64 = CheckDirectory(_sMyobAECentralConfigx64) & _sMyobAECentralConfig
                If System.IO.File.Exists(sXMLConfigx64) Then
                    _sMyobAECentralPath = _sMyobAECentralConfigx64
                End If
            End If


        Catch ex As Exception
            _BPSERR = BPSERR.ERRPATHNOTFOUND
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally

            ' Finally runs after the rethrow in the catch as well. The failure is therefore logged
            ' once, and ResetErrorStatus puts _BPSERR back to ERROK before the exception reaches
            ' the caller.
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: GetMyobAECentralPath" & vbCrLf &
                            "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If

        End Try
        ' Returns the cached central path, which stays empty when no lookup.xml was found. A path
        ' once found is kept and reused by later calls.
        Return _sMyobAECentralPath
    End Function
    ''' <summary>
    ''' Builds the connection string from lookup.xml: it resolves the central path if needed and
    ''' collects every String_Value attribute under /Params/ConnectionString. It then lets the user
    ''' pick when there are several entries, or takes the entry containing database=vpmser when
    ''' there is one. The chosen string is cached in _MyobAEConnectionString and returned; if
    ''' nothing matches, the field keeps whatever value it had.
    ''' </summary>
    Friend Function GetMYOBAEDataConnectionString() As String
        Dim oNode As XmlNode
        Dim sXMLConfig As String
        Dim sConnection As String = ""

        Dim oAEConnectionDialog As DatabaseConnectionDialog
        sConnection = ""
        sXMLConfig = ""
        Dim sTemp As String = ""

        Try
            ' A fresh list on every call stops repeated lookups from doubling the entries shown in
            ' the dialog.
            _ELLERAConnectionArray = New ArrayList

            ' start getting the config.
            ' if we find 32-bit on a 64-bit machine - we'll take that first...
            If _sMyobAECentralPath = "" Then
                GetMyobAECentralPath()
            End If

            ' load the lookup.xml file
            sXMLConfig = CheckDirectory(_sMyobAECentralPath) & _sMyobAECentralConfig

            ' With no central path the XML load is skipped entirely. A missing deploy folder
            ' therefore returns the current cached value, usually empty, without raising an error.
            If _sMyobAECentralPath <> "" Then
                _oXMLDocument = New XmlDocument
                _oXMLDocument.Load(sXMLConfig)

                _oXMLNodeList = _oXMLDocument.SelectNodes("/Params/ConnectionString")
                ' Each ConnectionString node must carry a String_Value attribute. For a node
                ' without one, GetNamedItem returns Nothing and the .Value access throws, which
                ' ends up reported as ERRPATHNOTFOUND.
                For Each oNode In _oXMLNodeList
                    sConnection = oNode.ChildNodes.Item(0).InnerText
                    _ELLERAConnectionArray.Add(oNode.Attributes.GetNamedItem("String_Value").Value)
                Next

                ' if more the one MYOBAE database connected to MYOB AE 
                ' then it will return a list of database to connect to
                If _ELLERAConnectionArray.Count > 1 Then
                    oAEConnectionDialog = New DatabaseConnectionDialog
                    oAEConnectionDialog.CONNECTIONARRAY = _ELLERAConnectionArray

                    If oAEConnectionDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' return chosen connection
                        For Each sItem In _ELLERAConnectionArray
                            sTemp = sItem
                            ' Matching is a case-sensitive String.Contains on the raw entry
                            ' against "data source=" plus the lower-cased choice, so picking SQL01
                            ' only matches an entry containing data source=sql01 written in lower
                            ' case. The loop does not stop at a match, so the last matching entry
                            ' wins; cancelling the dialog leaves the cached string unchanged.
                            If sTemp.Contains("data source=" & LCase(oAEConnectionDialog.SELECTEDCONNECTION)) Then
                                _MyobAEConnectionString = sTemp
                            End If
                        Next
                    End If

                Else
                    For Each sItem In _ELLERAConnectionArray
                        sTemp = sItem
                        ' Only this branch lower-cases the entry, so Database=VPMSER matches in
                        ' any case. An empty list, or entries naming another database, leave the
                        ' cached string as it was.
                        If LCase(sTemp).Contains("database=vpmser") Then
                            _MyobAEConnectionString = sTemp
                        End If
                    Next
                End If
                Console.WriteLine(_MyobAEConnectionString)
            End If
            ' there is a else means no connection (error occured during import or something)
        Catch ex As Exception
            _BPSERR = BPSERR.ERRPATHNOTFOUND
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            ' On failure the cached string is emptied, so the next MYOBAECONNECTIONSTRING read
            ' repeats the whole lookup.
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetMYOBAEDataConnectionString" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
        Return _MyobAEConnectionString
    End Function
    Friend WriteOnly Property PBFILESBACKUPSFOLDER() As String
        Set(ByVal value As String)
            _pbFilesBackupFolder = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this before PrepareLogFile overrides the default log directory, because
    ''' PrepareLogFile only fills the directory while it is empty.
    ''' </summary>
    Friend WriteOnly Property LOGFILEFOLDER() As String
        Set(ByVal value As String)
            _sLogFileDirectory = value
        End Set
    End Property
    Friend ReadOnly Property DEFAULTLOGFOLDER() As String
        Get
            Return _sDefaultLogFolder
        End Get
    End Property
    ''' <summary>
    ''' Count of the paths gathered by CollectAllFilesFromDirectory, which only appends, so the
    ''' count covers every path added since the list was created or last cleared.
    ''' </summary>
    Friend ReadOnly Property NUMBEROFPBFILES() As Integer
        Get
            Return _aPBFilesList.Count
        End Get
    End Property

    'default setting for other settings path and filename
    Friend Property DEFAULTSETTINGPATH As String
        Get
            Return _sOtherSettingsFullPath
        End Get
        Set(value As String)
            _sOtherSettingsFullPath = value
        End Set
    End Property
    Friend ReadOnly Property GetOtherSettingsFilename As String
        Get
            Return OTHERSETTINGSFILENAME
        End Get
    End Property

    'preparing logs
    Friend Sub PrepareLogFile(Optional inLogFolder As String = ELLERA_DMIMPORTLOGFOLDER)
        ' Chooses and creates the importer log for the given subfolder. The cached name is cleared
        ' so a new timestamped name is built, the directory is defaulted if unset, and the folder
        ' marker is stored for WriteLogFiles. The directory and an empty file are then created
        ' when missing; this must run before WriteLogFiles, or the log path resolves to nothing.
        Dim sLogFilePath As String = ""

        Try
            ' if log file is empty or not specified then change the path the
            If _sLogFileName <> "" Then
                ' Emptying the cached name makes GetLogFile build a new AEintegration_ or
                ' SPintegrations_ name stamped with the current second, so each preparation begins
                ' its own file.
                _sLogFileName = ""
            End If

            ' The directory is set only once. A first call with DM_Imports fixes the folder at
            ' ...\logFiles\DM_Imports, and a later call with SP_Imports still writes there, only
            ' with the SPintegrations prefix.
            If _sLogFileDirectory = "" Then
                _sLogFileDirectory = CheckDirectory(_sDefaultLogFolder) & inLogFolder
            End If
            _sLogFileType = inLogFolder

            ' Only the two import folder names produce a path. Any other value leaves sLogFilePath
            ' empty, so File.Create throws and the message box below reports it.
            If inLogFolder = ELLERA_DMIMPORTLOGFOLDER Then
                sLogFilePath = CheckDirectory(_sLogFileDirectory) & GetLogFile("AEintegration")

            ElseIf inLogFolder = ELLERA_SHAREPOINTLOGFOLDER Then
                sLogFilePath = CheckDirectory(_sLogFileDirectory) & GetLogFile("SPintegrations")
            End If

            If Not Directory.Exists(_sLogFileDirectory) Then
                Directory.CreateDirectory(_sLogFileDirectory)
            End If

            If Not System.IO.File.Exists(sLogFilePath) Then
                ' File.Create returns an open FileStream; closing it at once frees the file so
                ' WriteReport can reopen it for appending.
                System.IO.File.Create(sLogFilePath).Close()
            End If

        Catch ex As Exception
            ' A message box is shown before the rethrow, so the call waits until the user
            ' dismisses it.
            MsgBox("PrepareLogFile - error: " & ex.Message)
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Creates the validation log file in the folder passed in, and defaults the validator
    ''' directory only while it is empty. WriteLogFiles and WriteErrorLog with VALIDATOR write to
    ''' _sValidatorLofFileDirectory rather than to inLogFilePath, so the two refer to the same file
    ''' only when the caller passes that same folder.
    ''' </summary>
    Friend Sub PrepareLogFiles(inLogFilePath As String)
        Dim sValidationLogFilePath As String = ""

        ' The name is computed before the Try, so a Nothing path throws from CheckDirectory
        ' without showing the message box.
        sValidationLogFilePath = CheckDirectory(inLogFilePath) & GetValidationLogFile()

        Try
            ' if log file is empty or not specified then change the path the
            If _sValidatorLofFileDirectory = "" Then
                _sValidatorLofFileDirectory = CheckDirectory(_sDefaultLogFolder) & ELLERA_DMVALIDATION
            End If

            ' The folder passed in is created if it is missing, before the empty validation file
            ' is created inside it.
            If Not Directory.Exists(inLogFilePath) Then
                Directory.CreateDirectory(inLogFilePath)
            End If

            If Not System.IO.File.Exists(sValidationLogFilePath) Then
                System.IO.File.Create(sValidationLogFilePath).Close()
            End If

        Catch ex As Exception
            MsgBox("PrepareLogFiles - error: " & ex.Message)
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Resolves the target file from the log type and, for the importer log, from the folder marker
    ''' that PrepareLogFile stored, then appends one line through WriteReport. When no marker is set
    ''' the path is empty, WriteReport's writer fails, and the message goes only to the console.
    ''' </summary>
    Friend Sub WriteLogFiles(ByVal inText As String, Optional inErrorType As ERRORTYPE = ERRORTYPE.LOG,
                             Optional inLogFileType As LOGFILETYPES = LOGFILETYPES.IMPORTER)
        ' Write to log file (General log report - could be debug, warning or information based)
        Dim sLogFileName As String = ""
        Select Case inLogFileType
            Case LOGFILETYPES.IMPORTER
                If _sLogFileType = ELLERA_DMIMPORTLOGFOLDER Then
                    sLogFileName = CheckDirectory(_sLogFileDirectory) & GetLogFile("AEintegration")
                ElseIf _sLogFileType = ELLERA_SHAREPOINTLOGFOLDER Then
                    sLogFileName = CheckDirectory(_sLogFileDirectory) & GetLogFile("SPintegrations")
                End If
            Case LOGFILETYPES.VALIDATOR
                ' Validator messages go to the cached validation name in the validator directory,
                ' whatever _sLogFileType holds.
                sLogFileName = CheckDirectory(_sValidatorLofFileDirectory) & GetValidationLogFile()
        End Select
        Try
            WriteReport(inMessage:=inText, inFullLogName:=sLogFileName, inErrorType:=inErrorType)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same routing as WriteLogFiles, except that the importer branch always asks
    ''' GetLogFile for the AEintegration name. Because GetLogFile returns the cached name once set,
    ''' error lines still land in the SPintegrations file after PrepareLogFile has prepared one.
    ''' </summary>
    Friend Sub WriteErrorLog(ByVal inText As String, Optional inErrorType As ERRORTYPE = ERRORTYPE.LOG,
                             Optional inLogFileType As LOGFILETYPES = LOGFILETYPES.IMPORTER)
        ' Write to error log (General log report - could be debug, warning or information based)
        Dim sLogFileName As String = ""

        Select Case inLogFileType
            Case LOGFILETYPES.IMPORTER
                sLogFileName = CheckDirectory(_sLogFileDirectory) & GetLogFile("AEintegration")

            Case LOGFILETYPES.VALIDATOR
                sLogFileName = CheckDirectory(_sValidatorLofFileDirectory) & GetValidationLogFile()
        End Select
        Try
            WriteReport(inMessage:=inText, inFullLogName:=sLogFileName, inErrorType:=inErrorType)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Marks the importer log read-only and opens it in Notepad. After this, WriteReport cannot
    ''' open the file for appending, so later log lines reach only the console; the path comes from
    ''' the cached name, so it is the file that PrepareLogFile prepared.
    ''' </summary>
    Friend Sub LockedLogFileAndShow()
        Dim sLogFileName As String

        sLogFileName = CheckDirectory(_sLogFileDirectory) & GetLogFile("AEintegration")
        Try
            System.IO.File.SetAttributes(sLogFileName, FileAttributes.ReadOnly)
            Process.Start("notepad.exe", sLogFileName)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Validation-log counterpart: the file is made read-only and shown, which likewise stops
    ''' further appends to it.
    ''' </summary>
    Friend Sub LockedLogFileValidationAndShow()
        Dim sLogFileName As String

        sLogFileName = CheckDirectory(_sValidatorLofFileDirectory) & GetValidationLogFile()
        Try
            System.IO.File.SetAttributes(sLogFileName, FileAttributes.ReadOnly)
            Process.Start("notepad.exe", sLogFileName)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ' Dedicated Sub for document link
    Friend Sub AddLinkToNewDocument(ByVal inExtraValueId As Integer, ByVal inDocumentId As Integer)
        Dim oSQLCommand As New SqlCommand

        Try
            If _BPSSQLConnection.State = ConnectionState.Open Then
                oSQLCommand.Connection = _BPSSQLConnection
                oSQLCommand.Transaction = _BPSSQLTransactions
                oSQLCommand.CommandType = CommandType.StoredProcedure
                oSQLCommand.CommandText = "DM_pLinkExtraValueToDoc"
                oSQLCommand.Parameters.Clear()
                oSQLCommand.Parameters.AddWithValue("@extraValueId", inExtraValueId)
                oSQLCommand.Parameters.AddWithValue("@documentId", inDocumentId)

                oSQLCommand.ExecuteNonQuery()
            Else
                _BPSERR = BPSERR.ERRNOCONNECTION
                _BPSERRSTRING = "No connection to use for Importing Document"
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            ' The command is disposed, but the shared connection and transaction are left open for
            ' the next import write.
            oSQLCommand.Dispose()
            If _BPSERR <> BPSERR.ERROK Then
                _BPSSQLTRANSACTIONERROR = BPSERR.ERRROLLBACKTRANSACTION
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: AddLinkToNewDocument" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Opens the file for appending, writes one tab-separated line and closes it again, so no
    ''' handle stays open between calls. A log line is ^^Log, a tab, the time as dd MMM yyyy hh mm
    ''' ss tt, a tab, then a colon and the message. Any failure, such as an empty or read-only path,
    ''' is written to the console and swallowed, so logging never interrupts the import.
    ''' </summary>
    Private Sub WriteReport(ByVal inMessage As String, ByVal inFullLogName As String, ByVal inErrorType As ERRORTYPE)
        Dim oStreamWriter As StreamWriter
        Try
            oStreamWriter = New StreamWriter(inFullLogName, True)
            If Not oStreamWriter Is Nothing Then
                If inErrorType = ERRORTYPE.LOG Then
                    oStreamWriter.WriteLine("^^Log" & vbTab & Now.ToString("dd MMM yyyy hh mm ss tt") & vbTab & ": " &
                                            inMessage)
                ElseIf inErrorType = ERRORTYPE.ERRORS Then
                    oStreamWriter.WriteLine(Now.ToString("##Error" & vbTab & "dd MMM yyyy hh mm ss tt") & vbTab & ": " &
                                            inMessage)
                ElseIf inErrorType = ERRORTYPE.INFORMATION Then
                    oStreamWriter.WriteLine("**Info" & vbTab & Now.ToString("dd MMM yyyy hh mm ss tt") & vbTab & ": " &
                                            inMessage)
                End If
            End If
            oStreamWriter.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the name once and caches it, so the argument only matters when the cache is empty. If
    ''' SPintegrations was requested first, a later call asking for AEintegration still returns the
    ''' SPintegrations_&lt;user&gt;_&lt;time&gt;.txt name. The stamp uses 12-hour hh with no AM/PM
    ''' marker.
    ''' </summary>
    Private Function GetLogFile(Optional inIntergrationType As String = "AEintegration") As String
        If _sLogFileName = "" Then
            _sLogFileName = inIntergrationType & "_" & Environment.UserName() & "_" & DateAndTime.Now.ToString("dd MMM yyyy hh mm ss") & ".txt"
        End If
        Return _sLogFileName
    End Function
    ''' <summary>
    ''' Built as &lt;user&gt;_&lt;time&gt;_DM_Validation.txt on first use and then reused.
    ''' </summary>
    Private Function GetValidationLogFile() As String
        If _sValidationLogFilename = "" Then
            _sValidationLogFilename = Environment.UserName() & "_" & DateAndTime.Now.ToString("dd MMM yyyy hh mm ss") & "_DM_Validation" & ".txt"
        End If
        Return _sValidationLogFilename
    End Function
    Private Function GetErrorLogFile() As String
        If _sErrorLogFileName = "" Then
            _sErrorLogFileName = "AEintegration" & "_" & Environment.UserName() & "_" & DateAndTime.Now.ToString("dd MMM yyyy hh mm ss") & "_ErrorLog" & ".txt"
        End If
        Return _sErrorLogFileName
    End Function


    ''' <summary>
    ''' Opens and closes a connection to prove that the string works. A non-empty argument first
    ''' replaces the cached string, so a successful test also selects that string for later calls. A
    ''' failed open is logged and rethrown after the Finally empties the cached string, so the
    ''' caller gets an exception rather than False.
    ''' </summary>
    Friend Function TestConnection(Optional ByVal sInConnectionString As String = "") As Boolean
        Dim oConnection As SqlConnection = Nothing
        TestConnection = False

        Try
            If sInConnectionString <> "" Then
                _MyobAEConnectionString = sInConnectionString
            End If

            oConnection = New SqlConnection(_MyobAEConnectionString)
            oConnection.Open()
            If oConnection.State = ConnectionState.Open Then
                TestConnection = True
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRNOCONNECTION
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            ' The Finally closes the probe connection whether or not it opened.
            If oConnection IsNot Nothing Then oConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: TestConnection" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
    End Function

    ' DM Part
    Friend Function OpenConnectionForImport() As Boolean
        ' Uses the cached field directly rather than the MYOBAECONNECTIONSTRING property, so the
        ' connection string must already be resolved. An empty string makes Open throw, and the
        ' failure is logged as ERRNOCONNECTION.
        _BPSSQLConnection = New SqlConnection(_MyobAEConnectionString)
        OpenConnectionForImport = False
        Try
            _BPSSQLConnection.Open()
            ' SQL must be started as transaction 
            If _BPSSQLConnection.State = ConnectionState.Open Then
                WriteLogFiles("Connections open ")
                ' The transaction is named so that CloseAndCommitConnectionForImport can roll back
                ' by the same name; the writes made through the shared connection all sit inside
                ' it.
                _BPSSQLTransactions = _BPSSQLConnection.BeginTransaction("JalvoNixImport")
                OpenConnectionForImport = True
                ' Starting from ERROK means the transaction commits unless a writer sets the flag
                ' to ERRTRANSACTION.
                _BPSSQLTRANSACTIONERROR = BPSERR.ERROK
                WriteLogFiles("Begin Transaction ")
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRNOCONNECTION
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            ' On failure the half-opened connection is closed here, so no transaction exists and
            ' the shared writers find the connection closed.
            If _BPSERR <> BPSERR.ERROK Then
                _BPSSQLConnection.Close()
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: OpenConnectionForImport" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Ends the import transaction according to _BPSSQLTRANSACTIONERROR: ERROK commits,
    ''' ERRTRANSACTION rolls back the named transaction, and any other value does neither. In each
    ''' of these cases the connection is then closed. When the connection is already closed nothing
    ''' is done, and True is still returned.
    ''' </summary>
    Friend Function CloseAndCommitConnectionForImport() As Boolean
        CloseAndCommitConnectionForImport = False
        Try
            ' SQL must be commited to save the change
            If _BPSSQLConnection.State = ConnectionState.Open Then
                If _BPSSQLTRANSACTIONERROR = BPSERR.ERROK Then
                    _BPSSQLTransactions.Commit()
                    WriteLogFiles("All transactions commited ")
                ElseIf _BPSSQLTRANSACTIONERROR = BPSERR.ERRTRANSACTION Then
                    Try
                        ' A rollback failure is rethrown as ERRROLLBACKTRANSACTION. The outer
                        ' catch then replaces that code with ERRTRANSACTION before the Finally
                        ' logs it.
                        _BPSSQLTransactions.Rollback("JalvoNixImport")
                        WriteLogFiles("All transactions rolled back ")
                    Catch ex As Exception
                        _BPSERR = BPSERR.ERRROLLBACKTRANSACTION
                        _BPSERRSTRING = ex.Message
                        Throw ex
                    End Try
                End If
                WriteLogFiles("End Transaction ")
                _BPSSQLConnection.Close()
                WriteLogFiles("Connections closed ")
            End If
            CloseAndCommitConnectionForImport = True
        Catch ex As Exception
            _BPSERR = BPSERR.ERRTRANSACTION
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            ' Only transaction failures are logged and reset here; any other code left in _BPSERR
            ' stays in place.
            If _BPSERR = BPSERR.ERRROLLBACKTRANSACTION Or _BPSERR = BPSERR.ERRTRANSACTION Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: CloseAndCommitConnectionForImport" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
    End Function


    'methods to check tasks permission
    Friend Function GetEmpId(ByVal inUsername As String, ByVal inPwd As String) As Integer
        Dim iEmpId As Integer = 0
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            'Find EmployeeID based on username
            oSQLCommand.CommandType = CommandType.StoredProcedure
            oSQLCommand.CommandText = "CTI_Login"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@UserID", inUsername)
            oSQLCommand.Parameters.AddWithValue("@Password", inPwd)
            oSQLDataReader = oSQLCommand.ExecuteReader

            If oSQLDataReader.Read Then
                iEmpId = CType(oSQLDataReader("EmployeeId"), Integer)
            End If

            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetEmpId" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return iEmpId
    End Function
    ''' <summary>
    ''' Grants a task when any of the employee's groups holds that task's permission for the product
    ''' whose name, upper-cased with spaces removed, is DOCUMENTMANAGER. Group ids are read first,
    ''' then each group is queried in turn, and the loop stops at the first grant; an employee with
    ''' no groups gets False. Inner failures are logged and rethrown, and the outer handler logs
    ''' them again.
    ''' </summary>
    Friend Function CheckTaskPermission(ByVal inTaskName As String, ByVal inEmpId As Integer) As Boolean
        Dim iPermission As Integer = 0
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim aGroupIdArrayList As New ArrayList
        Dim sGroupId As String = ""

        Try
            ' check if user is admin or group user
            WriteLogFiles("Checking user permission... please wait")
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection

            WriteLogFiles("Locating user group permission... ")
            Try
                'Find GroupID based on EmployeeID
                oSQLCommand.CommandType = CommandType.Text
                oSQLCommand.CommandText = "SELECT GroupID FROM [VPMSER].[dbo].EmployeeGroups " &
                                          "WHERE [VPMSER].[dbo].Employeegroups.EmployeeID=@empid"
                oSQLCommand.Parameters.Clear()
                oSQLCommand.Parameters.AddWithValue("@empId", inEmpId)
                oSQLDataReader = oSQLCommand.ExecuteReader

                While oSQLDataReader.Read
                    aGroupIdArrayList.Add(oSQLDataReader(0))
                End While
                oSQLDataReader.Close()
            Catch oSQLException As Exception
                WriteErrorLog("Exception thrown at: CheckTaskPermission - GETUSERGROUPS" & vbCrLf &
                              " - Message: " & oSQLException.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                Throw oSQLException
            End Try

            If aGroupIdArrayList.Count > 1 Then
                WriteLogFiles("User belong to more then one group permission... ")
            End If

            WriteLogFiles("Checking user permission to IMPORT DOCUMENT... please wait")
            ' Checking user permission to IMPORT DOCUMENT
            For Each sGroupId In aGroupIdArrayList
                WriteLogFiles("Checking user permission on groupid " & sGroupId & "... please wait")
                Try
                    oSQLCommand.CommandType = CommandType.Text
                    oSQLCommand.CommandText = "SELECT [VPMSER].[dbo].[TaskPermissions].[Permission], " &
                                              "[VPMSER].[dbo].[Tasks].[Task], [VPMSER].[dbo].[Tasks].[TaskGroupID], " &
                                              "[VPMSER].[dbo].[Tasks].[ProductId], " &
                                              "[VPMSER].[dbo].[Product].[ProductName] " &
                                              "FROM [VPMSER].[dbo].[TaskPermissions] " &
                                              "INNER JOIN [VPMSER].dbo.[Tasks] " &
                                              "ON [VPMSER].[dbo].[TaskPermissions].TaskID = [VPMSER].[dbo].[Tasks].TaskID " &
                                              "INNER JOIN [VPMSER].[dbo].[Product] ON [VPMSER].[dbo].[Tasks].ProductId = [VPMSER].[dbo].[Product].ProductId " &
                                              "WHERE [VPMSER].[dbo].[TaskPermissions].[GroupID]=@groupid " &
                                              "AND [VPMSER].[dbo].[TaskPermissions].[TaskID] = " &
                                              "( SELECT [TaskID] FROM [VPMSER].[dbo].[Tasks] WHERE Task=@taskname) " &
                                              "AND UPPER(REPLACE([VPMSER].[dbo].[Product].[ProductName],' ','')) = UPPER(REPLACE('document manager',' ',''))"
                    oSQLCommand.Parameters.Clear()
                    oSQLCommand.Parameters.AddWithValue("@taskName", inTaskName)
                    oSQLCommand.Parameters.AddWithValue("@groupid", sGroupId)

                    oSQLDataReader = oSQLCommand.ExecuteReader

                    ' The permission column can come back as 1 or as a Boolean. A bit column reads
                    ' as True, whose text is "True" rather than "1", so the second test catches
                    ' it. Any other value, or a group with no matching row, leaves the result at
                    ' 0, and the next group is tried.
                    If oSQLDataReader.Read Then
                        If oSQLDataReader(0).ToString = "1" Then
                            iPermission = 1
                        ElseIf oSQLDataReader(0) = True Then
                            iPermission = 1
                        Else
                            iPermission = 0
                        End If
                    End If
                    oSQLDataReader.Close()

                    If iPermission > 0 Then
                        WriteLogFiles("Checking user permission on groupid " & sGroupId & "... access granted")
                        Exit For
                    Else
                        WriteLogFiles("Checking user permission on groupid " & sGroupId & "... access denied")
                    End If

                Catch oSQLException As Exception
                    WriteErrorLog("Exception thrown at: CheckTaskPermission - GETUSERPERMISSION" & vbCrLf &
                                  " - Message: " & oSQLException.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                    Throw oSQLException
                End Try
            Next

        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: CheckTaskPermission" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        If iPermission > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Runs SELECT 1 against DM_Document with the title lower-cased on the server side only, so the
    ''' caller must pass the title already in lower case to get a match. A found row converts 1 to
    ''' True, and no row leaves False.
    ''' </summary>
    Friend Function CheckIfFilenameExists(inFilenameTitle As String) As Boolean
        Dim bFound As Boolean = False
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT 1 FROM DM_Document WHERE LOWER(Title)=@Title"

            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@Title", inFilenameTitle)
            oSQLDataReader = oSQLCommand.ExecuteReader

            If oSQLDataReader.Read Then
                bFound = CType(oSQLDataReader(0), Boolean)
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: CheckIfFilenameExists" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return bFound
    End Function
    ' Getting document by filename title
    Friend Function GetFileFromFilename(inFilenameTitle As String) As Boolean
        Dim bFound As Boolean = False
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT 1 FROM DM_Document WHERE LOWER(Title)=@Title"

            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@Title", inFilenameTitle)
            oSQLDataReader = oSQLCommand.ExecuteReader

            If oSQLDataReader.Read Then
                bFound = CType(oSQLDataReader(0), Boolean)
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: CheckIfFilenameExists" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return bFound
    End Function
    ' Getting information table
    Friend Function GetDMConfigurationValue(ByVal inKeyName As String) As String
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim sKeyValue As String = ""
        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.StoredProcedure
            oSQLCommand.CommandText = "DM_pGetDMConfigurationValue"

            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@keyName", inKeyName)
            oSQLDataReader = oSQLCommand.ExecuteReader

            If oSQLDataReader.Read Then
                sKeyValue = oSQLDataReader("KeyValue").ToString
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetDMConfigurationValue" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sKeyValue
    End Function
    ''' <summary>
    ''' Writes a configuration key through DM_pSetDMConfigurationValue inside the import
    ''' transaction, so the change is kept only if the transaction commits. It returns True once the
    ''' procedure runs, and False when the shared connection is closed.
    ''' </summary>
    Friend Function SetDMConfigurationValue(ByVal inAddNewKey As Integer, ByVal inKeyName As String,
                                            ByVal inKeyValue As String, ByVal inkeyComment As String,
                                            ByVal inKeyHidden As String) As Boolean
        Dim oSQLCommand As New SqlCommand

        SetDMConfigurationValue = False
        Try
            If _BPSSQLConnection.State = ConnectionState.Open Then
                oSQLCommand.Connection = _BPSSQLConnection
                oSQLCommand.Transaction = _BPSSQLTransactions
                oSQLCommand.CommandType = CommandType.StoredProcedure
                oSQLCommand.CommandText = "DM_pSetDMConfigurationValue"
                oSQLCommand.Parameters.Clear()
                oSQLCommand.Parameters.AddWithValue("@bAddNewKey", inAddNewKey)
                oSQLCommand.Parameters.AddWithValue("@keyName", inKeyName)
                oSQLCommand.Parameters.AddWithValue("@keyValue", inKeyValue)
                oSQLCommand.Parameters.AddWithValue("@keyComment", inkeyComment)
                oSQLCommand.Parameters.AddWithValue("@keyHidden", inKeyHidden)
                oSQLCommand.ExecuteNonQuery()

                SetDMConfigurationValue = True
            Else
                _BPSERR = BPSERR.ERRNOCONNECTION
                _BPSERRSTRING = "No connection to use for Importing Document"
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            If _BPSERR <> BPSERR.ERROK Then

                _BPSSQLTRANSACTIONERROR = BPSERR.ERRROLLBACKTRANSACTION
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: SetDMConfigurationValue" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reads KeyValue from the Configuration table directly. Unlike GetDMConfigurationValue, a
    ''' missing key returns Nothing rather than an empty string, so callers must test for Nothing.
    ''' </summary>
    Friend Function GetFileStoreValue(ByVal inKeyName As String) As String
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim sKeyValue As String = Nothing

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT KeyValue FROM Configuration WHERE KeyName=@KeyName"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@KeyName", inKeyName)
            oSQLDataReader = oSQLCommand.ExecuteReader

            If oSQLDataReader.Read Then
                sKeyValue = oSQLDataReader("KeyValue").ToString
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetFileStoreValue" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sKeyValue
    End Function

    ' Getting unique filename for document
    Friend Function GetUniqeFilename() As String
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim sFilename As String = Nothing

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT NEWID()"
            oSQLCommand.Parameters.Clear()

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                sFilename = oSQLDataReader(0).ToString
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetUniqeFilename" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sFilename
    End Function

    ''' <summary>
    ''' Resolves a Field\Value pair to an ExtraValueID for a filing cabinet, returning an empty
    ''' string when none is found. It first looks for a cabinet extra field whose default value
    ''' equals the value; failing that, it finds the field by name, ignoring spaces and case, and
    ''' searches ExtraValue for that field and value. For Region\North, the first pass compares
    ''' North with each DefaultValueStr, and the second looks for a field named Region.
    ''' </summary>
    Friend Function GetExtraValueId(ByVal inExtraValue As String, ByVal inFilingCabinetID As Integer) As String
        Dim sExtraValueId As String = ""
        Dim sExtraFieldId As String = ""
        Dim sExtraValueStr As String
        Dim sInputFieldName As String
        Dim sFieldName As String
        Dim sMessage As String
        Dim sRowValueStr As String
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        ' The input must contain a backslash. Without one, index 1 does not exist, and the
        ' exception is raised before the Try, so it is not logged here. Only the first two parts
        ' are used, so Region\North\X still looks up North.
        sInputFieldName = inExtraValue.Split("\"c)(0)
        sExtraValueStr = inExtraValue.Split("\"c)(1)
        sFieldName = ""

        Try
            ' first find the extravalueid
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            ' Check if the filing cabinet id is valid in case something has change during the import process 
            oSQLCommand.CommandType = CommandType.StoredProcedure
            oSQLCommand.CommandText = "DM_pGetFilingCabinetExtraFields"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@FilingCabinetID", inFilingCabinetID)
            oSQLDataReader = oSQLCommand.ExecuteReader

            While oSQLDataReader.Read()
                sRowValueStr = oSQLDataReader("DefaultValueStr").ToString
                ' The loop keeps reading after a match, so when several fields share the default
                ' value, the last one returned wins.
                If sRowValueStr = sExtraValueStr Then
                    sExtraValueId = oSQLDataReader("DefaultValueId").ToString
                End If
            End While
            oSQLDataReader.Close()
            ' Did not find any match on extra value store into default, trying other extra fields not equals to extravalue
            If sExtraValueId = "" Then
                oSQLCommand.CommandType = CommandType.StoredProcedure
                oSQLCommand.CommandText = "DM_pGetFilingCabinetExtraFields"
                oSQLCommand.Parameters.Clear()
                oSQLCommand.Parameters.AddWithValue("@FilingCabinetID", inFilingCabinetID)
                oSQLDataReader = oSQLCommand.ExecuteReader

                While oSQLDataReader.Read()
                    sFieldName = oSQLDataReader("FieldName").ToString
                    ' ignore spaces
                    If LCase(Replace(sFieldName, " ", "")) = LCase(Replace(sInputFieldName, " ", "")) Then
                        sExtraFieldId = oSQLDataReader("ExtraFieldID").ToString
                        Exit While
                    End If
                End While
                oSQLDataReader.Close()
                ' When ExtraFieldName has been assigned
                If sExtraFieldId <> "" Then
                    oSQLCommand.CommandType = CommandType.Text
                    oSQLCommand.CommandText = "SELECT ExtraValueID, [Value] as ExtraValue FROM ExtraValue " &
                                              "WHERE ExtraFieldId=@ExtraFieldID AND [Value]=@ExtraValueStr"
                    oSQLCommand.Parameters.Clear()
                    oSQLCommand.Parameters.AddWithValue("@ExtraFieldID", sExtraFieldId)
                    oSQLCommand.Parameters.AddWithValue("@ExtraValueStr", sExtraValueStr)
                    oSQLDataReader = oSQLCommand.ExecuteReader

                    While oSQLDataReader.Read()
                        sRowValueStr = oSQLDataReader("ExtraValue").ToString
                        If sRowValueStr = sExtraValueStr Then
                            sExtraValueId = oSQLDataReader("ExtraValueID").ToString
                            Exit While
                        End If
                    End While
                    oSQLDataReader.Close()
                End If
            End If
            If sExtraValueId <> "" Then
                sMessage = "Extra field processed: " & sInputFieldName & " with value:" & sExtraValueStr & ", found the ExtraValueId:" & sExtraValueId
                WriteLogFiles(inText:=sMessage)
            Else
                sMessage = "Extra field processed: " & sInputFieldName & " with value:" & sExtraValueStr & ", ExtraValueId Not Found"
                WriteLogFiles(inText:=sMessage)
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                sMessage = "Exception thrown at: GetExtraValueId" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf
                WriteErrorLog(inText:=sMessage, inErrorType:=ERRORTYPE.ERRORS, inLogFileType:=LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
        Return sExtraValueId
    End Function

    ' Getting client id by client code
    Friend Function GetClientId(ByVal inClientCode As String) As String
        Dim sClientId As String = ""
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT ClientID FROM ExtraValue WHERE ClientCode=@inClientCode"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@inClientCode", inClientCode)

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                sClientId = oSQLDataReader("ClientID").ToString
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetClientId" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sClientId
    End Function

    ' Getting filing cabinet ID
    Friend Function GetFilingCabinetIDByName(ByVal inFilingCabinetName As String) As Integer
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim iFilingCabinetID As Integer

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT FilingCabinetId FROM DM_FilingCabinet WHERE [Name]=@FilingCabinetName"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@FilingCabinetName", inFilingCabinetName)

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                iFilingCabinetID = CType(oSQLDataReader("FilingCabinetId"), Integer)
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetFilingCabinetIDByName" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return iFilingCabinetID
    End Function
    ' Getting Assignment (not used)
    Friend Function GetAssignmentId(ByVal inClientCode As String, ByVal inContactId As String) As Integer
        Dim iAssignmentId As Integer
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.StoredProcedure
            oSQLCommand.CommandText = "CTI_GetAssignmentsByID"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@ContactID", inContactId)
            oSQLCommand.Parameters.AddWithValue("@ClientCode", inClientCode)
            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                iAssignmentId = CType(oSQLDataReader("AssignmentID").ToString, Integer)
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetAssignmentId" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return iAssignmentId
    End Function
    ''' <summary>
    ''' Both sides lose their spaces and are lower-cased, so Tax Return, taxreturn and Tax  Return
    ''' all match a description of Tax Return; no match gives 0.
    ''' </summary>
    Friend Function GetAssignmentTypeIdByName(ByVal inAssignmentName As String) As Integer
        Dim iAssignmentTypeId As Integer
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT AssignmentTypeID FROM AssignmentType WHERE " &
                    "LOWER(REPLACE(AssignmentType.AssignmentDescription,' ',''))=LOWER(@AssignmentName)"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@AssignmentName", inAssignmentName.Replace(" ", ""))
            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                iAssignmentTypeId = CType(oSQLDataReader("AssignmentTypeID").ToString, Integer)
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetAssignmentTypeIdByName" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return iAssignmentTypeId
    End Function
    Friend Function AddNewDocument(ByVal inTitle As String, ByVal inFilingCabinet As Integer, ByVal inContactId As Integer,
                                   ByVal inAssignmentId As Integer, ByVal inDocumentTypeId As Integer,
                                   ByVal inCreatedById As Integer, ByVal inDateCreated As Date, ByVal inAuthorId As Integer,
                                   ByVal inFilename As String, ByVal inSubPath As String, ByVal inHaveCustomDocSecurity As Integer,
                                   ByVal inIsSourceOutbound As Integer, ByVal inSendViaPost As Integer, ByVal inIsApprovalRequired As Integer,
                                   ByVal inStandardId As Integer, ByVal inDocumentStatusId As Integer) As Integer
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim iDocumentId As Integer

        Try
            ' A closed shared connection records ERRNOCONNECTION without throwing; the Finally
            ' then logs it and 0 is returned.
            If _BPSSQLConnection.State = ConnectionState.Open Then
                oSQLCommand.Connection = _BPSSQLConnection
                oSQLCommand.Transaction = _BPSSQLTransactions
                oSQLCommand.CommandType = CommandType.StoredProcedure
                oSQLCommand.CommandText = "DM_pAddNewDocument"
                oSQLCommand.Parameters.Clear()
                oSQLCommand.Parameters.AddWithValue("@Title", inTitle)
                oSQLCommand.Parameters.AddWithValue("@FilingCabinetId", inFilingCabinet)
                oSQLCommand.Parameters.AddWithValue("@ContactId", inContactId)
                ' An assignment id of 0 means none and is sent as NULL.
                If inAssignmentId <> 0 Then
                    oSQLCommand.Parameters.AddWithValue("@AssignmentId", inAssignmentId)
                Else
                    oSQLCommand.Parameters.AddWithValue("@AssignmentId", DBNull.Value)
                End If
                oSQLCommand.Parameters.AddWithValue("@DocumetTypeId", inDocumentTypeId)
                oSQLCommand.Parameters.AddWithValue("@CreateById", inCreatedById)
                oSQLCommand.Parameters.AddWithValue("@DateCreated", inDateCreated)
                oSQLCommand.Parameters.AddWithValue("@AuthorID", inAuthorId)
                oSQLCommand.Parameters.AddWithValue("@FileName", inFilename)
                oSQLCommand.Parameters.AddWithValue("@SubPath", inSubPath)
                oSQLCommand.Parameters.AddWithValue("@HaveCustomDocSecurity", inHaveCustomDocSecurity)
                oSQLCommand.Parameters.AddWithValue("@IsSourceOutbound", inIsSourceOutbound)
                oSQLCommand.Parameters.AddWithValue("@SendViaPost", inSendViaPost)
                oSQLCommand.Parameters.AddWithValue("@IsApprovalRequired", inIsApprovalRequired)
                Dim paramDoc As New SqlParameter("@DocumentID", SqlDbType.Int)
                paramDoc.Direction = ParameterDirection.Output
                oSQLCommand.Parameters.Add(paramDoc)

                ' A standard id of 0 is likewise sent as NULL.
                If inStandardId <> 0 Then
                    oSQLCommand.Parameters.AddWithValue("@StandardId", inStandardId)
                Else
                    oSQLCommand.Parameters.AddWithValue("@StandardId", DBNull.Value)
                End If
                oSQLCommand.Parameters.AddWithValue("@DocuemntStatusId", inDocumentStatusId)

                oSQLDataReader = oSQLCommand.ExecuteReader
                ' output parameters are only filled once the reader is closed
                oSQLDataReader.Close()
                If Not IsDBNull(paramDoc.Value) Then
                    iDocumentId = Convert.ToInt32(paramDoc.Value)
                End If
            Else
                _BPSERR = BPSERR.ERRNOCONNECTION
                _BPSERRSTRING = "No connection to use for Importing Document"
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            If _BPSERR <> BPSERR.ERROK Then
                _BPSSQLTRANSACTIONERROR = BPSERR.ERRROLLBACKTRANSACTION
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: AddNewDocument" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return iDocumentId
    End Function

    ' Moving file from Import-Folder to Export-Folder
    Friend Function MoveFileToFileStore(ByVal inSource As String, ByVal inDestination As String, ByVal inDestFilename As String) As Boolean
        Dim sFileStoreMode As String = UCase(_DM_FILESTORE_MODE)
        Dim bResult As Boolean
        Dim oFileInfo As FileInfo

        Try
            oFileInfo = New FileInfo(inSource)
            WriteLogFiles("Importing file " & inSource & " to file store")
            ' check if file still exist
            If System.IO.File.Exists(inSource) Then
                Select Case sFileStoreMode
                    '' when filestore mode filesystem
                    Case FILESTOREMODE.FILESYSTEM.ToString
                        WriteErrorLog("There is problem importing file to " & FILESTOREMODE.FILESYSTEM.ToString &
                                          " FileStore - THIS MODULE IS CURRENTLY NOT SUPPORTED")
                        Throw New Exception("There is problem importing file to " & FILESTOREMODE.FILESYSTEM.ToString &
                                            " FileStore - THIS MODULE IS CURRENTLY NOT SUPPORTED")
                        ''  when in filestore mode fsserver  
                    Case FILESTOREMODE.FSSERVER.ToString
                        Try
                            'Connect to fileserver and copy file to file store
                            'to connect filestoreclient
                            _DM_FILESTORE_CLIENT = _oMYOBKMFILESTORE.CreateInstance("MYOB.KM.Lib.FileStore.FileStoreServer.FileStoreClient")
                            'set file store server
                            _DM_FILESTORE_CLIENT.SetFileStoreServer(_DM_FILESTORE_SERVER, _DM_FILESTORE_PORT, _DM_MAXIMUMTRY)
                            'check if filestore folder exist
                            If _DM_FILESTORE_CLIENT.IsValidFileStore(_DM_FILESTORE) = True Then
                                bResult = _DM_FILESTORE_CLIENT.CopyFileToFileStore(inSource, _DM_FILESTORE, inDestination, inDestFilename)
                            End If
                            'finish import to filestore then return and add  audittrail to database
                            If bResult = True Then
                                WriteLogFiles("File sucessfully imported to " & FILESTOREMODE.FSSERVER.ToString & " FileStore")
                            Else
                                Throw New Exception("There is problem importing file to " & FILESTOREMODE.FSSERVER.ToString & " FileStore - Import to File Store was not successful")
                            End If
                        Catch Exc As Exception
                            bResult = False
                            WriteErrorLog("There is problem importing file to " & FILESTOREMODE.FSSERVER.ToString & " FileStore", ERRORTYPE.ERRORS)
                            Throw Exc
                        End Try

                        ' when in filestore mode localfilestore
                    Case FILESTOREMODE.LOCALFILESTORE.ToString
                        Try
                            'Connect to localfilestore and copy file to file store
                            'to connect filestoreclient
                            _DM_FILESTORE_LOCALFILESTORE = _oMYOBKMFILESTORE.CreateInstance("MYOB.KM.Lib.FileStore.LocalFileStore.LocalFileStoreSystem")
                            'check if filestore folder exist
                            If _DM_FILESTORE_LOCALFILESTORE.IsValidFileStore(_DM_FILESTORE) = True Then
                                bResult = _DM_FILESTORE_LOCALFILESTORE.CopyFileToFileStore(inSource, _DM_FILESTORE, inDestination, inDestFilename)
                            End If
                            'finish import to filestore then return and add  audittrail to database
                            If bResult = True Then
                                WriteLogFiles("File sucessfully imported to " & FILESTOREMODE.LOCALFILESTORE.ToString & " FileStore")
                            Else
                                Throw New Exception("There is problem importing file to " & FILESTOREMODE.LOCALFILESTORE.ToString & " FileStore - Import to File Store was not successful")
                            End If
                        Catch Exc As Exception
                            bResult = False
                            WriteErrorLog("There is problem importing file to " & FILESTOREMODE.LOCALFILESTORE.ToString & " FileStore", ERRORTYPE.ERRORS)
                        End Try
                End Select
            End If

        Catch ex As Exception
            ' Errors reaching the outer handler are logged here, and again by the Finally, before
            ' being rethrown.
            bResult = False
            _BPSERR = BPSERR.ERRMOVEFILETOFILESTORE
            _BPSERRSTRING = ex.Message
            WriteErrorLog("Exception thrown at: MoveFileToFileStore" & vbCrLf &
                          "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                bResult = False
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: MoveFileToFileStore" & vbCrLf &
                          "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If

        End Try
        Return bResult
    End Function
    ' Moving file from Import-Folder to Paper-Buster backup Folder
    Friend Function MoveFileToBackupFolder(ByVal inSource As String, ByVal inDestination As String) As Boolean
        Dim bMoved As Boolean = False
        Dim oFileInfo As FileInfo

        Try
            WriteLogFiles("Moving file to backup storage from " & inSource & " to " & inDestination)
            oFileInfo = New FileInfo(inSource)

            ' check if file is still exist
            If System.IO.File.Exists(inSource) Then
                ' move to PB Backup folder
                oFileInfo.MoveTo(inDestination)
                WriteLogFiles("File moved from " & inSource & " to " & inDestination)
                bMoved = True
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: MoveFileToBackupFolder" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
        Return bMoved
    End Function
    ' AddDocumentAuditTrail for Create
    Friend Function GetAuditTypeSettingsId() As String
        Dim sAuditTypeId As String = ""
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT AuditTypeId FROM DM_AuditType " &
                                      "WHERE CustomEnabled=1 and ActivityName=@ActivityName"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@ActivityName", "Create")

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                sAuditTypeId = oSQLDataReader("AuditTypeId").ToString
            End If

            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetAuditTypeSettingsId" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sAuditTypeId
    End Function
    ''' <summary>
    ''' Adds an audit trail row through DM_pAddDocAuditTrail on the shared transaction, so it is
    ''' committed or rolled back together with the document it describes. With the connection
    ''' closed, nothing is written and the error is only logged.
    ''' </summary>
    Friend Sub AddDocumentAuditTrail(ByVal inDocumentId As Integer, ByVal inVersionId As Integer, ByVal inAuditTypeId As Integer,
                                     ByVal inDataChanged As Date, ByVal inChangeBy As Integer, ByVal inPrevValue As String,
                                     ByVal inNewValue As String)
        Dim oSQLCommand As New SqlCommand

        Try
            If _BPSSQLConnection.State = ConnectionState.Open Then
                oSQLCommand.Connection = _BPSSQLConnection
                oSQLCommand.Transaction = _BPSSQLTransactions
                oSQLCommand.CommandType = CommandType.StoredProcedure
                oSQLCommand.CommandText = "DM_pAddDocAuditTrail"
                oSQLCommand.Parameters.Clear()
                oSQLCommand.Parameters.AddWithValue("@documentId", inDocumentId)
                oSQLCommand.Parameters.AddWithValue("@versionId", inVersionId)
                oSQLCommand.Parameters.AddWithValue("@AuditTypeId", inAuditTypeId)
                oSQLCommand.Parameters.AddWithValue("@dateChanged", inDataChanged)
                oSQLCommand.Parameters.AddWithValue("@changedBy", inChangeBy)
                oSQLCommand.Parameters.AddWithValue("@prevValue", inPrevValue)
                oSQLCommand.Parameters.AddWithValue("@newValue", inNewValue)
                oSQLCommand.ExecuteNonQuery()

            Else
                _BPSERR = BPSERR.ERRNOCONNECTION
                _BPSERRSTRING = "No connection to use for Importing Document"
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            If _BPSERR <> BPSERR.ERROK Then
                _BPSSQLTRANSACTIONERROR = BPSERR.ERRROLLBACKTRANSACTION
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: AddDocumentAuditTrail" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

    End Sub

    '----------------------------------------------------------------------------------------
    '    
    '    Purpose         : Get the path details for premium or nonpremium path for jalvonix
    '    
    '----------------------------------------------------------------------------------------
    Friend Function GetPBFilesPath() As String
        Dim sPBFilesPath As String = ""
        Dim sRegKey As String

        ' The key is the base path, then the product name, then the \nik\ segment. With a product
        ' name of Premium the key ends in "Premium\nik\". _ELLERA_PRODUCTNAME must be set before
        ' this call.
        sRegKey = _sJalvoNixRegPath & _ELLERA_PRODUCTNAME & _sNikRegPath
        Try
            ' Reads the PBFilesFolder value under that HKCU key.
            sPBFilesPath = RegistryModule.ReadRegistry(HKEY.HKCU, sRegKey, _sPBFilesKey)
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetPBFilesPath" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sPBFilesPath
    End Function
    '----------------------------------------------------------------------------------------
    '    
    '    Purpose         : Get the server details for MYOB Account Edge
    '    
    '----------------------------------------------------------------------------------------
    Friend Function GetMYOBAEConfiguration() As Boolean
        Dim sDeployFolder As String = ""
        Dim sEmpId As String = ""
        Dim sUser As String = ""

        Try
            ' sets the mode - filestore / connected or the client / server mode
            ' HKLM\SOFTWARE\MYOB\Central
            ' or - check for 32-bit regkey stored on a 64-bit machine first
            '     HKLM\SOFTWARE\Wow6432Node\MYOB\Central

            ' find the location of the "deployment folder" - where the lookup.xml lives
            If RegistryModule.CheckRegistry(HKEY.HKLM, MYOBAE_HKLM_CENTRAL_KEY, MYOBAE_DEPLOYFOLDER_KEY) Then
                ' Native keys fill the x64 field and Wow6432Node keys fill the x86 field;
                ' GetMyobAECentralPath then prefers x86.
                sDeployFolder = RegistryModule.ReadRegistry(HKEY.HKLM, MYOBAE_HKLM_CENTRAL_KEY, MYOBAE_DEPLOYFOLDER_KEY)
                _sMyobAECentralConfigx64 = sDeployFolder

            ElseIf RegistryModule.CheckRegistry(HKEY.HKLM, MYOBAE_HKLM_VPM_KEY, MYOBAE_DEPLOYFOLDER_KEY) Then
                sDeployFolder = RegistryModule.ReadRegistry(HKEY.HKLM, MYOBAE_HKLM_VPM_KEY, MYOBAE_DEPLOYFOLDER_KEY)
                _sMyobAECentralConfigx64 = sDeployFolder

            ElseIf RegistryModule.CheckRegistry(HKEY.HKLM, MYOBAE_HKLM_WOW_CENTRAL_KEY, MYOBAE_DEPLOYFOLDER_KEY) Then
                sDeployFolder = RegistryModule.ReadRegistry(HKEY.HKLM, MYOBAE_HKLM_WOW_CENTRAL_KEY, MYOBAE_DEPLOYFOLDER_KEY)
                _sMyobAECentralConfigx86 = sDeployFolder

            ElseIf RegistryModule.CheckRegistry(HKEY.HKLM, MYOBAE_HKLM_WOW_VPM_KEY, MYOBAE_DEPLOYFOLDER_KEY) Then
                sDeployFolder = RegistryModule.ReadRegistry(HKEY.HKLM, MYOBAE_HKLM_WOW_VPM_KEY, MYOBAE_DEPLOYFOLDER_KEY)
                _sMyobAECentralConfigx86 = sDeployFolder

            End If

            'if user belong to multiple database connection we need to chose or check which database we need to connect 
            ' HKEY_CURRENT_USER\SOFTWARE\VB and VBA Program Settings\CentralConnection\Login
            ' and check ConnKey - this is how we work out which dataase to use...
            ' or loop through and get them all...if necessary...but they already via the Dlg
            If RegistryModule.CheckRegistry(HKEY.HKCU, MYOBAE_VB_CENTRAL_LOGIN_KEY, MYOBAE_EMPID_KEY) Then
                sEmpId = RegistryModule.ReadRegistry(HKEY.HKCU, MYOBAE_VB_CENTRAL_LOGIN_KEY, MYOBAE_EMPID_KEY)
                If sEmpId <> "" Then
                    ' CInt throws on a value that is not numeric, and that failure surfaces as
                    ' ERRCONFIGNOTFOUND.
                    _DM_AUTHORID = CInt(sEmpId)
                End If
            End If

            ' For an Integer, comparing with Nothing tests for 0, so this fallback runs when EmpId
            ' was missing, empty or zero.
            If _DM_AUTHORID = Nothing Then
                If RegistryModule.CheckRegistry(HKEY.HKCU, MYOBAE_VB_CENTRAL_LOGIN_KEY, MYOBAE_USER_KEY) Then
                    sUser = RegistryModule.ReadRegistry(HKEY.HKCU, MYOBAE_VB_CENTRAL_LOGIN_KEY, MYOBAE_USER_KEY)
                    If sUser <> "" Then
                        ' GetEmpId opens a connection with the cached string, so this fallback
                        ' only succeeds once a connection string has been resolved; otherwise the
                        ' open fails and the exception ends this method.
                        _DM_AUTHORID = GetEmpId(sUser, "")
                    End If
                End If
            End If

            ' VB string comparison treats Nothing as equal to an empty string, so a field that was
            ' never set counts as not found here.
            If _sMyobAECentralConfigx86 <> "" Then
                Return True
            ElseIf _sMyobAECentralConfigx64 <> "" Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            _BPSERR = BPSERR.ERRCONFIGNOTFOUND
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetMYOBAEConfiguration" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

    End Function

    ' Getting filingid - check if the filing cabinet exists From MYOB AE Database
    Friend Function CheckFilingCabinetExists(ByVal inFilingCabinetName As String) As String
        Dim bFound As Boolean = False
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT 1 FROM DM_FilingCabinet WHERE [Name]=@FilingCabinetName"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@FilingCabinetName", inFilingCabinetName)

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                bFound = CType(oSQLDataReader(0), Boolean)
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: CheckFilingCabinetExists" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return bFound
    End Function
    ' Check if the assignment exists from the MYOB AE Database
    Friend Function CheckAssignmentExists(ByVal inAssignmentName As String) As String
        Dim bFound As Boolean = False
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT 1 " &
                                      "FROM AssignmentType " &
                                      "WHERE LOWER(REPLACE(AssignmentType.AssignmentDescription,' ',''))=LOWER(@AssignmentName)"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@AssignmentName", inAssignmentName.Replace(" ", ""))

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                bFound = CType(oSQLDataReader(0), Boolean)
            End If

            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: CheckAssignmentExists" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return bFound
    End Function
    ' Check if Client Code exists in MYOB AE database
    Friend Function CheckClientCodeExists(ByVal inClientCode As String) As String
        Dim sResultString As String
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim sDisplayName As String = ""
        Dim sContactId As String

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.StoredProcedure
            oSQLCommand.CommandText = "DM_pGetCentralContactIDByClientCode"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@code", inClientCode)

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                sDisplayName = oSQLDataReader("DisplayName").ToString
                sContactId = CStr(oSQLDataReader("ContactID"))
                If sDisplayName <> "" Then
                    sResultString = sDisplayName & " - ContactID: " & sContactId
                End If
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: AddDocumentAuditTrail" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sResultString
    End Function
    ''' <summary>
    ''' Runs the same procedure and returns its ContactID. The id is held as text and converted to
    ''' Integer on return, so a missing row gives 0.
    ''' </summary>
    Friend Function GetContactIdByClientCode(ByVal inClientCode As String) As Integer
        Dim sResultString As String
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        sResultString = 0
        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.StoredProcedure
            oSQLCommand.CommandText = "DM_pGetCentralContactIDByClientCode"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@code", inClientCode)

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                sResultString = CStr(oSQLDataReader("ContactID"))
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: AddDocumentAuditTrail" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sResultString
    End Function
    ''' <summary>
    ''' Finds the default document type of the application registered for this file extension; the
    ''' mapping row must match both the application and that application's default type. The
    ''' extension is passed to the query unchanged, and no match gives 0.
    ''' </summary>
    Friend Function GetDocumentTypeIDFromFileExtension(ByVal inFileExt As String) As Integer
        Dim sDocumentTypeId As String
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader

        sDocumentTypeId = 0
        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT DocumentTypeID " &
                    "FROM DM_DocumentTypeMapping " &
                    "INNER JOIN DM_Application ON DM_DocumentTypeMapping.ApplicationId = DM_Application.ApplicationId " &
                    "AND DM_DocumentTypeMapping.DocumentTypeId = DM_Application.DefaultDocumentTypeId " &
                    "INNER JOIN DM_ApplicationFileExtension ON DM_DocumentTypeMapping.ApplicationID = DM_ApplicationFileExtension.ApplicationId " &
                    "WHERE DM_ApplicationFileExtension.FileExtension=@FileExt"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@FileExt", inFileExt)

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                sDocumentTypeId = CStr(oSQLDataReader("DocumentTypeID"))
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetDocumentTypeIDFromFileExtension" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sDocumentTypeId
    End Function
    ''' <summary>
    ''' Lower-cases the enum member name and compares it with each status description after removing
    ''' spaces and lower-casing, so COMPLETE matches a description of Complete; no match gives 0.
    ''' </summary>
    Friend Function GetDocumentStatusIdByEnum(ByVal inDocumentStatus As DOCUMENTSTATUS) As Integer
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oSQLDataReader As SqlDataReader
        Dim iDocumentStatusId As Integer

        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = "SELECT DocumentStatusId FROM DM_DocumentStatus WHERE " &
                                      "LOWER(REPLACE([Description],' ',''))=@DocumentStatusName"
            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@DocumentStatusName", LCase(inDocumentStatus.ToString))

            oSQLDataReader = oSQLCommand.ExecuteReader
            If oSQLDataReader.Read Then
                iDocumentStatusId = CType(oSQLDataReader("DocumentStatusId"), Integer)
            End If
            oSQLDataReader.Close()
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            oSQLCommand.Dispose()
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetDocumentStatusIdByEnum" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return iDocumentStatusId
    End Function

    ''' <summary>
    ''' Restores all three error fields, including the transaction flag, to their resting values.
    ''' </summary>
    Friend Sub ResetErrorStatus()
        _BPSERR = BPSERR.ERROK
        _BPSERRSTRING = ""
        _BPSSQLTRANSACTIONERROR = BPSERR.ERROK

    End Sub
    ''' <summary>
    ''' Appends the platform separator when it is missing, so C:\Logs becomes C:\Logs\ and C:\Logs\
    ''' is returned unchanged; a Nothing path throws.
    ''' </summary>
    Friend Function CheckDirectory(ByVal inpath As String) As String
        Dim sDirectory As String = ""
        ' - this is just to force the \ at the end of the path.
        If Not inpath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString) Then
            sDirectory = inpath & System.IO.Path.DirectorySeparatorChar
        Else
            sDirectory = inpath
        End If
        Return sDirectory
    End Function


    '------------------------------------------------------------------------------------------
    '   Collects all files of the given folder and its sub folders into the pb files list
    '------------------------------------------------------------------------------------------
    Friend Sub CollectAllFilesFromDirectory(ByVal inPBFilesPath As String)
        Dim dDirectoryInfo As DirectoryInfo
        Dim fFileInfo As FileInfo

        Try
            If Directory.Exists(inPBFilesPath) Then
                If Directory.GetDirectories(inPBFilesPath).Count > 0 Then
                    ' get all files in and index it into the array
                    For Each subfoldername As String In Directory.GetDirectories(inPBFilesPath)
                        dDirectoryInfo = New DirectoryInfo(subfoldername)
                        ' filter off only directory
                        If dDirectoryInfo.GetDirectories.Count > 0 Then
                            CollectAllFilesFromDirectory(dDirectoryInfo.FullName)
                            ' filter off the remaining
                        ElseIf dDirectoryInfo.GetFiles.Count > 0 Then
                            For Each filename As String In Directory.GetFiles(dDirectoryInfo.FullName)
                                fFileInfo = New FileInfo(filename)
                                _aPBFilesList.Add(fFileInfo.FullName)
                            Next
                        End If
                    Next
                ElseIf Directory.GetFiles(inPBFilesPath).Count > 0 Then
                    ' in avoid of getting the later file name - if later file is the last one - the removed and the for loop fails 
                    For Each filename As String In Directory.GetFiles(inPBFilesPath)
                        fFileInfo = New FileInfo(filename)
                        _aPBFilesList.Add(fFileInfo.FullName)
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills a Documents table using the query text in
    ''' SQLQueryModule.SQLQueryGetDocumentForValidation, with the title and contact id as
    ''' parameters. Errors are logged but not rethrown, so a failure returns an empty DataSet that
    ''' looks the same as no match.
    ''' </summary>
    Friend Function GetDocumentForValidation(ByVal inDocumentTitle As String, ByVal inContactId As String) As DataSet
        Dim oSQLConnection As New SqlConnection(_MyobAEConnectionString)
        Dim oSQLCommand As New SqlCommand
        Dim oDS As DataSet
        Dim oSQLDataAdapter As SqlDataAdapter = Nothing

        oDS = New DataSet
        Try
            oSQLConnection.Open()
            oSQLCommand.Connection = oSQLConnection
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.CommandText = SQLQueryModule.SQLQueryGetDocumentForValidation

            oSQLCommand.Parameters.Clear()
            oSQLCommand.Parameters.AddWithValue("@DocumentTitle", inDocumentTitle)
            oSQLCommand.Parameters.AddWithValue("@contactid", inContactId)
            oSQLDataAdapter = New SqlDataAdapter(oSQLCommand)
            oSQLDataAdapter.Fill(oDS, "Documents")

        Catch ex As Exception
            _BPSERR = BPSERR.ERRDMVALIDATION
            _BPSERRSTRING = ex.Message
        Finally
            oSQLCommand.Dispose()
            If Not oSQLDataAdapter Is Nothing Then
                oSQLDataAdapter.Dispose()
            End If
            oSQLConnection.Close()
            If _BPSERR <> BPSERR.ERROK Then

                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: GetDocumentForValidation" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return oDS
    End Function
    ''' <summary>
    ''' Compares two files byte by byte after a length check. With equal lengths, a difference at
    ''' any byte stops the loop with two unequal values, and False is returned. Reaching the end
    ''' leaves both reads at -1, so their difference is 0 and True is returned. Each file is opened
    ''' with FileMode.Open and the default read-write access, so a missing, read-only or locked file
    ''' throws; the error is logged and the function returns its default, False.
    ''' </summary>
    Friend Function CompareFiles(ByVal sSourceFile As String, ByVal sDestinationFile As String) As Boolean
        Try
            Dim nFirstFileByte As Integer
            Dim nSecondFileByte As Integer
            Dim oSourceFile As FileStream = New FileStream(sSourceFile, FileMode.Open)
            Dim oDestinationFile As FileStream = New FileStream(sDestinationFile, FileMode.Open)

            ' if the sizes are different then the files are different
            If oSourceFile.Length <> oDestinationFile.Length Then
                oSourceFile.Close()
                oDestinationFile.Close()
                Return False
            End If

            'now compare every byte until we find a difference, or reach end of file
            Do
                nFirstFileByte = oSourceFile.ReadByte()
                nSecondFileByte = oDestinationFile.ReadByte()
            Loop While (nFirstFileByte = nSecondFileByte) And (nFirstFileByte <> -1)

            oSourceFile.Close()
            oDestinationFile.Close()
            Return ((nFirstFileByte - nSecondFileByte) = 0)

        Catch ex As Exception
            _BPSERR = BPSERR.ERRDMVALIDATION
            _BPSERRSTRING = ex.Message

        Finally
            If _BPSERR <> BPSERR.ERROK Then
                _MyobAEConnectionString = ""
                WriteErrorLog("Exception thrown at: CompareFiles" & vbCrLf &
                              "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

    End Function
    'for reading other files if exists 
    Friend Function LoadOtherSettings(ByVal inPath As String) As Boolean
        ' load the xml document
        Dim dXMLOtherSettings As XmlDocument
        Dim rootNode As XmlElement
        Dim rootNodeList As XmlNodeList
        Dim ignoreListNode As XmlNode
        Dim settingNode As XmlNode
        Dim ignoreFileExtensions As String()

        Try
            WriteLogFiles(inText:="Validating other settings files in ... " & inPath, inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
            If System.IO.File.Exists(inPath) And Path.GetExtension(inPath) = ".xml" Then
                ' only find the import settings file - importsettings.xml

                WriteLogFiles(inText:="Optimising other settings ...", inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
                dXMLOtherSettings = New XmlDocument()

                ' load the importsetting.xml to memory
                Try
                    WriteLogFiles(inText:="Loading other settings values ...", inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
                    dXMLOtherSettings.Load(inPath)
                Catch ex As Exception
                    Throw New Exception("Problem loading XML document, please check the 'importsettings.xml' XML document")
                End Try

                rootNode = dXMLOtherSettings.DocumentElement

                ' The IgnoreList children are read only when the root element has children, and
                ' each child is recognised by its element name.
                If rootNode.HasChildNodes Then
                    ' getting the ignorelist only for now

                    ' starting to get extensions
                    WriteLogFiles(inText:="Getting ignore extensions list values ...", inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
                    rootNodeList = rootNode.SelectNodes("IgnoreList")

                    If Not rootNodeList Is Nothing Then
                        _bUseIgnoreList = True

                        _aOfIgnoreFileExtensions = New ArrayList
                        'loop through the ignorelist node
                        For Each ignoreListNode In rootNodeList
                            ' collect all filetypes that need to be ignored
                            For Each settingNode In ignoreListNode.ChildNodes

                                ' check for backup file or not
                                Select Case settingNode.Name
                                    Case "backupfile"
                                        If Not settingNode.InnerText = "" Then
                                            WriteLogFiles(inText:="Backup files instead of delete ..." & settingNode.InnerText,
                                                          inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
                                            ' The element text is converted to Boolean by VB
                                            ' rules, so True, false or a number work. Any other
                                            ' text throws, and the whole load then returns False.
                                            _bBackupTheFileFirst = settingNode.InnerText
                                        Else
                                            _bBackupTheFileFirst = False
                                        End If

                                    Case "backupfilepath"
                                        If Not settingNode.InnerText = "" Then
                                            _sBackupFileLocation = settingNode.InnerText
                                            WriteLogFiles(inText:="Backup files directory path ..." & settingNode.InnerText,
                                                          inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
                                        Else
                                            ' An empty backupfilepath falls back to a folder under
                                            ' CommonApplicationData, which is then created if it
                                            ' is missing.
                                            _sBackupFileLocation = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\ELLERA\MYOBAE Backups"
                                            WriteLogFiles(inText:="Backup files directory path ..." & _sBackupFileLocation,
                                                          inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
                                        End If

                                        If Not Directory.Exists(_sBackupFileLocation) Then
                                            WriteLogFiles(inText:="Backup files directory path " & _sBackupFileLocation & " not exists, creating one ...",
                                                          inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
                                            Directory.CreateDirectory(_sBackupFileLocation)
                                        End If

                                    Case "extensions"
                                        If Not settingNode.InnerText = "" Then
                                            _sFullIgnoreFileExtensions = settingNode.InnerText
                                        End If
                                        ' pass the reaname text from the extensions attributes
                                        ignoreFileExtensions = _sFullIgnoreFileExtensions.Split(_aIgnoreListSplitParam)

                                        WriteLogFiles(inText:="Ignore extension lists: " & settingNode.InnerText & " ...",
                                                      inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)

                                        If Not ignoreFileExtensions Is Nothing Then
                                            For Each filetype As String In ignoreFileExtensions
                                                ' Empty pieces from adjacent separators are dropped,
                                                ' and a piece already in the list is not added
                                                ' twice. The check is case-sensitive, so PDF and pdf
                                                ' are both kept.
                                                If Not filetype = "" Then
                                                    If Not _aOfIgnoreFileExtensions.Contains(filetype) Then
                                                        _aOfIgnoreFileExtensions.Add(filetype)
                                                    End If
                                                End If
                                            Next
                                        End If

                                    Case Else
                                        ' An element with any other name, or a comment, is skipped.
                                        Continue For
                                End Select

                            Next
                        Next

                    End If
                End If

            End If

        Catch ex As Exception
            WriteErrorLog(inText:="Exception thrown at: LoadOtherSettings" & vbCrLf &
                            "Error code: " & ex.HResult.ToString & " - Message: " & ex.Message & vbCrLf, inErrorType:=ERRORTYPE.ERRORS,
                           inLogFileType:=LOGFILETYPES.IMPORTER)
            Return False

        End Try
        WriteLogFiles(inText:="Optimising other settings ... completed", inErrorType:=ERRORTYPE.LOG, inLogFileType:=LOGFILETYPES.IMPORTER)
        Return True
    End Function

    ''' <summary>
    ''' Maps SP followed by an HTTP status code to its reason text, so SP404 gives Not Found; any
    ''' code not listed gives NOT LISTED.
    ''' </summary>
    Friend Function GetSPErrorMessageFromId(inErr As String) As String
        Select Case inErr
            Case "SP200"
                Return "OK"
            Case "SP201"
                Return "Created"
            Case "SP400"
                Return "Bad Request"
            Case "SP401"
                Return "UnAuthorisesd"
            Case "SP403"
                Return "Forbiden"
            Case "SP404"
                Return "Not Found"
            Case "SP500"
                Return "Internal Server Error"
            Case "SP503"
                Return "Service Unavailable"
            Case Else
                Return "NOT LISTED"
        End Select
    End Function
    ''' <summary>
    ''' Returns True when a folder in the collection has exactly this name, using String.Equals,
    ''' which is case-sensitive. An empty name returns False, and an exception while enumerating is
    ''' logged with code SP1001 and also gives False.
    ''' </summary>
    Friend Function CheckFolderExist(inSPFolder As FolderCollection, inFolderToCheck As String) As Boolean
        Try
            If inSPFolder.Count < 0 Then
                Return False
            End If
            If inFolderToCheck = "" Then
                Return False
            End If
            For Each fld As Folder In inSPFolder
                If fld.Name.Equals(inFolderToCheck) Then
                    Return True
                End If
            Next
        Catch ex As Exception
            WriteErrorLog("Exception thrown at: CheckFolderExist" & vbCrLf &
                        "Error code: SP1001" & " - Message: " & ex.Message & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Uses the same search as CheckFolderExist but returns the matching Folder. It returns Nothing
    ''' when the name is empty, no folder matches, or enumeration fails.
    ''' </summary>
    Friend Function GetFolderByName(inSPFolder As FolderCollection, inFolderToCheck As String) As Folder
        Try
            If inSPFolder.Count < 0 Then
                Return Nothing
            End If
            If inFolderToCheck = "" Then
                Return Nothing
            End If
            For Each fld As Folder In inSPFolder
                If fld.Name.Equals(inFolderToCheck) Then
                    Return fld
                End If
            Next
        Catch ex As Exception
            WriteErrorLog("Exception thrown at: GetFolderByName" & vbCrLf &
                        "Error code: SP1001" & " - Message: " & ex.Message & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
            Return Nothing
        End Try
        Return Nothing
    End Function
End Module
End Namespace
