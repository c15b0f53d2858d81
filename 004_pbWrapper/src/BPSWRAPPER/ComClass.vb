Imports pbWrapper.BPSWRAPPER.ComSharedModule
Imports System.ServiceModel
Imports Microsoft.SharePoint.Client
Imports System.Security
Imports System.Net

Namespace BPSWRAPPER
<ComClassAttribute(ComClass.ClassId, ComClass.InterfaceId, ComClass.EventsId)> _
Partial Public Class ComClass
    Implements ComInterface

#Region "GUIDs"
    Public Const ClassId As String = "8E59F3FE-6046-402c-A6E5-BABE6008745B"
    Public Const InterfaceId As String = "D969768B-D1D4-4133-A1BB-909346868C4D"
    Public Const EventsId As String = "F3A55F6E-3CA6-4479-8465-D8930D1C1F3B"
#End Region

#Region "INITIALISE CLASS"
    ''' <summary>
    ''' Filled by GetNumberOfPBFiles in both import entry points, OpenSesame and CloudMeWithALot. A
    ''' value of zero or less ends the run before any document is touched. Otherwise it is only
    ''' logged, because the import loops walk the shared list of .pb paths and never read this
    ''' count.
    ''' </summary>
    Private _iNumberOfPbFilesInFolder As Integer
    ''' <summary>
    ''' Created the first time OpenSesame reaches the statistics upload and then kept on the
    ''' instance, so later runs through the same COM object reuse one web service proxy instead of
    ''' building a new one each time.
    ''' </summary>
    Private _oELLERAWebService As au.com.jalvonix.bpssupport
    'Read INI configuration
    Const _sCurrentImportStatistic = "wrapstat.ini"
    ''' <summary>
    ''' Starts as the common application data folder. After InitilisedComponents appends the
    ''' statistics file name, it holds the full path of the INI file that every INIRead and INIWrite
    ''' in this class targets. If initialisation returns early it stays unset, and the INI writes in
    ''' the Finally blocks sit inside empty Catch blocks so they fail quietly.
    ''' </summary>
    Dim _sAssemblyPath As String
    'Current values on file
    Dim _iCurrentFileImportCount As String
    ''' <summary>
    ''' Both running totals are declared as String but are read from the INI file, increased with +=
    ''' and written back. Visual Basic converts between text and number at each step, so a stored
    ''' "12" plus 3 successful files becomes 15 and is written back as "15".
    ''' </summary>
    Dim _iCurrentFileImportFailCount As String
    Dim oClientHelper As MsOnlineClaimsHelper
    Dim sSiteId As String = ""
    ''' <summary>
    ''' Title of the SharePoint document library that every upload in CloudMeWithChesee looks up
    ''' with Lists.GetByTitle. It is empty when the object is created and becomes "Documents" on the
    ''' first upload, so all uploads from this instance go to that library.
    ''' </summary>
    Dim sCustomRootFolder As String = ""
    ''' <summary>
    ''' Moderation status to apply to the uploaded list item. AddTheChesee resets it to none for
    ''' each .pb file, CookTheMeatPad may set it from a Custom value, and CloudMeWithChesee reads it
    ''' after the upload. There, none means the item is marked Approved.
    ''' </summary>
    Private _DocStatus As ModerationStatusType = ModerationStatusType.none


    ''' <summary>
    ''' Procedure    : InitilisedComponents
    ''' Description  : Initialise components
    ''' Modified date: 20.7.2010
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitilisedComponents()
        ' Finds the document manager install folder, loads two of its assemblies by reflection and
        ' prepares the statistics INI file. The order matters: _DM_ASSEMBLYLOADED is set only
        ' after both loads succeed, and OpenSesame skips the whole import while that flag is
        ' false.
        Try
            'check key var before proceeding
            If System.IO.Directory.Exists(System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") & "\MYOB\Knowledge Management\Document Manager") Then
                _sDM_ProgramFilesPath = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") & "\MYOB\Knowledge Management\Document Manager"
            ElseIf System.IO.Directory.Exists(System.Environment.GetEnvironmentVariable("ProgramFiles") & "\MYOB\Knowledge Management\Document Manager") Then
                _sDM_ProgramFilesPath = System.Environment.GetEnvironmentVariable("ProgramFiles") & "\MYOB\Knowledge Management\Document Manager"
            End If

            ' When neither folder exists the shared path keeps whatever value it had before. If
            ' that value is empty, the user sees a message box and the method returns without
            ' loading assemblies or touching the INI file, so _DM_ASSEMBLYLOADED also keeps its
            ' earlier value.
            If _sDM_ProgramFilesPath = "" Then
                MsgBox("Exception thrown at: Init" & vbCrLf & "Message: MYOB Document Manager component does not exists or has been moved!!!" & vbCrLf & "Please Re-install MYOB Document Manager")
                Exit Sub
            End If

            ' Assembly.LoadFrom loads both libraries into the current application domain, and the
            ' references are kept in shared fields for later use. A missing or unloadable file
            ' throws here. The outer Catch then rewraps the error with only its stack trace.
            _oMYOBKMCOREAssembly = Reflection.Assembly.LoadFrom(_sDM_ProgramFilesPath & "\MYOB.KM.Core.dll")
            _oMYOBKMFILESTORE = Reflection.Assembly.LoadFrom(_sDM_ProgramFilesPath & "\MYOB.KM.FileStore.dll")

            _DM_ASSEMBLYLOADED = True

            'Create new temp file C:\ProgramData\ELLERA\ATOJalvoNix\wrapstat.ini
            _sAssemblyPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\ELLERA\ATOJalvoNix"
            ' Also points the shared DEFAULTSETTINGPATH at the same data folder.
            ' LoadConfigurationVariables later overwrites it with a full settings-file path, so
            ' this folder-only value is what any code running between the two calls would see.
            DEFAULTSETTINGPATH = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\ELLERA\ATOJalvoNix"
            _sAssemblyPath &= "\" & _sCurrentImportStatistic

            ' On the first run the INI file is created and seeded with zero counts and a LastRun
            ' stamp. File.Create returns an open stream, so Dispose is called at once to release
            ' the handle before INIWrite opens the same file. Any failure, such as a missing or
            ' read-only data folder, is swallowed and the run continues with the counters unread.
            If System.IO.File.Exists(_sAssemblyPath) = False Then
                Try
                    System.IO.File.Create(_sAssemblyPath).Dispose()
                    INIWrite(_sAssemblyPath, "Default", "CurrentCount", "0")
                    INIWrite(_sAssemblyPath, "Default", "CurrentFailCount", "0")
                    INIWrite(_sAssemblyPath, "Default", "LastRun", Now.ToString("dd/MMM/yyyy hh:mm:ss tt"))
                Catch ex As Exception

                End Try
            Else
                ' An existing file supplies the running totals and the connection string that
                ' CheckMYOBConfigPath saved on an earlier call. The last argument of each INIRead
                ' is the value used when the key is absent, so a file without CurrentConnections
                ' yields an empty string.
                _iCurrentFileImportCount = INIRead(_sAssemblyPath, "Default", "CurrentCount", "0")
                _iCurrentFileImportFailCount = INIRead(_sAssemblyPath, "Default", "CurrentFailCount", "0")
                _MyobAEConnectionString = INIRead(_sAssemblyPath, "Default", "CurrentConnections", "")
            End If

        Catch ex As Exception
            ' Only the stack trace text goes into the new message, and the original exception is
            ' not attached as InnerException. OpenSesame catches this, shows it in a message box
            ' and then carries on to test _DM_ASSEMBLYLOADED.
            Throw New Exception("Exception thrown at: Init" & vbCrLf & "Message: " & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Main Routine"


    ''' <summary>
    ''' Procedure    : OpenSesame
    ''' Description  : Entry point for the assembly to run cycle importing pb files INBOUND files
    ''' Modified date: 20.7.2010
    ''' Input        : inUser                As String - Username for login to DM server
    '''              : inPwd                 As String - Password for login
    '''              : inProductName         As String - Product Name, use to identify the caller from where
    '''              : inDocumentStatus      As DOCUMENTSTATUS - document status COMPLETE/PENDING
    '''              : inNumberOfTry         As Integer - Number of try when pb file(s) upload fail
    '''              : inSource              As IMPORTSOURCE - from Where we import the file(s)
    ''' Returns      : OpenSesame - Return 0
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OpenSesame(ByVal inUser As String, _
                               ByVal inPwd As String, _
                               ByVal inProductName As String, _
                               Optional ByVal inDocumentStatus As DOCUMENTSTATUS = DOCUMENTSTATUS.COMPLETE, _
                               Optional ByVal inNumberOfTry As Integer = 1, _
                               Optional ByVal inSource As IMPORTSOURCE = IMPORTSOURCE.INBOUND) As Integer Implements ComInterface.OpenSesame
        ' Keeps the default Date value until the import block starts. The Finally block subtracts
        ' it from Now on every path, including the path where nothing was imported.
        Dim dStartTime As Date

        ' Initialisation errors are shown to the user and otherwise ignored here. Whether the run
        ' goes on depends only on _DM_ASSEMBLYLOADED, not on whether InitilisedComponents threw.
        Try
            Call InitilisedComponents()
        Catch ex As Exception
            MsgBox(ex.StackTrace)
        End Try

        Try


            ' The import runs only while _DM_ASSEMBLYLOADED is true. Otherwise control falls
            ' straight to the Finally block, which still writes the closing log lines and the INI
            ' counters.
            If _DM_ASSEMBLYLOADED Then
                'Prepare and write header for logfiles
                PrepareLogFile(ELLERA_DMIMPORTLOGFOLDER)
                WriteLogFiles("Paper Buster - MYOB AE Import v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.MajorRevision, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                WriteLogFiles("Import routine started - GOOD LUCK!", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                dStartTime = Now()

                ' The run-level counters live in shared fields. They are reset here so a second
                ' call in the same process starts from zero, and Abracadabra increases them once
                ' per file.
                _ELLERA_PRODUCTNAME = inProductName
                'init value
                _ELLERANumberOfSuccessFiled = 0
                _ELLERANumberOfFailedFiled = 0
                _ELLERA_FILE_IMPORTED = 0
                _ELLERA_FILE_NOTIMPORTED = 0
                _DM_MAXIMUMTRY = inNumberOfTry

                WriteLogFiles("Checking configuration data ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                ' CheckMYOBConfigPath throws when no configuration is found, so a False here only
                ' means the stored connection string was empty. A False from either test skips the
                ' rest without any error entry, while a throw ends in the outer Catch.
                If CheckMYOBConfigPath() Then
                    WriteLogFiles("Configuration data found ", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    WriteLogFiles("Connecting to MYOBAE database ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    If TestConnection("") Then
                        WriteLogFiles("Connection to MYOBAE database established", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        'when caller provides username it mean start fresh otherwise move on
                        If inUser <> "" Then
                            'get author id
                            _DM_AUTHORID = GetEmpId(inUser, inPwd)
                        End If
                        ' An empty user name keeps the _DM_AUTHORID left by an earlier call, so a
                        ' caller can log in once and later call again without credentials. The
                        ' permission check below then runs against that kept ID, and the same ID
                        ' is recorded as the author of every imported document.
                        WriteLogFiles("Checking user permission ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        'check IMPORT permission
                        If CheckTaskPermission("#Contact #Import Document", _DM_AUTHORID) = False Then
                            ' A failed permission check throws. The outer Catch records
                            ' ERRGENERAL, the Finally writes the error log and summary, and the
                            ' caller receives a new exception whose text starts with "Exception
                            ' thrown at: Initialiased".
                            Throw New Exception("The user login defined does not have permission to perform this task" & vbCrLf & "Please contact your AE administrator to enable user " & inUser & " to perform this task (Import Document)")
                        Else
                            WriteLogFiles("Permission validated", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        End If

                        WriteLogFiles("Loading necessary component ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        'load necessary data to import to server
                        LoadConfigurationVariables()
                        WriteLogFiles("Component Loaded", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                        WriteLogFiles("Validate PBFiles folder", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' last check if we have files to import
                        If System.IO.Directory.Exists(_ELLERA_PBFILESFOLDER) = False Then
                            Throw New Exception("PBFiles directory not exists" & vbCrLf & "Please check the path and try again, exiting program with error -1")
                        Else
                            WriteLogFiles("PBFiles folder validated", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        End If

                        WriteLogFiles("Validate Paper Buster backup folder", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' An empty backup folder falls back to the default log folder, passed
                        ' through CheckDirectory, followed by _ELLERA_BACKUPFILEPATH. The folder
                        ' is created if missing, so the per-run backup subfolders made in
                        ' Abracadabra always have an existing parent.
                        If _pbFilesBackupFolder = "" Then
                            _pbFilesBackupFolder = CheckDirectory(DEFAULTLOGFOLDER) & _ELLERA_BACKUPFILEPATH
                        End If
                        If System.IO.Directory.Exists(_pbFilesBackupFolder) = False Then
                            System.IO.Directory.CreateDirectory(_pbFilesBackupFolder)
                        End If
                        WriteLogFiles("Paper Buster backup folder " & _pbFilesBackupFolder & "... validated", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                        'check how many files in the folder
                        WriteLogFiles("Checking number of PBFiles in the folder", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' Counts the files and also fills _ELLERA_PBFILESARRAY, which Abracadabra
                        ' walks. With the ignore list on it can also delete or move files, so this
                        ' call is not read-only even when the result is zero.
                        _iNumberOfPbFilesInFolder = GetNumberOfPBFiles()
                        WriteLogFiles("Number of .pb files to process: " & _iNumberOfPbFilesInFolder, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        If _iNumberOfPbFilesInFolder <= 0 Then
                            WriteLogFiles("Nothing to process here, packing up and exiting the program", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        Else
                            WriteLogFiles("Proceed with import document", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            ' After the batch, this run's success and failure counts are added to
                            ' the running totals loaded from the INI file. They are also copied
                            ' into the _ELLERA_FILE_* fields that the Finally summary prints.
                            Abracadabra(inDocumentStatus, inSource)
                            _iCurrentFileImportCount += _ELLERANumberOfSuccessFiled
                            _iCurrentFileImportFailCount += _ELLERANumberOfFailedFiled
                            _ELLERA_FILE_IMPORTED = _ELLERANumberOfSuccessFiled
                            _ELLERA_FILE_NOTIMPORTED = _ELLERANumberOfFailedFiled
                            ' Statistics go to a web service with machine, user and domain names
                            ' plus this run's and the cumulative counts. Any failure, including an
                            ' unreachable service, is swallowed so reporting cannot fail the
                            ' import. The cumulative total is logged only when the service returns
                            ' True.
                            Try
                                If _oELLERAWebService Is Nothing Then
                                    _oELLERAWebService = New au.com.jalvonix.bpssupport
                                End If
                                If _oELLERAWebService.ExportStats(Environment.MachineName, Environment.UserName, _
                                                               "MYOB Import", _
                                                                _iCurrentFileImportCount, _
                                                                _iCurrentFileImportFailCount, _
                                                                0, _
                                                                Now.ToString("dd-MMM-yyyy hh:mm:ss tt"), _
                                                                0, _
                                                                _ELLERANumberOfSuccessFiled, _
                                                                _ELLERANumberOfFailedFiled, _
                                                                Environment.UserDomainName, _
                                                                "ELLERA MYOB Import", _
                                                                My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor, _
                                                                 DateTime.Now.ToString("dd-MMM-yyyy hh:mm:ss tt"), _
                                                                 "") Then

                                    WriteLogFiles("Current total imported document count: " & _iCurrentFileImportCount, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Every exception in the import path is reduced to ERRGENERAL with its message kept,
            ' then rethrown as a new exception. The Finally still runs before the caller sees the
            ' throw, so the error entry, the summary and the INI writes always happen first.
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw New Exception("Exception thrown at: Initialiased" & vbCrLf & "Message: " & ex.Message)
        Finally
            ' The error entry is written only while an error code is still stored, and
            ' ResetErrorStatus clears it afterwards so the next call starts clean. Inner methods
            ' log and reset their own errors before rethrowing, so a deep failure is usually
            ' logged there first and then again here as ERRGENERAL.
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: Initialiased" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ' the program will exit
                ResetErrorStatus()
                WriteErrorLog("********************************************************************************", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
            End If
            ' Only the Hours, Minutes, Seconds and Milliseconds parts are printed, so days are
            ' dropped. A run of 65.25 seconds reads "0 hrs  1 min  5 sec  250 msec".
            Dim tsElapsedTime As TimeSpan = Now.Subtract(dStartTime)
            Dim sElapsedTime As String = tsElapsedTime.Hours & " hrs  " & tsElapsedTime.Minutes & " min  " & tsElapsedTime.Seconds & " sec  " & tsElapsedTime.Milliseconds & " msec"
            WriteLogFiles("Import routine finished - HAVE A GOOD DAY!", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("Elapsed time " & vbTab & sElapsedTime, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("Imported: " & _ELLERA_FILE_IMPORTED & vbTab & "Failed: " & _ELLERA_FILE_NOTIMPORTED, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            ' The log is closed and shown before the counters are saved. The totals are written
            ' even when the run failed, and INIWrite errors are ignored so a locked statistics
            ' file cannot turn a finished import into an exception.
            LockedLogFileAndShow()
            Try
                INIWrite(_sAssemblyPath, "Default", "CurrentCount", _iCurrentFileImportCount)
                INIWrite(_sAssemblyPath, "Default", "CurrentFailCount", _iCurrentFileImportFailCount)
                INIWrite(_sAssemblyPath, "Default", "LastRun", Now.ToString("dd/MMM/yyyy hh:mm:ss tt"))
            Catch ex As Exception

            End Try
        End Try
        ' A normal return is always 0. Failures reach the caller only as exceptions or through the
        ' log files.
        Return 0
    End Function

#Region "Destroy Class"

    ''' <summary>
    ''' Procedure    : Dispose
    ''' Description  : Empty procedure since there is nothing to dispose
    ''' Modified date: 20.7.2010
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose() Implements ComInterface.Dispose
        'nothing to dispose
    End Sub

#End Region

#Region "Hocus Pocus"

    ''' <summary>
    ''' Procedure    : Abracadabra
    ''' Description  : Add main start routine and setup default for document import files
    ''' Modified date: 20.7.2010
    ''' Input        : inImportDocumentStatus As DOCUMENTSTATUS - document status
    '''              : inSource              As IMPORTSOURCE - from Where we import the file(s)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Abracadabra(ByVal inImportDocumentStatus As DOCUMENTSTATUS, Optional ByVal inSource As IMPORTSOURCE = IMPORTSOURCE.INBOUND)
        ' The overflow folder name is the current year, a backslash, then a timestamp to the
        ' second in yyyyMMddHHmmss form. It is built once per run, so every file in this run that
        ' triggers an overflow points at the same new folder.
        Dim sNewFileStoreFolder As String = DatePart(DateInterval.Year, Now()) & "\" & Now.ToString("yyyyMMddHHmmss")
        Dim bValue As Boolean = False
        Dim bMaxReached As Boolean = False
        Dim iLatestDocId As Integer = 0
        ' Stays 0 for the whole run, so both configuration updates below always write to the root
        ' file-store entry.
        Dim fsID As Integer = 0 'default (root)
        Dim sbackupfolder As String = ""
        Dim j As Integer
        Dim iExtraValueID As Integer
        WriteLogFiles("Import will process: " & _ELLERA_PBFILESARRAY.Count & " document(s)", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
        Try
            ' Each queued path is handled on its own. A parse failure only raises the failure
            ' count and moves to the next file, but an exception from any later step leaves the
            ' loop and abandons the remaining files through the outer Catch.
            For j = 0 To _ELLERA_PBFILESARRAY.Count - 1
                WriteLogFiles("Processing file number: " & j + 1, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                'file to process using the value coming from pb file
                If ProcessPBFiles(_ELLERA_PBFILESARRAY.Item(j)) Then

                    ' A status from a "documentstatus/..." Custom value takes priority. Without
                    ' one, a non-COMPLETE status from the caller overrides the file's DocStatus
                    ' line, while COMPLETE from the caller leaves the file's own value in place.
                    If bCustomDocStatus = False Then
                        'Use default document status
                        WriteLogFiles("Optimising document status: " & inImportDocumentStatus.ToString, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        If inImportDocumentStatus <> DOCUMENTSTATUS.COMPLETE Then
                            _ELLERA_DOCUMENTSTATUS = inImportDocumentStatus
                        End If
                    Else
                        WriteLogFiles("Optimising custom document status: " & GetDocumentStatusIdByEnum(_ELLERA_DOCUMENTSTATUS), ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    End If
                    '' config table
                    ''Get most up to date number of current files

                    WriteLogFiles("Configuring document count... ", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    ' Uses greater-than, so a folder keeps receiving files until the stored count
                    ' exceeds the maximum. With a maximum of 500, a count of 500 still adds one
                    ' more file (count 501), and only the next file switches _DM_LATEST_FS_FOLDER
                    ' to this run's new folder.
                    If _DM_CURRENT_FILES_COUNT > _DM_MAXIMUM_NUMBER_OF_FILES Then
                        'Max number of files reached, therefore we have to create new folder on the FS to put the files on
                        _DM_LATEST_FS_FOLDER = sNewFileStoreFolder
                        bMaxReached = True
                    End If

                    WriteLogFiles("Configuring document count... max reached: " & bMaxReached.ToString, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                    'init transaction
                    If OpenConnectionForImport() Then

                        If bMaxReached Then
                            'if it has reached it needs to set the new path 
                            'otherwise nothing will happen with the FS
                            'and both will link to each other as well
                            WriteLogFiles("Optimising document count... reseting max count", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            ' The new folder name is saved to the server configuration before the
                            ' count is reset. The in-memory count is zeroed whether or not the
                            ' save succeeded, so the increment below writes 1.
                            bValue = SetDMConfigurationValue(fsID, "DM_LATEST_FS_FOLDER", _DM_LATEST_FS_FOLDER, "Save the name of the latest folder on the FS", 1)
                            WriteLogFiles("Optimising document count... reseting max count: " & bValue.ToString, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            _DM_CURRENT_FILES_COUNT = 0
                            bMaxReached = False
                        End If
                        WriteLogFiles("Optimising document count... add document count", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        'if previous value is not reached, increase counter
                        Dim iNewFilesCount As Integer = _DM_CURRENT_FILES_COUNT + 1
                        ' The server count is written as the old value plus one and adopted in
                        ' memory only when the write succeeds. After a failed write the in-memory
                        ' value stays the same and the next file tries the same number again.
                        bValue = SetDMConfigurationValue(fsID, "DM_CURRENT_FILES_COUNT", iNewFilesCount, "", 0)
                        WriteLogFiles("Optimising document count... add document count " & bValue.ToString & ", current count: " & iNewFilesCount, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        If bValue Then
                            _DM_CURRENT_FILES_COUNT = iNewFilesCount
                        End If
                        'end of file number optimisation

                        WriteLogFiles("Adding document to server...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' Passes _DM_AUTHORID in two argument positions, the generated stored
                        ' name, the current file-store folder, the caller's import source and the
                        ' numeric status ID from GetDocumentStatusIdByEnum. The returned ID links
                        ' the extra values and the audit entry below to this document.
                        iLatestDocId = AddNewDocument(_DM_FILENAME, _DM_FILINGCABINETID, _DM_CONTACTID, 0, _DM_DOCUMENTTYPEID, _DM_AUTHORID, _DM_DOCUMENTDATCREATED, _
                                                      _DM_AUTHORID, _DM_NEWFILENAME, _DM_LATEST_FS_FOLDER, 0, inSource, 0, _DM_APPROVALREQUIRED, 0, GetDocumentStatusIdByEnum(_ELLERA_DOCUMENTSTATUS))
                        WriteLogFiles("Adding document to server... added, new document id: " & iLatestDocId.ToString, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                        'make extra value link if any
                        WriteLogFiles("Adding document extra field link...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' Each extra-value ID collected from the Custom fields numbered above 2 is
                        ' linked to the new document. ProcessPBFiles rebuilds this list for every
                        ' .pb file, so links never carry over from one file to the next.
                        For Each iExtraValueID In _ELLERA_DM_EXTRAVALUEARRAY
                            AddLinkToNewDocument(iExtraValueID, iLatestDocId)
                            WriteLogFiles("Adding document extra field link " & iExtraValueID & "... done", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        Next
                        'add into document list
                        WriteLogFiles("Adding document audit trail...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        AddDocumentAuditTrail(iLatestDocId, 1, AUDITTRAIL.CREATE, Now(), _DM_AUTHORID, "", "Paper Buster Import")
                        WriteLogFiles("Adding document audit trail... done", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                        'init file transfer
                        WriteLogFiles("Executing file transfer...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                        ' The data file is the .pb path with ".pb" removed, so
                        ' "C:\In\scan01.pdf.pb" becomes "C:\In\scan01.pdf". The ".pb" suffix is
                        ' added back below when the descriptor itself is moved.
                        Dim sFrom As String = Replace(_ELLERA_PBFILESARRAY.Item(j), ".pb", "")
                        WriteLogFiles("Moving files to server... started", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' Sends the data file into the current file-store folder under the
                        ' generated _DM_NEWFILENAME. Its result decides whether the backup moves
                        ' run and whether the transaction is finished as a success.
                        bValue = MoveFileToFileStore(sFrom, _DM_LATEST_FS_FOLDER, _DM_NEWFILENAME)

                        'PB Files will be moved to /ProgramData/ELLERA/Paper Buster/BACKUP/DM folder

                        If bValue Then
                            WriteLogFiles("Moving files to server... finished", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            WriteLogFiles("Backup imported files... started", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            ' One backup subfolder is chosen at the first successful file and
                            ' reused for the rest of the run, so all files imported together are
                            ' archived together. It sits under _pbFilesBackupFolder combined with
                            ' _ELLERA_BACKUPFILEPATH.
                            If sbackupfolder = "" Then
                                sbackupfolder = CheckDirectory(_pbFilesBackupFolder & _ELLERA_BACKUPFILEPATH) & Date.Now.ToString("ddmmyyyyhhmmss") & "\"
                            End If
                            WriteLogFiles("Optimising backup folder... ", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            If System.IO.Directory.Exists(sbackupfolder) = False Then
                                System.IO.Directory.CreateDirectory(sbackupfolder)
                            End If
                            WriteLogFiles("Optimising backup folder " & sbackupfolder & "... valid", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            ' this manage to remove pb file (otherwise process will reprocess the file again
                            WriteLogFiles("Backup .pb files to backup folder... started", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            ' The .pb file and its data file get the same timestamped backup name,
                            ' the .pb copy with ".pb" added. bValue is overwritten by the second
                            ' move, so only the data-file move decides the commit below.
                            bValue = MoveFileToBackupFolder(sFrom & ".pb", sbackupfolder & _ELLERA_BACKUPFILENAME & ".pb")
                            WriteLogFiles("Backup .pb files to backup folder... finished", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                            ' this manage to remove file to be imported
                            WriteLogFiles("Backup " & IO.Path.GetExtension(sFrom) & " files to backup folder... started", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            bValue = MoveFileToBackupFolder(sFrom, sbackupfolder & _ELLERA_BACKUPFILENAME)
                            WriteLogFiles("Backup " & IO.Path.GetExtension(sFrom) & " files to backup folder... finished", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        End If

                        'Finish transaction process
                        If bValue Then
                            ' The success count rises whatever CloseAndCommitConnectionForImport
                            ' returns, because its result is stored in bValue but not tested
                            ' afterwards.
                            WriteLogFiles("Finshing import process... ", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            bValue = CloseAndCommitConnectionForImport()
                            _ELLERANumberOfSuccessFiled += 1
                            WriteLogFiles("Finshing import process... finished", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        Else
                            ' the file did not reach the file store: undo its rows and count it as failed
                            _BPSSQLTRANSACTIONERROR = BPSERR.ERRTRANSACTION
                            ' When the file-store move failed, neither backup move ran. Both files
                            ' therefore stay in the input folder and are picked up again on the
                            ' next run.
                            CloseAndCommitConnectionForImport()
                            _ELLERANumberOfFailedFiled += 1
                        End If
                    End If
                Else
                    ' A .pb file that fails to parse counts as failed but is not moved. It will be
                    ' parsed again on every later run until it is corrected or removed.
                    _ELLERANumberOfFailedFiled += 1
                End If
            Next

        Catch ex As Exception
            ' An exception marks the open transaction as failed and is rethrown. The Finally
            ' closes the connection only while it is still open, so files committed earlier in the
            ' loop stay imported.
            _BPSSQLTRANSACTIONERROR = BPSERR.ERRTRANSACTION
            _BPSERR = BPSERR.ERRIMPORTDOCUMENTGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: ImportDocument" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ' if the connection has succefully been opened then it will rollback the transaction to oblivion
                If _BPSSQLConnection.State = ConnectionState.Open Then
                    CloseAndCommitConnectionForImport()
                End If
                ResetErrorStatus()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Procedure    : GetNumberOfPBFiles
    ''' Description  : get the number of pb file on desire folder
    ''' Modified date: 6.9.2010
    ''' Returns      : Integer
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNumberOfPBFiles() As Integer
        ' Rebuilds the list of .pb files in _ELLERA_PBFILESFOLDER and returns its length. With the
        ' ignore list enabled, pairs whose inner extension is listed are deleted or moved aside
        ' and left out of the list.
        Dim iNumberOfPbFiles As Integer = 0
        Dim fInfo As System.IO.FileInfo
        Dim sFileExtensionNoPB As String = ""
        Dim sFile As String = ""
        Dim bContinue As Boolean = False
        Dim sNewFilename As String = ""
        Try
            _ELLERA_PBFILESARRAY = New ArrayList
            WriteLogFiles("Getting number of .pb files ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            If System.IO.Directory.Exists(_ELLERA_PBFILESFOLDER) Then
                For Each sFile In System.IO.Directory.GetFiles(_ELLERA_PBFILESFOLDER, "*.pb")
                    WriteLogFiles("Validating .pb file " & sFile & " with 'IGNORE LIST' ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    ' remove the .pb file extension
                    sFileExtensionNoPB = System.IO.Path.GetExtension(sFile.Replace(".pb", ""))
                    If _bUseIgnoreList Then
                        '     Check if the file extension if it is proceed with the following:
                        WriteLogFiles("Validating .pb file with 'IGNORE LIST' ... detected", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        '     1. Delete the .pb file and the other file
                        If _aOfIgnoreFileExtensions.Contains(sFileExtensionNoPB) Then
                            '     2. If Backup = True, backup the .pb and other file to backup location by renaming the file
                            '          Rename Format DDMMMYYYYHHMM_FILENAME
                            If _bBackupTheFileFirst = False Then
                                Try
                                    System.IO.File.Delete(System.IO.Path.GetFullPath(sFile))
                                    WriteLogFiles(System.IO.Path.GetFullPath(sFile) & " was successfully deleted.", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                    System.IO.File.Delete(System.IO.Path.GetFullPath(sFile.Replace(".pb", "")))
                                    WriteLogFiles(System.IO.Path.GetFullPath(sFile.Replace(".pb", "")) & " was successfully deleted.", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                Catch ex As Exception
                                    Throw ex
                                End Try

                            End If
                            If _bBackupTheFileFirst = True Then
                                Try
                                    ' The new name is ddMMMyyyyHHmm, a space, then the original
                                    ' .pb name. The data file gets the same name with ".pb"
                                    ' removed, so the pair stays matched in the backup location.
                                    sNewFilename = Now.ToString("ddMMMyyyyHHmm ") & System.IO.Path.GetFileName(sFile)
                                    If _sBackupFileLocation <> "" Then
                                        System.IO.File.Move(System.IO.Path.GetFullPath(sFile), System.IO.Path.Combine(_sBackupFileLocation, sNewFilename))
                                        WriteLogFiles(System.IO.Path.GetFullPath(sFile) & " was successfully backed up to " & System.IO.Path.Combine(_sBackupFileLocation, sNewFilename), ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                        System.IO.File.Move(System.IO.Path.GetFullPath(sFile.Replace(".pb", "")), System.IO.Path.Combine(_sBackupFileLocation, sNewFilename.Replace(".pb", "")))
                                        WriteLogFiles(System.IO.Path.GetFullPath(sFile) & " was successfully backed up to " & System.IO.Path.Combine(_sBackupFileLocation, sNewFilename.Replace(".pb", "")), ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                    End If
                                Catch ex As Exception
                                    Throw ex
                                End Try
                            End If
                            bContinue = True
                        End If

                    ElseIf _bUseIgnoreList = False Then
                        WriteLogFiles("Validating .pb file with 'IGNORE LIST' ... not used", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    End If

                    '     3.	If Use ‘Ignore List = False do not do the thing in 1 and 2.

                    If _bUseIgnoreList = False Or bContinue = False Then
                        ' A file is queued only when its own extension is exactly ".pb". Each
                        ' queued file raises the count once, so the returned number always equals
                        ' the length of the list.
                        fInfo = New System.IO.FileInfo(sFile)
                        If fInfo.Extension = ".pb" Then
                            iNumberOfPbFiles += 1
                            _ELLERA_PBFILESARRAY.Add(sFile)
                        End If
                    End If

                    ' Per-file values are cleared at the end of each pass. Without this, bContinue
                    ' from an ignored file would cause the next file to be skipped.
                    fInfo = Nothing
                    sFileExtensionNoPB = ""
                    bContinue = False
                    sNewFilename = ""

                Next
            End If

            If iNumberOfPbFiles < 0 Then
                iNumberOfPbFiles = 0
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            ' Any delete or move failure is rethrown and ends the scan. The list keeps the files
            ' queued so far, but the caller never receives a count because the exception
            ' propagates.
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: GetNumberOfPBFiles" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
        Return iNumberOfPbFiles
    End Function

    ''' <summary>
    ''' Procedure    : ProcessPBFiles 2.6.9.3
    ''' Description  : Proccess pb file with inPbFile as the pb filename
    ''' Modified date: 10.8.2010
    ''' input        : inPbFile as string - filename
    ''' ReturnValue  : Boolean true or false
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ProcessPBFiles(ByVal inPbFile As String) As Boolean
        ' Parses one .pb file line by line into shared import fields. It returns True only if
        ' every line up to the first blank one was accepted. The first rejected field stores an
        ' error code and leaves the loop with False, and the Finally logs and clears that code.
        Dim bValidFile As Boolean = False
        Dim iValueLength As Integer
        Dim oFileInfo As System.IO.FileInfo
        Dim sFieldValue As String = ""
        Dim sFilingCabinet As String = ""
        Dim sFieldName As String = ""
        Dim sTemp As String
        Dim sLine As String = ""
        Dim sValue() As String

        Try
            ' Both lists and the custom-status flag are reset for each file, so values from the
            ' previous .pb file cannot leak in. Other shared fields, such as _DM_APPROVALREQUIRED,
            ' _DM_LINKDOCUMENT and _DM_FILINGCABINETID, are not reset and keep the previous file's
            ' values when their line is absent.
            _BPSPBFILESITEMSARRAY = New ArrayList
            _ELLERA_DM_EXTRAVALUEARRAY = New ArrayList
            bCustomDocStatus = False

            '1. Validate pbFiles
            If System.IO.File.Exists(inPbFile) Then
                sValue = System.IO.File.ReadAllLines(inPbFile)
                'check for new file 
                For Each sLine In sValue
                    ' Parsing stops at the first empty line, so anything after a blank line is
                    ' ignored. A file whose first line is blank returns False, because bValidFile
                    ' is never set.
                    If sLine = "" Then
                        Exit For
                    End If
                    'get current line, find the colon position 
                    sFieldName = sLine.Substring(0, 15)
                    iValueLength = sLine.Length - (sFieldName.Length + 2) 'why do we have to do that?!!
                    sFieldValue = sLine.Substring(17, iValueLength).Trim ' well it will always be +2 higher than normal e.g :a, it will be 3 or +2
                    ' The padded name is cut at its first colon and trailing spaces are removed,
                    ' so "Docname      :" becomes "Docname" before the Select Case compares it.
                    sFieldName = sFieldName.Split(":"c)(0).TrimEnd

                    Select Case sFieldName
                        Case "Docname"
                            If sFieldValue.Trim.Length <= 0 Then
                                _BPSERR = BPSERR.ERRDOCNAMEISMISSING
                                _BPSERRSTRING = "Required field ''DocName'' is missing - Import will not importing this file - correct the problem and try again"
                                bValidFile = False
                                Exit For
                            Else
                                ' The generated stored name is set here, and the later "filename"
                                ' line appends the data file's extension to it. Docname must
                                ' therefore come before filename. In the reverse order the
                                ' extension is appended to the previous value and then replaced by
                                ' a name without an extension.
                                _DM_FILENAME = sFieldValue
                                _DM_NEWFILENAME = GetUniqeFilename()
                            End If
                        Case "filename"
                            If sFieldValue.Trim.Length <= 0 Then
                                _BPSERR = BPSERR.ERRFILENAMEISMISSING
                                _BPSERRSTRING = "Required field ''filename'' is missing - Import will not importing this file - correct the problem and try again"
                                bValidFile = False
                                Exit For
                            Else
                                Try
                                    'new document require new version number
                                    If System.IO.File.Exists(sFieldValue) Then
                                        oFileInfo = New System.IO.FileInfo(sFieldValue)
                                        _DM_NEWFILENAME &= oFileInfo.Extension
                                        _DM_DOCUMENTTYPEID = GetDocumentTypeIDFromFileExtension(Replace(oFileInfo.Extension, ".", ""))
                                        _DM_DOCUMENTDATCREATED = oFileInfo.CreationTime
                                        ' The backup name is a timestamp, a dot, then the data
                                        ' file's name. Abracadabra adds ".pb" to the same name for
                                        ' the descriptor, keeping the pair side by side in the
                                        ' backup folder.
                                        _ELLERA_BACKUPFILENAME = Date.Now.ToString("ddmmyyyyhhmmss") & "." & oFileInfo.Name
                                    Else
                                        Throw New Exception("Problem processing file " & sFieldValue)
                                    End If
                                Catch ex As Exception
                                    _BPSERR = BPSERR.ERRFILENAMEISMISSING
                                    _BPSERRSTRING = "Error - " & ex.Message & " - Import will not importing this file - correct the problem and try again"
                                    bValidFile = False
                                    Exit For
                                End Try
                            End If
                        Case "Custom1"
                            If sFieldValue.Trim.Length <= 0 Then
                                _BPSERR = BPSERR.ERRCLIENTCODEISMISSING
                                _BPSERRSTRING = "Required field ''Custom1'' is missing - Import will not importing this file - correct the problem and try again"
                                bValidFile = False
                                Exit For
                            Else
                                'now we can check client code ID
                                sTemp = CheckClientCodeExists(sFieldValue)
                                If sTemp <> "" Then
                                    'Client code allowed
                                    ' no type of validation on this 
                                    WriteLogFiles("Processing file for: " & sTemp, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                Else
                                    _BPSERR = BPSERR.ERRCLIENTCODEISNOTEXIST
                                    _BPSERRSTRING = "ClientCode (''Custom1'') does not exists - Import will not importing this file - correct the problem and try again"
                                    bValidFile = False
                                    Exit For
                                End If
                                ' check client code file extension
                                _DM_CONTACTID = GetContactIdByClientCode(sFieldValue)
                                If _DM_CONTACTID = 0 Then
                                    _BPSERR = BPSERR.ERRCLIENTIDISNOTEXISTS
                                    _BPSERRSTRING = "Contact ID from ClientCode (''Custom1'') does not exists - Import will not importing this file - correct the problem and try again"
                                    bValidFile = False
                                    Exit For
                                End If
                            End If
                        Case "Custom2"
                            If sFieldValue.Trim.Length <= 0 Then
                                _BPSERR = BPSERR.ERRFILINGCABINETISMISSING
                                _BPSERRSTRING = "Required field ''Custom2'' is missing - Import will not importing this file - correct the problem and try again"
                                bValidFile = False
                                Exit For
                            Else
                                'should we check the content here?
                                If CheckFilingCabinetExists(sFieldValue) Then
                                    sFilingCabinet = sFieldValue
                                    WriteLogFiles("Importing to filing cabinet: " & sFilingCabinet, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                Else
                                    _BPSERR = BPSERR.ERRFILINGCABINETISNOTEXIST
                                    _BPSERRSTRING = "Filing Cabinet (''Custom2'') does not exists - Import will not importing this file - correct the problem and try again"
                                    bValidFile = False
                                    Exit For
                                End If
                                _DM_FILINGCABINETID = GetFilingCabinetIDByName(sFieldValue).ToString
                                If _DM_FILINGCABINETID = "" Then
                                    _BPSERR = BPSERR.ERRFILINGCABINETIDISNOTEXISTS
                                    _BPSERRSTRING = "Filing Cabinet ID from (''Custom2'') does not exists - Import will not importing this file - correct the problem and try again"
                                    bValidFile = False
                                    Exit For
                                End If
                            End If

                        Case "DocStatus"
                            ' Once a "documentstatus/..." Custom value has set bCustomDocStatus,
                            ' any later DocStatus line is ignored, while an earlier DocStatus line
                            ' is simply overwritten by it. An empty DocStatus falls back to
                            ' COMPLETE.
                            If Not bCustomDocStatus Then
                                If sFieldValue <> "" Then
                                    _ELLERA_DOCUMENTSTATUS = sFieldValue.Trim
                                Else
                                    _ELLERA_DOCUMENTSTATUS = DOCUMENTSTATUS.COMPLETE
                                End If
                            End If

                        Case Else
                            ' Fields named Custom followed by a number above 2 carry "kind/value"
                            ' pairs. The known kinds (assignment, approvalrequired,
                            ' documentstatus, linkdocument) set shared fields, and any other kind
                            ' is looked up as a filing cabinet extra value. Empty values are
                            ' skipped, but a non-empty value without a separator rejects the file.
                            If sFieldName.Contains("Custom") Then
                                sTemp = Replace(sFieldName, "Custom", "")

                                ' The text after "Custom" is compared with 2 by late-bound numeric
                                ' conversion. "Custom10" gives 10 and qualifies, "Custom2" does
                                ' not, and a name such as "CustomX" throws a conversion error that
                                ' ends in the outer Catch.
                                If sTemp > 2 Then
                                    'Ignore first two vars, because that Client-code and filingcabinet 
                                    If sFieldValue <> "" Then
                                        ' Reusing sValue for the split parts does not disturb the
                                        ' enclosing For Each. That loop took its enumerator from
                                        ' the original line array when it started.
                                        sValue = sFieldValue.Split("/"c, "\"c)
                                        If sValue.Count > 1 Then
                                            Select Case LCase(sValue(0))
                                                Case "assignment"
                                                    'create the require assignment 
                                                    _DM_ASSIGNMENTTYPEID = GetAssignmentTypeIdByName(sValue(1))
                                                    ' A positive assignment type ID is kept in
                                                    ' _DM_ASSIGNMENTTYPEID for later use. Zero or a
                                                    ' negative ID rejects the whole file.
                                                    If _DM_ASSIGNMENTTYPEID > 0 Then
                                                        'require storing in assignment link table aswell as document list assignment
                                                    Else
                                                        _BPSERR = BPSERR.ERRDOCUMENTASSIGNMENTMISSING
                                                        _BPSERRSTRING = "There is a problem with Assignment Type on field" & sFieldName & " - Import will not importing this file - correct the problem and try again"
                                                        bValidFile = False
                                                        Exit For
                                                    End If

                                                Case "approvalrequired"
                                                    ' Only "Y" or "YES", in any letter case, sets
                                                    ' approval to 1. Every other value, including
                                                    ' "true", sets 0.
                                                    If UCase(sValue(1)) = "Y" Or UCase(sValue(1)) = "YES" Then
                                                        _DM_APPROVALREQUIRED = 1
                                                    Else
                                                        _DM_APPROVALREQUIRED = 0
                                                    End If
                                                    WriteLogFiles("Approval Required: " & sValue(1), ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                Case "documentstatus"
                                                    If sValue(1) <> "" Then
                                                        _ELLERA_DOCUMENTSTATUS = sValue(1).Trim
                                                        bCustomDocStatus = True
                                                    End If
                                                Case "linkdocument"
                                                    If UCase(sValue(1)) = "Y" Or UCase(sValue(1)) = "YES" Then
                                                        _DM_LINKDOCUMENT = 1
                                                    Else
                                                        _DM_LINKDOCUMENT = 0
                                                    End If
                                                Case Else
                                                    'Check if the cabinet has extra value of with this one?
                                                    Dim sValueId As String = GetExtraValueId(sFieldValue, _DM_FILINGCABINETID)
                                                    If sValueId = "" Then
                                                        _BPSERR = BPSERR.ERREXTRAFILINGCABINETNOTEXISTS
                                                        _BPSERRSTRING = "There is a problem with Filing Cabinet extra field on field" & sFieldName & " - Run 'exec [DM_pGetFilingCabinetExtraFields] " & _DM_FILINGCABINETID & "' on DM server for more information - Import will not importing this file - correct the problem and try again"
                                                        bValidFile = False
                                                        Exit For
                                                    Else
                                                        _ELLERA_DM_EXTRAVALUEARRAY.Add(sValueId)
                                                    End If
                                            End Select
                                        Else
                                            _BPSERR = BPSERR.ERREXTRAFILINGCABINETNOTEXISTS
                                            _BPSERRSTRING = "There is a problem with Filing Cabinet extra field on field" & sFieldName & " - The Field missing a value - Import will not importing this file - correct the problem and try again"
                                            bValidFile = False
                                            Exit For
                                        End If
                                    End If

                                End If
                            End If

                    End Select
                    ' Each accepted line adds one entry to _BPSPBFILESITEMSARRAY, with an empty
                    ' value stored as the placeholder "bpsnovalue" so positions still follow the
                    ' line order. bValidFile is set True after every line, so the result only
                    ' shows whether the loop finished without an early exit.
                    If sFieldValue.Trim.Length <= 0 Then
                        sFieldValue = "bpsnovalue"
                    End If
                    _BPSPBFILESITEMSARRAY.Add(sFieldValue)
                    bValidFile = True
                Next
                ' Returning from inside the Try still runs the Finally. A .pb file that no longer
                ' exists skips this block and reaches the final Return with False.
                Return bValidFile

            End If

        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: ProcessPBFiles" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
        Return bValidFile
    End Function

#End Region
#End Region

#Region "Configuration Properties"
    ''' <summary>
    ''' Procedure    : SetPBFilesBackupFolder
    ''' Description  : setup the destination for PBFiles backup folder
    ''' Modified date: 23.3.2010
    ''' Input        : inPath As String - new PBFiles backup path
    ''' </summary>
    ''' <remarks></remarks>
    Sub SetPBFilesBackupFolder(ByVal inPath As String) Implements ComInterface.SetPBFilesBackupFolder
        ' Creates the folder when it is missing, so PBFILESBACKUPSFOLDER always names an existing
        ' directory. A creation failure, such as a bad path or missing rights, is recorded, logged
        ' and rethrown to the COM caller.
        Try
            If System.IO.Directory.Exists(inPath) Then
                PBFILESBACKUPSFOLDER = CheckDirectory(inPath)
            Else
                System.IO.Directory.CreateDirectory(inPath)
                PBFILESBACKUPSFOLDER = CheckDirectory(inPath)
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: SetPBFilesBackupFolder" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Procedure    : SetPBLogFolder
    ''' Description  : use to setup import logfiles name/folder path
    ''' Modified date: 23.3.2010
    ''' Input        : inPath As String
    ''' </summary>
    ''' <remarks></remarks>
    Sub SetPBLogFolder(ByVal inPath As String) Implements ComInterface.SetLogFolder
        ' Unlike the backup setter, this one never creates the folder. A path that does not exist
        ' is ignored without any error, and LOGFILEFOLDER keeps its previous value.
        Try
            If System.IO.Directory.Exists(inPath) Then
                LOGFILEFOLDER = CheckDirectory(inPath)
            End If
        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: SetPBLogFolder" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
    End Sub
#End Region

#Region "Procedures / Sub Routines"


    ''' <summary>
    ''' Procedure    : LoadConfigurationVariables
    ''' Description  : load configuration from DM server to make sure value is up to date on the server
    ''' Modified date: 20.7.2010
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadConfigurationVariables()
        Dim bHasSettingsFile As Boolean = False

        ' These three file-store values come from the server configuration and are the ones
        ' Abracadabra compares, increments and writes back. They are reloaded before every batch.
        ' An empty latest-folder value stops the import, because documents and files would have no
        ' target folder.
        Try
            ' this is important, dont mess with them values here
            ' max number of files
            _DM_MAXIMUM_NUMBER_OF_FILES = GetDMConfigurationValue("DM_MAXIMUM_NUMBER_OF_FILES")
            ' current number of files
            _DM_CURRENT_FILES_COUNT = GetDMConfigurationValue("DM_CURRENT_FILES_COUNT")
            ' most current root folder for file storage
            _DM_LATEST_FS_FOLDER = GetDMConfigurationValue("DM_LATEST_FS_FOLDER")
            If _DM_LATEST_FS_FOLDER = "" Then
                Throw New Exception("DM_LATEST_FS_FOLDER configuration is empty, please consult MYOB AE Consultant to rectify this problem - Exiting Import process")
            End If

            ' fs mode
            _DM_FILESTORE_MODE = GetFileStoreValue("DMFileStoreType")
            ' DM FileStore
            _DM_FILESTORE = GetFileStoreValue("DMFileStore")
            ' DM FileStore Server
            _DM_FILESTORE_SERVER = GetFileStoreValue("DMFileStoreServer")
            ' DM FileStore Port
            _DM_FILESTORE_PORT = GetFileStoreValue("DMFileStoreServerPort")

            ' Only the file-store location is required. Mode, server and port may come back empty
            ' without stopping the run.
            If _DM_FILESTORE = "" Then
                Throw New Exception("DM_FILESTORE configuration is empty, please consult MYOB AE Consultant to rectify this problem - Exiting Import process")
            End If

            ' This is the folder that ELLERA server put all the PBFiles to import them
            _ELLERA_PBFILESFOLDER = GetPBFilesPath()
            WriteLogFiles("PBFiles folder for processing: " & _ELLERA_PBFILESFOLDER, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

            'Validate if PBConfig.xml exists on C:\ProgramData\ELLERA folder
            DEFAULTSETTINGPATH = IO.Path.Combine(DEFAULTLOGFOLDER, GetOtherSettingsFilename)
            WriteLogFiles("Validating other settings for processing in ... " & DEFAULTSETTINGPATH, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            bHasSettingsFile = System.IO.File.Exists(DEFAULTSETTINGPATH)
            If bHasSettingsFile = False Then
                'Log if PBConfig.xml not found in the default folder
                ' Validating if PBConfig.xml exists on Assembly Location (C:\Program Files(x86)\MYOB\Knowledge Management\Document Manager
                WriteLogFiles("Settings for processing in ... " & DEFAULTSETTINGPATH & " ... not found", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                DEFAULTSETTINGPATH = IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), GetOtherSettingsFilename)
                WriteLogFiles("Validating other settings for processing in ... " & DEFAULTSETTINGPATH, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                bHasSettingsFile = System.IO.File.Exists(DEFAULTSETTINGPATH)
                If bHasSettingsFile = False Then
                    'Log if -pbsettings not found in Assembly Location (C:\Program Files(x86)\MYOB\Knowledge Management\Document Manager
                    WriteLogFiles("Settings for processing in ... " & DEFAULTSETTINGPATH & " ... not found", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                End If
            End If
            If bHasSettingsFile Then
                WriteLogFiles("Other settings for processing ...validated", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                WriteLogFiles("Loading other settings for processing ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                ' _bOtherSettingsExists is set only after a successful load and is never cleared
                ' in this method. Once True, it stays True for later runs in the same process.
                If LoadOtherSettings(DEFAULTSETTINGPATH) Then
                    _bOtherSettingsExists = True
                End If
            Else
                WriteLogFiles("Other settings for processing ...not used", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            End If

        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: PrepareConfiguration" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Procedure    : CheckMYOBConfigPath
    ''' Description  : This procedure make sure the ELLERA program can connect to MYOBAE - having valid connections
    ''' Modified date: 3.10.2011
    ''' Returns      : bool - return true if user can be connected to the server
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckMYOBConfigPath() As Boolean
        Dim sMyobaeconnectionString As String = ""

        Try
            ' The connection string found by GetMYOBAEConfiguration is saved to the statistics INI
            ' under CurrentConnections. InitilisedComponents reads it back at the start of the
            ' next call. A missing configuration throws instead of returning False.
            If GetMYOBAEConfiguration() Then
                sMyobaeconnectionString = MYOBAECONNECTIONSTRING
                INIWrite(_sAssemblyPath, "Default", "CurrentConnections", sMyobaeconnectionString)
            Else
                Throw New Exception("MYOB AE configuration path not found, please check if MYOB AE is installed on this machine")
            End If
            If sMyobaeconnectionString <> "" Then
                Return True
            End If

        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: CheckMYOBConfigPath" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
        ' Reached only when configuration was found but its connection string was empty.
        Return False
    End Function

    ''' <summary>
    ''' Procedure    : RunDMValidation
    ''' Description  : Call this procedure to run the DM validation function
    ''' Modified date: 14.9.2010
    ''' Input        : inPathToValidate - folder to validate
    '''   inBackuppath - backup path
    '''   inRootPath - root path need to trim
    ''' Returns      : bool - false
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RunDMValidation(ByVal inPathToValidate As String, _
                                    ByVal inBackuppath As String, _
                                    ByVal inRootPath As String) As Boolean Implements ComInterface.RunDMValidation

        ' Walks every collected file, reads the client code and profile folders from its path
        ' relative to inRootPath, and looks up the matching document. The local copy is archived
        ' to inBackuppath when the server copy is missing or matches. Folders left empty are then
        ' deleted. The return value is always False; results are read through
        ' GetNumberOfValidatedFiles and GetNumberOfFailedValidatedFiles.
        Dim dStartTime As Date = Now()
        Dim sFilePath As String = ""
        Dim sNewFilepath As String = ""
        'Loop out the folder
        Dim i As Integer = 1
        Dim j As Integer
        Dim iLoop As Integer = 0
        Dim iLastposition As Integer = 0
        Dim sDateModified As String = ""
        Dim sConstructString As String = ""
        Dim sBackupfolder As String = ""
        Dim sLastString As String = ""
        Dim sServerFilePath As String = ""
        Dim iLoopBack As Integer = 0
        Dim iMatchedFolders As Integer = 0
        Dim oArray() As System.Data.DataRow
        Dim oDs As DataSet
        Dim oTable As DataTable
        Dim sSort As String = ""
        Dim sFilter As String = ""
        Dim oRoots() As String
        Dim iEndCount As Integer = 0
        'when false not delete when true delete
        Dim bTakeAction As Boolean = False
        Dim sFileName As String = ""
        Dim iFileInFolder As Integer = 0
        Dim oAddFile As System.IO.FileInfo
        Dim oFileInfo As System.IO.FileInfo
        Dim oServerFileInfo As System.IO.FileInfo
        Dim tsElapsedTime As TimeSpan
        Dim sElapsedTime As String
        Try
            ' Both counters are read by the two getter methods and are reset at the start, so they
            ' always describe the most recent validation run only.
            iNumberOfFailedValidated = 0
            iNumberOfValidated = 0
            dStartTime = Now()

            ' start log file creation
            PrepareLogFiles(CheckDirectory(_sDefaultLogFolder) & ELLERA_DMVALIDATION)

            'start write log file
            WriteLogFiles("Paper Buster - MYOB AE Validation v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.MajorRevision, ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            WriteLogFiles("Validation routine started", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)

            'collect all files
            Call CollectAllFilesFromDirectory(inPathToValidate)

            ' The file list has already been collected into _aPBFilesList at this point, so the
            ' folder scan happens even when the database check below fails.
            WriteLogFiles("Checking configuration data ...", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)

            ' A False from CheckMYOBConfigPath does not stop validation, and the loop still runs.
            ' A thrown error aborts the run through the outer Catch, which records ERRDMVALIDATION
            ' without rethrowing.
            If CheckMYOBConfigPath() Then
                WriteLogFiles("Configuration data found ", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                WriteLogFiles("Connecting to MYOBAE database ...", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                Try
                    If TestConnection("") Then
                        WriteLogFiles("Connection to MYOBAE database established", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                    End If
                Catch ex As Exception
                    WriteErrorLog(ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.VALIDATOR)
                    WriteErrorLog("Connection to MYOBAE database is not established", ERRORTYPE.ERRORS, LOGFILETYPES.VALIDATOR)
                    Throw New Exception("Connection to MYOBAE database is not established")
                End Try
            End If

            WriteLogFiles("Collecting all files on PBFiles folder", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            If _aPBFilesList.Count > 0 Then
                WriteLogFiles("Total file collected: " & NUMBEROFPBFILES.ToString, ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                WriteLogFiles("Starting validation process ... please wait", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                ' One Try wraps the whole loop, so an exception on any file stops validation of
                ' the remaining files. The error is logged, and the empty-folder clean-up below
                ' still runs.
                Try
                    For Each sFilePath In _aPBFilesList
                        WriteLogFiles("Validating file " & i & " of " & _aPBFilesList.Count, ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                        'Check if the file is valid for processing
                        oFileInfo = New System.IO.FileInfo(sFilePath)
                        WriteLogFiles("Validating file " & oFileInfo.Name & " with attribute(s): " & sFilePath.Replace(inRootPath, "").Replace(oFileInfo.Name, ""), ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)

                        'Validate path
                        oRoots = sFilePath.Replace(inRootPath, "").Split("\"c, "/"c)
                        iEndCount = UBound(oRoots)
                        ' A client code with no contact is only logged. The document lookup below
                        ' still runs with whatever text this call returned.
                        sConstructString = GetContactIdByClientCode(oRoots(0))
                        If sConstructString <> "" Then
                            WriteLogFiles("Contact ID:" & sConstructString & " found", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                        Else
                            WriteLogFiles("Contact ID not found", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                        End If

                        ' Collecting data based on clientcode
                        oDs = GetDocumentForValidation(oFileInfo.Name.Replace(oFileInfo.Extension, ""), sConstructString)
                        ' The document was looked up by the file name without its extension, so
                        ' "a.pdf" becomes "a". The match count and new path are reset here for
                        ' each file.
                        iMatchedFolders = 0
                        sNewFilepath = ""
                        sBackupfolder = ""

                        'search for folder
                        If oDs IsNot Nothing Then
                            WriteLogFiles("Validating attribute(s) ... please wait", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)

                            oTable = oDs.Tables("Documents")
                            sSort = "DocumentID" & " DESC"
                            'the search can be done by filingcabinet and client code
                            For j = 1 To oRoots.Count - 1
                                ' Segments from index 1 on are matched, and the one equal to the
                                ' file name is skipped. A segment counts when any row has it as
                                ' FilingCabinetName or, failing that, as value. Single quotes are
                                ' doubled so names containing apostrophes still form a valid
                                ' DataTable filter.
                                Try
                                    oArray = Nothing
                                    If oRoots(j) = oFileInfo.Name Then
                                        Continue For
                                    End If

                                    sFilter = "FilingCabinetName = '" & oRoots(j).Replace("'", "''") & "'"
                                    oArray = oTable.Select(sFilter, sSort, DataViewRowState.CurrentRows)
                                    If oArray IsNot Nothing And oArray.Length <> 0 Then
                                        iMatchedFolders += 1
                                    Else
                                        oArray = Nothing
                                        sFilter = "value = '" & oRoots(j).Replace("'", "''") & "'"
                                        oArray = oTable.Select(sFilter, sSort, DataViewRowState.CurrentRows)
                                        If oArray IsNot Nothing And oArray.Length <> 0 Then
                                            iMatchedFolders += 1
                                        End If
                                    End If
                                Catch ex As Exception
                                    WriteErrorLog("Exception thrown at: RunDMValidation-Filter" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.VALIDATOR)
                                End Try
                            Next

                            iNumberOfValidated += 1

                            ' The expected match count is the segment count minus two, for the
                            ' client code and the file name, so ACME\Tax\Letters\a.pdf needs
                            ' exactly two matches. Any other count is logged as a profile mismatch
                            ' and the file stays in place, though it is still counted as
                            ' validated.
                            If iMatchedFolders <> oRoots.Count - 2 Then
                                'Does not have same profile, report mismatch
                                WriteLogFiles("File " & oFileInfo.Name & " with profile " & sFilePath.Replace(inRootPath, "").Replace(oFileInfo.Name, "") & " cannot be found in Document Manager, Reason: profile NOT the same - validation skipped - FILE NOT REMOVED", ERRORTYPE.INFORMATION, LOGFILETYPES.VALIDATOR)
                            ElseIf iMatchedFolders = oRoots.Count - 2 Then
                                'Compare the file itselft
                                sLastString = oTable.Rows(0).Item("DateCreated").ToString
                                ' The comparison reads oTable.Rows(0), the first row in the order
                                ' the dataset delivered. The sorted arrays returned by Select are
                                ' used only to count matches.
                                sDateModified = oTable.Rows(0).Item("DateModified").ToString
                                sServerFilePath = oTable.Rows(0).Item("FilePath").ToString
                                System.Console.WriteLine(sServerFilePath)
                                ' A file is archived when the server path no longer exists, or
                                ' when it exists and CompareFiles reports equal content. The date
                                ' test sets bTakeAction first, but CompareFiles always overwrites
                                ' it, so content decides. When both date columns are empty, the
                                ' server file merely existing allows archiving.
                                If IO.File.Exists(sServerFilePath) Then
                                    bTakeAction = True
                                    oServerFileInfo = New System.IO.FileInfo(sServerFilePath)
                                    If sLastString <> "" Or sDateModified <> "" Then
                                        If oFileInfo.LastWriteTime.ToString("dd-MMM-yyyy hh:mm:ss tt") = sDateModified And oFileInfo.CreationTimeUtc.ToString("dd/MMM/yyyy hh:mm:ss tt") = sLastString Then
                                            ' file is the same
                                            bTakeAction = True
                                        Else
                                            bTakeAction = False
                                        End If
                                        'compare tne content
                                        If CompareFiles(oFileInfo.FullName, sServerFilePath) Then
                                            'the content is the same we can delete the file
                                            bTakeAction = True
                                        Else
                                            bTakeAction = False
                                        End If
                                    End If
                                Else
                                    ' file dont exists on server, delete it
                                    bTakeAction = True
                                End If

                                If bTakeAction Then
                                    'move backup file

                                    If IO.Directory.Exists(inBackuppath) Then
                                        ' The archive target is inBackuppath, then a folder named
                                        ' from Date.Now, then the Windows user name, each created
                                        ' on demand. The timestamp is rebuilt for every file. If
                                        ' inBackuppath does not exist, sBackupfolder stays empty.
                                        If IO.Directory.Exists(CheckDirectory(inBackuppath) & Date.Now.ToString("ddmmyyyyhhmm")) = False Then
                                            System.IO.Directory.CreateDirectory(CheckDirectory(inBackuppath) & Date.Now.ToString("ddmmyyyyhhmm"))
                                        End If
                                        If IO.Directory.Exists(CheckDirectory(CheckDirectory(inBackuppath) & Date.Now.ToString("ddmmyyyyhhmm")) & System.Environment.UserName) = False Then
                                            System.IO.Directory.CreateDirectory(CheckDirectory(CheckDirectory(inBackuppath) & Date.Now.ToString("ddmmyyyyhhmm")) & System.Environment.UserName)
                                        End If
                                        sBackupfolder = CheckDirectory(CheckDirectory(inBackuppath) & Date.Now.ToString("ddmmyyyyhhmm")) & System.Environment.UserName
                                    End If

                                    ' The client code and profile folders are recreated under the
                                    ' backup folder one segment at a time, stopping before the
                                    ' file name, so the archive mirrors the relative path.
                                    iLastposition = UBound(oRoots) - 1
                                    For iLoop = 0 To iLastposition
                                        sNewFilepath &= CheckDirectory(oRoots(iLoop))
                                        If Not System.IO.Directory.Exists(CheckDirectory(sBackupfolder) & sNewFilepath) Then
                                            System.IO.Directory.CreateDirectory(CheckDirectory(sBackupfolder) & sNewFilepath)
                                        End If
                                    Next


                                    'we can move the file
                                    oAddFile = oFileInfo.CopyTo(CheckDirectory(sBackupfolder) & sFilePath.Replace(inRootPath, ""))
                                    ' The original is deleted only after CopyTo returns. CopyTo
                                    ' without overwrite throws when the target already exists, and
                                    ' that exception ends the whole loop through the outer Catch.
                                    If oAddFile IsNot Nothing Then
                                        oFileInfo.Delete()
                                        WriteLogFiles("File " & oFileInfo.Name & " with profile '" & sFilePath.Replace(inRootPath, "").Replace(oFileInfo.Name, "") & "' validated sucessfuly - FILE ARCHIVED", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                                    End If
                                Else
                                    WriteLogFiles("File " & oFileInfo.Name & " with profile '" & sFilePath.Replace(inRootPath, "").Replace(oFileInfo.Name, "") & "'  cannot be found in Document Manager, Reason: file NOT the same - validation skipped - FILE NOT ARCHIVED", ERRORTYPE.INFORMATION, LOGFILETYPES.VALIDATOR)
                                    WriteLogFiles("File " & oFileInfo.Name & " Created Date: " & oFileInfo.CreationTimeUtc.ToString("dd/MM/yyyy") & "  Modified Date: " & oFileInfo.LastWriteTimeUtc.ToString("dd/MM/yyyy"), ERRORTYPE.INFORMATION, LOGFILETYPES.VALIDATOR)
                                End If
                            End If
                        Else
                            ' Only a file whose lookup returned no dataset counts as failed. A
                            ' profile mismatch or differing content is logged but counted as
                            ' validated.
                            iNumberOfFailedValidated += 1
                        End If
                        i += 1
                    Next

                Catch ex As Exception
                    _BPSERR = BPSERR.ERRDMVALIDATION
                    _BPSERRSTRING = ex.Message
                    WriteErrorLog("Exception thrown at: RunDMValidation, File handles" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.VALIDATOR)
                End Try
                'if file failpath routine
                ResetErrorStatus()

                ' this is to clean all directory using a reverse loop (so it can both made sure
                ' that empty paths can be deleted)
                WriteLogFiles("Optimising directory, please wait ....", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                ' The clean-up walks the same list again, starting at each file's folder and
                ' climbing one level per step. A folder is deleted only when it contains no files.
                ' A folder that still has files or subfolders ends that file's climb, either by
                ' staying in place or through the swallowed exception.
                For Each sFilePath In _aPBFilesList
                    'clean empty folder with the pb files
                    Try
                        sFileName = New System.IO.FileInfo(sFilePath).Name

                        sConstructString = New System.IO.FileInfo(sFilePath).DirectoryName
                        sLastString = Replace(sFilePath, inRootPath, "").Replace(sFileName, "")
                        oRoots = sLastString.Split("\"c, "/"c)
                        WriteLogFiles("Optimising directory..." & sConstructString, ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
                        For iLoopBack = UBound(oRoots) - 1 To LBound(oRoots, 1) Step -1
                            iFileInFolder = System.IO.Directory.GetFiles(sConstructString).Count
                            If iFileInFolder = 0 Then
                                System.IO.Directory.Delete(sConstructString)
                                ' Climbing one level removes a separator plus the current segment
                                ' from the path text. For "ACME\Tax\Letters\" the split leaves an
                                ' empty final entry, so the loop starts at index UBound − 1
                                ' (Letters) and works back to ACME.
                                sConstructString = sConstructString.Replace(IO.Path.DirectorySeparatorChar & oRoots(iLoopBack), "")
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                Next

            Else
                WriteLogFiles("No file(s) to validate, application now existing...", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            End If
        Catch ex As Exception
            ' Outer errors are recorded but not rethrown, so a COM caller never receives an
            ' exception from validation. Failures show only in the log and the counters.
            _BPSERR = BPSERR.ERRDMVALIDATION
            _BPSERRSTRING = ex.Message
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: RunDMValidation" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.VALIDATOR)
                ResetErrorStatus()
            End If
            tsElapsedTime = Now.Subtract(dStartTime)
            sElapsedTime = tsElapsedTime.Hours & " hrs  " & tsElapsedTime.Minutes & " min  " & tsElapsedTime.Seconds & " sec  " & tsElapsedTime.Milliseconds & " msec"
            WriteLogFiles("Validation routine finished - HAVE A GOOD DAY!", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            WriteLogFiles("Elapsed time " & vbTab & sElapsedTime, ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            WriteLogFiles("validated: " & iNumberOfValidated & vbTab & " - Failed: " & iNumberOfFailedValidated, ERRORTYPE.LOG, LOGFILETYPES.VALIDATOR)
            LockedLogFileValidationAndShow()
        End Try

        ' Always False, whatever happened during validation.
        Return False
    End Function

    ''' <summary>
    ''' Procedure    : GetNumberOfValidatedFiles
    ''' Description  : Get number of file been successfully validated
    ''' Modified date: 14.9.2010
    ''' Returns      : Integer value of successful validated (number of files)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNumberOfValidatedFiles() As Integer Implements ComInterface.GetNumberOfValidatedFiles
        ' Reflects the most recent RunDMValidation call in this process. It includes files with a
        ' profile mismatch, because the counter rises before the profile test.
        Return iNumberOfValidated
    End Function

    ''' <summary>
    ''' Procedure    : GetNumberOfFailedValidatedFiles
    ''' Description  : Get number of file which been failed to validated
    ''' Modified date: 14.09.2010
    ''' Returns      : Integer value of unsuccessful validated (number of files)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNumberOfFailedValidatedFiles() As Integer Implements ComInterface.GetNumberOfFailedValidatedFiles
        ' Counts only files whose document lookup returned no dataset in the most recent
        ' validation run.
        Return iNumberOfFailedValidated
    End Function

    ''' <summary>
    ''' Procedure    : AssemblyVersion
    ''' Description  : provide the assembly version
    ''' Modified date: 14.9.2010
    ''' Returns      : string value of dll version number/string
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AssemblyVersion() As String Implements ComInterface.AssemblyVersion
        Dim oAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim oVersionAttribute As System.Reflection.AssemblyFileVersionAttribute

        ' Reads AssemblyFileVersionAttribute, which can differ from the assembly version used in
        ' the log headers. If the attribute is absent, the cast yields Nothing and reading Version
        ' throws NullReferenceException.
        oVersionAttribute = CType(System.Attribute.GetCustomAttribute(oAssembly, GetType(System.Reflection.AssemblyFileVersionAttribute)), System.Reflection.AssemblyFileVersionAttribute)
        Return oVersionAttribute.Version
    End Function

#End Region

#Region "Sharepoint"


    ''' <summary>
    ''' Uploads one local file through ClientContxt and returns "SP200" on success, or an SP code or
    ''' error text otherwise. With inFiletoRoot the file goes to the library root; otherwise it goes
    ''' to inDocumentDestinationPath, whose missing folders are created one by one unless
    ''' inSuppressFolderCreations is set. Afterwards the file is checked in when needed and given
    ''' its moderation status.
    ''' </summary>
    Public Function CloudMeWithChesee(inDocumentPath As String, inDocumentDestinationPath As String, inFiletoRoot As Boolean, inSuppressFolderCreations As Boolean) As String Implements ComInterface.CloudMeWithChesee
        CloudMeWithChesee = ""

        Try
            If sCustomRootFolder = "" Then
                sCustomRootFolder = "Documents"
            End If

            ' Both paths must be non-empty. Otherwise the whole block is skipped and "SP400" is
            ' returned.
            If inDocumentPath <> "" And inDocumentDestinationPath <> "" Then
                Dim olistItem As ListItem
                Dim oTargetFolder As Microsoft.SharePoint.Client.Folder = Nothing
                Dim oSubFolder As FolderCollection = Nothing
                Dim sFolderStringCollection() As String
                Dim oFileToUpload As File = Nothing
                ' first check if file to be uploaded or source file actually existis
                ' the way Sharepoint work is that if it cant find the document to be uploade 
                ' instead it will blank the file to be uploaded, therefore we will get 
                ' rubish when the source file is missing

                Dim oWeb As Microsoft.SharePoint.Client.Web
                Dim oFileInfo As System.IO.FileInfo = Nothing
                Dim bMore As Boolean = True
                Dim oDocumentLibrary As Microsoft.SharePoint.Client.List

                ' ClientContxt must be set up before this call. Without it the user sees a message
                ' box and that text is returned. Because it is not "SP200", CookTheMeatPad counts
                ' the file as failed.
                If ClientContxt Is Nothing Then
                    WriteLogFiles("Client Context is not initialized", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                    MsgBox("Client Context is not initialized", MsgBoxStyle.Critical, "Object not initialized")
                    Return "Client Context is not initialized"
                End If
                Try
                    ' The FileInfo constructor does not check that the file exists. A missing
                    ' source file surfaces later as a FileNotFoundException from ReadAllBytes,
                    ' which the handlers at the end of this block catch.
                    oFileInfo = New System.IO.FileInfo(inDocumentPath)
                Catch ex As Exception
                    WriteLogFiles("There is problem with document you are trying to upload", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                    MsgBox("There is problem with document you are trying to upload", MsgBoxStyle.Critical, "Document error")
                    Return "There is problem with document you are trying to upload"
                End Try

                Try
                    sFolderStringCollection = inDocumentDestinationPath.Split(aSplitParameters)
                    If sFolderStringCollection.Count < 0 Then
                        WriteLogFiles("Document destination path is not valid", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                        MsgBox("Document destination path is not valid", MsgBoxStyle.Critical, "Document destination error")
                        Return "Document destination path is not valid"
                    End If
                Catch ex As Exception
                    WriteLogFiles("There is problem with document destination you are trying to upload to", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                    MsgBox("There is problem with document destination you are trying to upload to", MsgBoxStyle.Critical, "Document destination error")
                    Return "There is problem with document destination you are trying to upload to"
                End Try

                Try
                    oWeb = ClientContxt.Web
                    ' The whole file is read into memory once for the buffered path, even if the
                    ' stream path is taken later. The same FileCreationInformation is reused for
                    ' the numbered-name retries, with only its Url changed.
                    Dim fCreationInfo As New FileCreationInformation()
                    fCreationInfo.Content = System.IO.File.ReadAllBytes(inDocumentPath)
                    fCreationInfo.Url = oFileInfo.Name
                    ' The root branch loops on bMore so the retry handlers can end it. Each normal
                    ' path through the body clears bMore, so the body usually runs once.
                    If inFiletoRoot Then
                        ' get list
                        While bMore
                            'upload the file
                            Try
                                ' Files larger than 3145728 bytes (3 × 1024 × 1024) are sent from
                                ' an open FileStream through ContentStream instead of a byte
                                ' array. Overwrite is True on this path, so a same-named file is
                                ' replaced. The buffered path leaves Overwrite at its default and
                                ' relies on the name-clash handler instead.
                                If oFileInfo.Length > 3145728 Then
                                    'use stream
                                    Try
                                        Dim bStreamWorking As Boolean = True
                                        Dim iStreamFailures As Integer = 0

                                        ' Use ... Using to automate the dispose part of memory allocation for file stream
                                        WriteLogFiles("Uploading using SaveBinaryDirect .... please wait", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)


                                        Using oStreamFile As New System.IO.FileStream(inDocumentPath, IO.FileMode.Open)
                                            bStreamWorking = True
                                            iStreamFailures = 0
                                            While bStreamWorking
                                                Try
                                                    ' The library root folder is loaded before the add
                                                    ' so its ServerRelativeUrl can be logged. The add is
                                                    ' queued only while iStreamFailures is 0, and the
                                                    ' following ExecuteQuery sends it.
                                                    oDocumentLibrary = oWeb.Lists.GetByTitle(sCustomRootFolder)
                                                    ClientContxt.Load(oDocumentLibrary.RootFolder)
                                                    ClientContxt.ExecuteQuery()
                                                    WriteLogFiles("Uploading file to: ... " & oDocumentLibrary.RootFolder.ServerRelativeUrl & "/" & Replace(inDocumentPath, "\", "/") & "/" & oFileInfo.Name, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                    If iStreamFailures = 0 Then
                                                        Dim oStreamCreationInfo As New FileCreationInformation()

                                                        oStreamCreationInfo.ContentStream = oStreamFile
                                                        oStreamCreationInfo.Url = System.IO.Path.GetFileName(oFileInfo.Name)
                                                        oStreamCreationInfo.Overwrite = True
                                                        WriteLogFiles("Uploading file " & oStreamCreationInfo.Url & " ....", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                        oFileToUpload = oDocumentLibrary.RootFolder.Files.Add(oStreamCreationInfo)
                                                        ClientContxt.Load(oFileToUpload)
                                                    End If
                                                    ClientContxt.ExecuteQuery()
                                                    WriteLogFiles("Uploading file to: ... " & oDocumentLibrary.RootFolder.ServerRelativeUrl & "/" & Replace(inDocumentPath, "\", "/") & "/" & oFileInfo.Name & " ... done", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                    CloudMeWithChesee = "SP200"
                                                    bMore = False
                                                    bStreamWorking = False
                                                    ' Exit Try leaves the Try, and with bStreamWorking
                                                    ' False the While ends. A failure also clears
                                                    ' bStreamWorking, so the stream path makes a single
                                                    ' attempt, and a failed attempt leaves the return
                                                    ' value at "".
                                                    Exit Try
                                                Catch ex As Exception
                                                    WriteLogFiles("Upload failed ... error: " & ex.Message, -1, LOGFILETYPES.IMPORTER)
                                                    bStreamWorking = False
                                                    iStreamFailures = iStreamFailures + 1
                                                End Try

                                            End While
                                            ' this will close the file stream automatically after leaving the using block...
                                        End Using

                                        bMore = False
                                        Continue While

                                    Catch ex As Exception
                                        bMore = False
                                        Continue While
                                    End Try
                                Else
                                    'use buffer
                                    WriteLogFiles("Optimising document listing...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                    oDocumentLibrary = oWeb.Lists.GetByTitle(sCustomRootFolder)
                                    ClientContxt.Load(oDocumentLibrary.RootFolder)
                                    ClientContxt.ExecuteQuery()
                                    WriteLogFiles("Upload file to root directory...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                    oFileToUpload = oDocumentLibrary.RootFolder.Files.Add(fCreationInfo)
                                    ClientContxt.Load(oFileToUpload)
                                    ClientContxt.ExecuteQuery()
                                    If oFileToUpload IsNot Nothing Then
                                        WriteLogFiles("Upload file to root directory... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                        bMore = False
                                        CloudMeWithChesee = "SP200"
                                    End If
                                End If
                            Catch ex As ServerException
                                ' For the single server error code tested here, the upload is
                                ' retried under a numbered name built from the text before the
                                ' first dot, so "scan.v2.pdf" becomes "scan(1).pdf", then
                                ' "scan(2).pdf". Retrying continues only while each attempt fails
                                ' with that same code. Any other failure ends the loop with its
                                ' message as the result.
                                Dim bNameTaken As Boolean = True
                                Dim iCopyNumber As Integer = 1
                                WriteLogFiles("Problem Upload file trying level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                If ex.ServerErrorCode = -2130575257 Then
                                    While bNameTaken
                                        Try
                                            WriteLogFiles("Uploading file already exists, adding new copy using level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                            fCreationInfo.Url = oFileInfo.Name.Split("."c)(0) & "(" & iCopyNumber & ")" & oFileInfo.Extension
                                            WriteLogFiles("Uploading file " & fCreationInfo.Url & " using level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                            oFileToUpload = oDocumentLibrary.RootFolder.Files.Add(fCreationInfo)
                                            ClientContxt.Load(oFileToUpload)
                                            ClientContxt.ExecuteQuery()
                                            If oFileToUpload IsNot Nothing Then
                                                WriteLogFiles("Uploading file " & fCreationInfo.Url & " using level 2... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                bMore = False
                                            End If
                                            bNameTaken = False
                                            CloudMeWithChesee = "SP200"
                                        Catch ex2 As Exception
                                            WriteLogFiles("Uploading file " & fCreationInfo.Url & " using level 2... failed", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                            ' only a name that is taken as well is worth another try
                                            bNameTaken = TypeOf ex2 Is ServerException AndAlso CType(ex2, ServerException).ServerErrorCode = -2130575257
                                            iCopyNumber += 1
                                            If Not bNameTaken Then
                                                CloudMeWithChesee = ex2.Message
                                                bMore = False
                                            End If
                                        End Try

                                    End While

                                Else
                                    WriteLogFiles("Uploading file error, Sharepoint server exception error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                    CloudMeWithChesee = ex.Message
                                    bMore = False
                                End If

                            Catch ex As Exception
                                WriteLogFiles("Uploading file error, general error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                CloudMeWithChesee = ex.Message
                                bMore = False
                            End Try

                        End While

                    Else
                        'check path first
                        Try
                            ' The folder is looked up first as sSPSiteId plus the library's
                            ' ServerRelativeUrl plus the destination with backslashes turned into
                            ' slashes. If that throws, it retries with the library folder's Name
                            ' in place of its URL. If both fail, the error text is kept and
                            ' oTargetFolder is cleared, which selects the folder-creation branch
                            ' below.
                            CloudMeWithChesee = ""
                            Try
                                oDocumentLibrary = oWeb.Lists.GetByTitle(sCustomRootFolder)
                                ClientContxt.Load(oDocumentLibrary.RootFolder)
                                ClientContxt.ExecuteQuery()
                                oTargetFolder = ClientContxt.Web.GetFolderByServerRelativeUrl(sSPSiteId & oDocumentLibrary.RootFolder.ServerRelativeUrl & Replace(inDocumentDestinationPath, "\", "/"))
                                ClientContxt.Load(oTargetFolder)
                                ClientContxt.ExecuteQuery()
                            Catch ex As Exception
                                oDocumentLibrary = oWeb.Lists.GetByTitle(sCustomRootFolder)
                                ClientContxt.Load(oDocumentLibrary.RootFolder)
                                ClientContxt.ExecuteQuery()
                                oTargetFolder = ClientContxt.Web.GetFolderByServerRelativeUrl(sSPSiteId & "/" & oDocumentLibrary.RootFolder.Name & Replace(inDocumentDestinationPath, "\", "/"))
                                ClientContxt.Load(oTargetFolder)
                                ClientContxt.ExecuteQuery()
                            End Try
                        Catch ex As Exception
                            CloudMeWithChesee = ex.Message
                            oTargetFolder = Nothing
                        End Try

                        ' This branch mirrors the root branch but uploads into the found folder.
                        ' Only a WebException escaping the stream block is absorbed there. Any
                        ' other error, such as a failure to open the FileStream, falls to the
                        ' handlers below and becomes the result text.
                        If oTargetFolder IsNot Nothing Then
                            While bMore
                                'upload the file
                                Try

                                    WriteLogFiles("Upload file to " & oTargetFolder.Name & " directory...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                                    If oFileInfo.Length > 3145728 Then
                                        Try
                                            'use stream
                                            Dim bStreamWorking As Boolean = True
                                            Dim iStreamFailures As Integer = 0

                                            WriteLogFiles("Uploading using SaveBinaryDirect .... please wait", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                                            ' Use Using to automate the dispose part of memory allocation for file stream
                                            Using oStreamFile As New System.IO.FileStream(inDocumentPath, IO.FileMode.Open)
                                                bStreamWorking = True
                                                iStreamFailures = 0
                                                While bStreamWorking
                                                    Try
                                                        oDocumentLibrary = oWeb.Lists.GetByTitle(sCustomRootFolder)
                                                        ClientContxt.Load(oDocumentLibrary.RootFolder)
                                                        ClientContxt.ExecuteQuery()
                                                        WriteLogFiles("Uploading file to: ... " & oDocumentLibrary.RootFolder.ServerRelativeUrl & "/" & oTargetFolder.Name & "/" & oFileInfo.Name, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                        If iStreamFailures = 0 Then
                                                            Dim oStreamCreationInfo As New FileCreationInformation()
                                                            oStreamCreationInfo.ContentStream = oStreamFile
                                                            oStreamCreationInfo.Url = System.IO.Path.GetFileName(oFileInfo.Name)
                                                            oStreamCreationInfo.Overwrite = True
                                                            WriteLogFiles("Uploading file " & oStreamCreationInfo.Url & " ....", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                            oFileToUpload = oTargetFolder.Files.Add(oStreamCreationInfo)
                                                            ClientContxt.Load(oFileToUpload)
                                                        End If
                                                        ClientContxt.ExecuteQuery()
                                                        WriteLogFiles("Uploading file to: ... " & oDocumentLibrary.RootFolder.ServerRelativeUrl & "/" & oTargetFolder.Name & "/" & oFileInfo.Name & " ... done", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                        CloudMeWithChesee = "SP200"
                                                        bMore = False
                                                        bStreamWorking = False
                                                        Exit Try
                                                    Catch ex As Exception
                                                        WriteLogFiles("Upload failed ... error: " & ex.Message, -1, LOGFILETYPES.IMPORTER)
                                                        bStreamWorking = False
                                                        iStreamFailures = iStreamFailures + 1
                                                    End Try

                                                End While
                                            End Using
                                            bMore = False
                                            Continue While

                                        Catch ex As WebException
                                            bMore = False
                                            Continue While
                                        End Try
                                    Else

                                        oFileToUpload = oTargetFolder.Files.Add(fCreationInfo)
                                        ' should  manage to register the change and retract if errors
                                        ClientContxt.Load(oFileToUpload)
                                        ClientContxt.ExecuteQuery()
                                        If oFileToUpload IsNot Nothing Then
                                            bMore = False
                                            CloudMeWithChesee = "SP200"
                                        End If

                                        WriteLogFiles("Upload file to " & oTargetFolder.Name & " directory... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                    End If

                                Catch ex As WebException
                                    WriteLogFiles("Uploading file error, WebException error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                    CloudMeWithChesee = ex.Message
                                    bMore = False
                                Catch ex As ServerException
                                    Dim bNameTaken As Boolean = True
                                    Dim iCopyNumber As Integer = 1
                                    WriteLogFiles("Problem Upload file to " & oTargetFolder.Name & " trying level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                    If ex.ServerErrorCode = -2130575257 Then
                                        While bNameTaken
                                            Try
                                                WriteLogFiles("Uploading file to " & oTargetFolder.Name & " already exists, adding new copy using level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                fCreationInfo.Url = oFileInfo.Name.Split("."c)(0) & "(" & iCopyNumber & ")" & oFileInfo.Extension
                                                WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " using level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                oFileToUpload = oTargetFolder.Files.Add(fCreationInfo)
                                                ClientContxt.Load(oFileToUpload)
                                                ClientContxt.ExecuteQuery()
                                                If oFileToUpload IsNot Nothing Then
                                                    WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " using level 2... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                    bMore = False
                                                End If
                                                bNameTaken = False
                                                CloudMeWithChesee = "SP200"
                                            Catch ex2 As Exception
                                                WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " using level 2... failed", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                                ' only a name that is taken as well is worth another try
                                                bNameTaken = TypeOf ex2 Is ServerException AndAlso CType(ex2, ServerException).ServerErrorCode = -2130575257
                                                iCopyNumber += 1
                                                If Not bNameTaken Then
                                                    CloudMeWithChesee = ex2.Message
                                                    bMore = False
                                                End If
                                            End Try

                                        End While

                                    Else
                                        WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " error, Sharepoint server exception error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                        CloudMeWithChesee = ex.Message
                                        bMore = False
                                    End If

                                Catch ex As Exception
                                    WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " error, general error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                    CloudMeWithChesee = ex.Message
                                    bMore = False
                                End Try
                            End While
                        Else
                            WriteLogFiles("Checking FolderCreation flag ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            ' When the destination cannot be loaded and creation is suppressed,
                            ' nothing is uploaded and "SP404 - Folder creation suppressed" is
                            ' returned.
                            If inSuppressFolderCreations Then
                                WriteLogFiles("Checking FolderCreation flag ... not allowed", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                CloudMeWithChesee = "SP404 - Folder creation suppressed"
                            Else
                                Dim sFolderName As String = ""
                                Dim sPathName As String = ""

                                WriteLogFiles("Checking FolderCreation flag ... allowed", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                '  create folder first
                                sFolderStringCollection = inDocumentDestinationPath.Split(New String() {"\", "/"}, StringSplitOptions.None)
                                oDocumentLibrary = oWeb.Lists.GetByTitle(sCustomRootFolder)
                                oSubFolder = oDocumentLibrary.RootFolder.Folders
                                ClientContxt.Load(oSubFolder)
                                ClientContxt.ExecuteQuery()

                                For Each sFolderName In sFolderStringCollection
                                    ' the first segment is empty because the path starts with a separator
                                    If sFolderName.Equals("") = False Then
                                        ' first check if the folder exists, otherwise create a new one
                                        If CheckFolderExist(oSubFolder, sFolderName) Then
                                            ' For an existing segment, the accumulated path is
                                            ' extended with Path.Combine and that folder is
                                            ' loaded, first under the library URL and then under
                                            ' its name. Its subfolders become the collection
                                            ' checked for the next segment, and oTargetFolder is
                                            ' cleared, so a missing next segment is added to that
                                            ' collection.
                                            sPathName = System.IO.Path.Combine(sPathName, sFolderName)
                                            Try
                                                oTargetFolder = ClientContxt.Web.GetFolderByServerRelativeUrl(System.IO.Path.Combine(sSPSiteId, oDocumentLibrary.RootFolder.ServerRelativeUrl, sPathName))
                                                Console.WriteLine(System.IO.Path.Combine(sSPSiteId, oDocumentLibrary.RootFolder.ServerRelativeUrl, sPathName))
                                                ClientContxt.Load(oTargetFolder)
                                                ClientContxt.ExecuteQuery()
                                            Catch ex As Exception
                                                Try
                                                    oTargetFolder = ClientContxt.Web.GetFolderByServerRelativeUrl(System.IO.Path.Combine(sSPSiteId, oDocumentLibrary.RootFolder.Name, sPathName))
                                                    Console.WriteLine(System.IO.Path.Combine(sSPSiteId, oDocumentLibrary.RootFolder.Name, sPathName))
                                                    ClientContxt.Load(oTargetFolder)
                                                    ClientContxt.ExecuteQuery()
                                                Catch ex2 As Exception

                                                End Try
                                            End Try

                                            If oTargetFolder IsNot Nothing Then
                                                'load folder 
                                                oSubFolder = oTargetFolder.Folders
                                                ClientContxt.Load(oSubFolder)
                                                ClientContxt.ExecuteQuery()
                                                oTargetFolder = Nothing
                                            End If
                                        Else
                                            ' create folder
                                            WriteLogFiles("Creating folder " & sFolderName & "... ", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                            ' create new folder
                                            If oTargetFolder Is Nothing Then
                                                'CLient.Folder doesn't seem to create if folder have the same name as Document
                                                oTargetFolder = oSubFolder.Add(sFolderName)
                                            Else
                                                ' After a folder has been created, oTargetFolder
                                                ' points at it, so each further missing segment is
                                                ' created inside the folder made just before it.
                                                oTargetFolder = oTargetFolder.Folders.Add(sFolderName)
                                            End If
                                            ClientContxt.Load(oTargetFolder)
                                            ClientContxt.ExecuteQuery()
                                            WriteLogFiles("Creating folder " & sFolderName & "... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                            Console.WriteLine("Creating folder " & oTargetFolder.Name & "... success")
                                        End If
                                    End If
                                Next
                                ' Cleared because this branch uploads through its own Do loop
                                ' below.
                                bMore = False

                                Try
                                    Dim bFileCreated As Boolean = False
                                    ' if we reach here (last folder) then folder already created now upload file
                                    CloudMeWithChesee = ""
                                    If oTargetFolder IsNot Nothing Then
                                        WriteLogFiles("Uploading the file to folder " & oTargetFolder.Name & "... ", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                        ' In this branch a file over 3145728 bytes is not
                                        ' uploaded: the result becomes "SP400" and the loop ends.
                                        ' Because the folders now exist, a later call for the same
                                        ' destination takes the existing-folder branch, which can
                                        ' stream the file.
                                        Do Until bFileCreated
                                            Try
                                                ' could be a very large file if so we better combine buffer stream to make a 
                                                ' large chunks to be uploaded
                                                ' SaveBinaryDirect have maximum file size of 50Mb
                                                ' combine file with SaveBinaryDirect function?
                                                ' need to rebuild memory stream only to put certain chunks into the code
                                                If oFileInfo.Length > 3145728 Then
                                                    Try
                                                        CloudMeWithChesee = "SP400" 'MaximumaFile Size reach because there SaveBinaryDirect function only accept delegated bite size not a continue file stream
                                                        bFileCreated = True
                                                        Continue Do
                                                    Catch ex As Exception
                                                        bFileCreated = True
                                                        Continue Do
                                                    End Try
                                                Else
                                                    WriteLogFiles("Uploading the file " & oFileInfo.Name & " to folder " & oTargetFolder.Name & "... ", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                    oFileToUpload = oTargetFolder.Files.Add(fCreationInfo)
                                                    ' should  manage to register the change and retract if errors
                                                    ClientContxt.Load(oFileToUpload)
                                                    ClientContxt.ExecuteQuery()
                                                    If oFileToUpload IsNot Nothing Then
                                                        WriteLogFiles("Uploading the file " & oFileInfo.Name & " to folder " & oTargetFolder.Name & "... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                        bFileCreated = True
                                                        CloudMeWithChesee = "SP200"
                                                    End If
                                                End If

                                            Catch ex As WebException
                                                WriteLogFiles("Uploading file " & oFileInfo.Name & " to " & oTargetFolder.Name & " error, webexception error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                                CloudMeWithChesee = ex.Message
                                                bFileCreated = True
                                            Catch ex As ServerException
                                                Dim bNameTaken As Boolean = True
                                                Dim iCopyNumber As Integer = 1
                                                WriteLogFiles("Problem Upload file to " & oTargetFolder.Name & " trying level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                If ex.ServerErrorCode = -2130575257 Then
                                                    While bNameTaken
                                                        Try
                                                            WriteLogFiles("Uploading file to " & oTargetFolder.Name & " already exists, adding new copy using level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                            fCreationInfo.Url = oFileInfo.Name.Split("."c)(0) & "(" & iCopyNumber & ")" & oFileInfo.Extension
                                                            WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " using level 2...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                            oFileToUpload = oTargetFolder.Files.Add(fCreationInfo)
                                                            ClientContxt.Load(oFileToUpload)
                                                            ClientContxt.ExecuteQuery()
                                                            If oFileToUpload IsNot Nothing Then
                                                                WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " using level 2... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                                                bFileCreated = True
                                                            End If
                                                            bNameTaken = False
                                                            CloudMeWithChesee = "SP200"
                                                        Catch ex2 As Exception
                                                            WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " using level 2... failed", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                                            ' only a name that is taken as well is worth another try
                                                            bNameTaken = TypeOf ex2 Is ServerException AndAlso CType(ex2, ServerException).ServerErrorCode = -2130575257
                                                            iCopyNumber += 1
                                                            If Not bNameTaken Then
                                                                CloudMeWithChesee = ex2.Message
                                                                bFileCreated = True
                                                            End If
                                                        End Try

                                                    End While

                                                Else
                                                    WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " error, Sharepoint server exception error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                                    CloudMeWithChesee = ex.Message
                                                    bFileCreated = True
                                                End If

                                            Catch ex As Exception
                                                WriteLogFiles("Uploading file " & fCreationInfo.Url & " to " & oTargetFolder.Name & " error, general error: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                                bFileCreated = True
                                                CloudMeWithChesee = ex.Message
                                            End Try
                                        Loop

                                    End If
                                Catch ex As Exception
                                    CloudMeWithChesee = ex.Message
                                End Try
                            End If
                        End If
                    End If


                    ' After an upload, a file checked out online or offline is checked in as a
                    ' major version. The item's _ModerationStatus is then compared with Approved
                    ' and, if different, set from _DocStatus, with none mapped to Approved.
                    ' Failures in either step are only logged, and the result set earlier is
                    ' returned unchanged.
                    If oFileToUpload IsNot Nothing Then
                        'Register the uploaded file
                        If oFileToUpload.CheckOutType = CheckOutType.Online Or oFileToUpload.CheckOutType = CheckOutType.Offline Then
                            Try
                                WriteLogFiles("Checking In file " & fCreationInfo.Url & "....", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                oFileToUpload.CheckIn("", CheckinType.MajorCheckIn)
                                ' we need to check in the changes we've just made
                                ClientContxt.Load(oFileToUpload)
                                ClientContxt.ExecuteQuery()
                                WriteLogFiles("Checking In file " & fCreationInfo.Url & ".... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            Catch ex As Exception
                                WriteLogFiles("Checking In file " & fCreationInfo.Url & ".... failed", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                WriteLogFiles("error:  " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                bMore = False
                            End Try
                        End If

                        Try
                            WriteLogFiles("Setting document type to file " & fCreationInfo.Url & "....", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            olistItem = oFileToUpload.ListItemAllFields
                            ClientContxt.Load(olistItem)
                            ClientContxt.ExecuteQuery()
                            WriteLogFiles("Current document type of file " & fCreationInfo.Url & ".... " & olistItem.Item("_ModerationStatus"), ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            If olistItem.Item("_ModerationStatus") <> ModerationStatusType.Approved Then
                                If _DocStatus = ModerationStatusType.none Then
                                    olistItem.Item("_ModerationStatus") = ModerationStatusType.Approved
                                    WriteLogFiles("Set current document type of file " & fCreationInfo.Url & ".... to " & CInt(ModerationStatusType.Approved), ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                Else
                                    olistItem.Item("_ModerationStatus") = _DocStatus
                                    WriteLogFiles("Set current document type of file " & fCreationInfo.Url & ".... to " & CInt(_DocStatus), ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                                End If
                                olistItem.Update()
                                ClientContxt.Load(olistItem)
                                ClientContxt.ExecuteQuery()
                                WriteLogFiles("Setting document type to file  " & fCreationInfo.Url & ".... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                            End If
                        Catch ex As Exception
                            WriteLogFiles("Setting document type to file  " & fCreationInfo.Url & ".... failed", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                            WriteLogFiles("error:  " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                            bMore = False
                        End Try
                    End If

                Catch ex As ServerException
                    ' These handlers cover setup steps such as ReadAllBytes. A missing source file
                    ' shows a message box and returns fixed text, and any other failure returns a
                    ' general text instead of the exception message.
                    Return ex.Message
                Catch ex As System.IO.FileNotFoundException
                    MsgBox("Can not find source document you are trying to upload to Sharepoint", MsgBoxStyle.Critical, "Document missing")
                    Return "Can not find source document you are trying to upload to Sharepoint"
                Catch ex As Exception
                    MsgBox("There is problem with  source document and destination document you are trying to upload to Sharepoint", MsgBoxStyle.Critical, "Document error")
                    Return "There is problem with  source document and destination document you are trying to upload to Sharepoint"
                End Try

                ' Returns whatever result was set above. The "SP400" below is reached only when
                ' one of the path arguments was empty.
                Exit Function

            End If

            CloudMeWithChesee = "SP400"
        Catch ex As ServerException
            CloudMeWithChesee = ex.Message
        Catch ex As Exception
            CloudMeWithChesee = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Passes the code straight to GetSPErrorMessageFromId, so COM callers can turn a result from
    ''' CloudMeWithChesee or CloudMeWithALot into readable text.
    ''' </summary>
    Public Function GetSPErrorMessage(ByVal InErrId As String) As String Implements ComInterface.GetSPErrorMessage
        Return GetSPErrorMessageFromId(InErrId)
    End Function


    ''' <summary>
    ''' Batch upload: checks the SharePoint connection, queues the .pb files in inPBFilesPath, hands
    ''' them to CookTheMeatPad and updates the run totals. It returns "SP200", "SP401" without a
    ''' client context, "SP600" when any file failed, or the last upload result. Unlike OpenSesame
    ''' it updates the INI file but sends nothing to the statistics web service.
    ''' </summary>
    Public Function CloudMeWithALot(ByVal inPBFilesPath As String, _
                               Optional ByVal inDocumentStatus As DOCUMENTSTATUS = DOCUMENTSTATUS.COMPLETE, _
                               Optional ByVal inNumberOfTry As Integer = 1, _
                               Optional ByVal inSource As IMPORTSOURCE = IMPORTSOURCE.INBOUND) As String Implements ComInterface.CloudMeWithALot
        Dim bSucceed As Boolean = False
        Dim sResult As String
        Dim dStartTime As Date
        ' Preset so that a run with nothing to process still returns "SP200".
        CloudMeWithALot = "SP200"
        Try
            WriteLogFiles("Paper Buster - Sharepoint Import v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.MajorRevision, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("Import routine started - GOOD LUCK!", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            dStartTime = Now

            'Advance import ..
            _ELLERANumberOfSuccessFiled = 0
            _ELLERANumberOfFailedFiled = 0
            _ELLERA_FILE_IMPORTED = 0
            _ELLERA_FILE_NOTIMPORTED = 0
            ' Unlike OpenSesame, the input folder comes from the caller rather than the server
            ' configuration. InitilisedComponents is not called here, so _sAssemblyPath and the
            ' running totals are whatever an earlier OpenSesame call on this instance left.
            _ELLERA_PBFILESFOLDER = inPBFilesPath
            _DM_MAXIMUMTRY = inNumberOfTry
            'check for SP connection

            WriteLogFiles("Connecting to Sharepoint site ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            If Not ClientContxt Is Nothing Then
                Try
                    ' Loading the Web and running the query is the only connection and permission
                    ' check. Any failure leaves bSucceed False, which leads to the permission
                    ' exception below.
                    ClientContxt.Load(ClientContxt.Web)
                    ClientContxt.ExecuteQuery()
                    WriteLogFiles("Connection to Sharepoint site established", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    bSucceed = True
                Catch ex As Exception
                    WriteLogFiles("Connection to Sharepoint site not established", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                End Try
                If bSucceed Then
                    WriteLogFiles("Permission validated", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    WriteLogFiles("Validate PBFiles folder", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    ' last check if we have files to import
                    If System.IO.Directory.Exists(_ELLERA_PBFILESFOLDER) = False Then
                        Throw New Exception("PBFiles directory not exists" & vbCrLf & "Please check the path and try again, program exit with error -1")
                    Else
                        WriteLogFiles("PBFiles folder validated", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    End If

                    WriteLogFiles("Validate Paper Buster backup folder", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    If _pbFilesBackupFolder = "" Then
                        ' The default backup folder uses _ELLERA_BACKUPSHAREPOINTFILEPATH, so
                        ' these uploads are archived apart from the database imports.
                        _pbFilesBackupFolder = CheckDirectory(DEFAULTLOGFOLDER) & _ELLERA_BACKUPSHAREPOINTFILEPATH
                    End If
                    If System.IO.Directory.Exists(_pbFilesBackupFolder) = False Then
                        System.IO.Directory.CreateDirectory(_pbFilesBackupFolder)
                    End If
                    WriteLogFiles("Paper Buster backup folder validated", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

                    ' check how many files in the folder
                    WriteLogFiles("Checking number of PBFiles in the folder", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    _iNumberOfPbFilesInFolder = GetNumberOfPBFiles()
                    WriteLogFiles("Number of .pb files to process: " & _iNumberOfPbFilesInFolder, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                    If _iNumberOfPbFilesInFolder <= 0 Then
                        WriteLogFiles("Nothing to process here, packing up and exiting the program", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' Leaving from inside the Try still runs the Finally, so the summary and
                        ' the INI writes happen and an empty folder returns "SP200".
                        Exit Function
                    Else
                        WriteLogFiles("Proceed with import document", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                        ' CBool turns a zero source value into False and any other value into
                        ' True, and that result is what CookTheMeatPad receives as its
                        ' folder-creation suppression flag.
                        sResult = CookTheMeatPad(inDocumentStatus, CBool(inSource))

                        _iCurrentFileImportCount += _ELLERANumberOfSuccessFiled
                        _iCurrentFileImportFailCount += _ELLERANumberOfFailedFiled
                        _ELLERA_FILE_IMPORTED = _ELLERANumberOfSuccessFiled
                        _ELLERA_FILE_NOTIMPORTED = _ELLERANumberOfFailedFiled
                        ' Any failed file makes the overall result "SP600", whatever the last
                        ' upload returned. Otherwise the last file's result decides, and a value
                        ' other than "SP200" sets ERRGENERAL so the Finally logs it.
                        If _ELLERANumberOfFailedFiled <> 0 Then
                            sResult = "SP600"
                            _BPSERR = BPSERR.ERRIMPORTDOCUMENTGENERAL
                        Else
                            If sResult <> "SP200" Then
                                _BPSERR = BPSERR.ERRGENERAL
                            End If
                        End If


                        CloudMeWithALot = sResult

                        Exit Function
                    End If
                Else
                    Throw New Exception("The user login defined does not have permission to perform this task" & vbCrLf & "Please contact your Sharepoint administrator to enable user to perform this task (Import Document)")
                End If
            Else
                ' Without a client context the method returns "SP401" and touches no files, but
                ' the Finally still writes the summary and counters.
                CloudMeWithALot = "SP401"
                Exit Function
            End If

        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw New Exception("Exception thrown at: CloudMeWithALot" & vbCrLf & "Message: " & ex.Message)
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: CloudMeWithALot" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
                WriteErrorLog("********************************************************************************", ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
            End If
            Dim tsElapsedTime As TimeSpan = Now.Subtract(dStartTime)
            Dim sElapsedTime As String = tsElapsedTime.Hours & " hrs  " & tsElapsedTime.Minutes & " min  " & tsElapsedTime.Seconds & " sec  " & tsElapsedTime.Milliseconds & " msec"
            WriteLogFiles("Import routine finished - HAVE A GOOD DAY!", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("********************************************************************************", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("Elapsed time " & vbTab & sElapsedTime, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            WriteLogFiles("Imported: " & _ELLERA_FILE_IMPORTED & vbTab & "Failed: " & _ELLERA_FILE_NOTIMPORTED, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            LockedLogFileAndShow()
            Try
                INIWrite(_sAssemblyPath, "Default", "CurrentCount", _iCurrentFileImportCount)
                INIWrite(_sAssemblyPath, "Default", "CurrentFailCount", _iCurrentFileImportFailCount)
                INIWrite(_sAssemblyPath, "Default", "LastRun", Now.ToString("dd/MMM/yyyy hh:mm:ss tt"))
            Catch ex As Exception

            End Try
        End Try
        Return CloudMeWithALot
    End Function

    ''' <summary>
    ''' Procedure    : CookTheMeatPad
    ''' Description  : Get all variables needed get the files transfered from pb file to Sharepoint
    ''' Modified date: 20.7.2010
    ''' Input        : inImportDocumentStatus As DOCUMENTSTATUS - document status
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CookTheMeatPad(ByVal inImportDocumentStatus As DOCUMENTSTATUS, ByVal inSuppressFolderCreations As Boolean, Optional ByVal inSource As IMPORTSOURCE = IMPORTSOURCE.INBOUND) As String
        ' For each queued .pb file this parses it with AddTheChesee, builds the destination path
        ' from its Custom values, and uploads with CloudMeWithChesee. On "SP200" it moves the .pb
        ' and data files into a per-run backup folder. It returns the last upload result.
        Dim bValue As Boolean = False
        Dim sbackupfolder As String = ""
        Dim j As Integer
        Dim sResult As String = ""
        Dim sFolderCollection As String = ""
        Dim iItemCounter As Integer = 0

        WriteLogFiles("Import will process: " & _ELLERA_PBFILESARRAY.Count & " document(s)", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)

        Try
            For j = 0 To _ELLERA_PBFILESARRAY.Count - 1
                WriteLogFiles("Processing file number: " & j + 1, ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
                sFolderCollection = ""
                iItemCounter = 0
                ' AddTheChesee resets the per-file state and fills _BPSPBFILESITEMSARRAY with the
                ' Custom values in the order they appear in the file.
                If AddTheChesee(_ELLERA_PBFILESARRAY.Item(j)) Then
                    'file to process using the value coming from pb file
                    If inImportDocumentStatus <> DOCUMENTSTATUS.COMPLETE Then
                        _ELLERA_DOCUMENTSTATUS = inImportDocumentStatus
                    End If

                    If ClientContxt IsNot Nothing Then
                        ''Get most up to date number of current files
                        Dim iNewFilesCount As Integer = _DM_CURRENT_FILES_COUNT + 1
                        ' Each Custom value that is neither "bpsnovalue" nor a moderation status
                        ' word becomes the next path segment, starting with "/" and passed through
                        ' CheckDirectory after each addition. A status word is applied only at the
                        ' thirtieth position (counter 29). At any other position it is skipped,
                        ' like the placeholder.
                        For Each sItems As String In _BPSPBFILESITEMSARRAY
                            If sItems <> "bpsnovalue" And GetSharepointDocumentStatus(sItems) = ModerationStatusType.none Then
                                If sFolderCollection = "" Then
                                    sFolderCollection = "/" & CheckDirectory(sItems)
                                Else
                                    sFolderCollection = CheckDirectory(sFolderCollection & sItems)
                                End If
                            ElseIf iItemCounter = 29 Then
                                'There is always 29 folders
                                _DocStatus = GetSharepointDocumentStatus(sItems)
                            End If
                            iItemCounter += 1
                        Next


                        ' When the .pb file set checkinall, _CheckInAll is non-zero and the file
                        ' goes to the library root, ignoring the folder path built above.
                        sResult = CloudMeWithChesee(_DM_NEWFILENAME, Replace(sFolderCollection, "\", "/"), _CheckInAll <> 0, inSuppressFolderCreations)

                        If sResult = "SP200" Then
                            _DM_CURRENT_FILES_COUNT = iNewFilesCount

                            ' move files to backup folder

                            Dim sFrom As String = Replace(_ELLERA_PBFILESARRAY.Item(j), ".pb", "")
                            If sbackupfolder = "" Then
                                ' The backup folder is created at the first successful upload and
                                ' reused for the run. The .pb file and its data file share the
                                ' timestamped name that AddTheChesee built, so the pair stays
                                ' together.
                                sbackupfolder = CheckDirectory(_pbFilesBackupFolder) & Date.Now.ToString("ddmmyyyyhhmmss") & "\"
                            End If
                            If System.IO.Directory.Exists(sbackupfolder) = False Then
                                System.IO.Directory.CreateDirectory(sbackupfolder)
                            End If

                            ' this manage to remove pb file (otherwise process will reprocess the file again
                            bValue = MoveFileToBackupFolder(sFrom & ".pb", sbackupfolder & _ELLERA_BACKUPFILENAME & ".pb")

                            ' this manage to remove file to be imported
                            bValue = MoveFileToBackupFolder(sFrom, sbackupfolder & _ELLERA_BACKUPFILENAME)
                            _ELLERANumberOfSuccessFiled += 1
                        Else
                            If sResult <> "SP200" Then
                                WriteErrorLog("Exception thrown at: Upload - Message: " & sResult & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                                ' The failure is logged with the returned text, and both files
                                ' stay in the input folder for the next run.
                                _ELLERANumberOfFailedFiled += 1
                            End If
                        End If
                    End If
                Else
                    _ELLERANumberOfFailedFiled += 1
                End If
            Next
        Catch ex As Exception
            _BPSSQLTRANSACTIONERROR = BPSERR.ERRTRANSACTION
            _BPSERR = BPSERR.ERRIMPORTDOCUMENTGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            ' _BPSERR is derived only from the last result. A batch whose final file succeeded
            ' reports OK here even if earlier files failed, which is why CloudMeWithALot checks
            ' the failure count separately.
            If sResult = "SP200" Then
                _BPSERR = BPSERR.ERROK
            Else
                _BPSERR = BPSERR.ERRGENERAL
            End If
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: CookTheMeatPad" & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' Procedure    : AddTheChesee
    ''' Description  : Proccess pb file with inPbFile as the pb filename
    ''' Modified date: 10.8.2010
    ''' input        : inPbFile as string - filename
    ''' ReturnValue  : Boolean true or false
    ''' </summary>
    ''' <remarks></remarks>
    Private Function AddTheChesee(ByVal inPbFile As String) As Boolean
        ' Parses a .pb file in the same fixed-width format as ProcessPBFiles but keeps only
        ' Docname, filename, checkinall and the Custom values. It requires Custom1 to have a value
        ' unless checkinall was already seen.
        Dim bValidFile As Boolean = False
        Dim iValueLength As Integer
        Dim oFileInfo As System.IO.FileInfo
        Dim sFieldValue As String = ""
        Dim sFieldName As String = ""
        Dim sTemp As String
        Dim sLine As String = ""
        Dim sValue() As String

        Try
            _BPSPBFILESITEMSARRAY = New ArrayList
            _ELLERA_DM_EXTRAVALUEARRAY = New ArrayList
            ' Every per-file field that CookTheMeatPad and CloudMeWithChesee read is cleared, so a
            ' failed parse cannot leave the previous file's upload name or status in place.
            _CheckInAll = 0
            _DM_FILENAME = ""
            _DM_NEWFILENAME = ""
            _ELLERA_BACKUPFILENAME = ""
            _DocStatus = ModerationStatusType.none


            '1. Validate pbFiles
            If System.IO.File.Exists(inPbFile) Then
                sValue = System.IO.File.ReadAllLines(inPbFile)
                'check for new file 
                For Each sLine In sValue
                    If sLine = "" Then
                        Exit For
                    End If
                    'get current line, find the colon position 
                    sFieldName = sLine.Substring(0, 15)
                    iValueLength = sLine.Length - (sFieldName.Length + 2) 'why do we have to do that?!!
                    sFieldValue = sLine.Substring(17, iValueLength).Trim ' well it will always be +2 higher than normal e.g :a, it will be 3 or +2
                    sFieldName = sFieldName.Split(":"c)(0).TrimEnd

                    Select Case sFieldName
                        Case "Docname"
                            If sFieldValue.Trim.Length <= 0 Then
                                _BPSERR = BPSERR.ERRDOCNAMEISMISSING
                                _BPSERRSTRING = "Required field ''DocName'' is missing - Import will not importing this file - correct the problem and try again"
                                bValidFile = False
                                Exit For
                            Else
                                _DM_FILENAME = sFieldValue
                            End If
                        Case "filename"
                            If sFieldValue.Trim.Length <= 0 Then
                                _BPSERR = BPSERR.ERRFILENAMEISMISSING
                                _BPSERRSTRING = "Required field ''filename'' is missing - Import will not importing this file - correct the problem and try again"
                                bValidFile = False
                                Exit For
                            Else
                                Try
                                    ' check for file existence 
                                    If System.IO.File.Exists(sFieldValue) Then
                                        oFileInfo = New System.IO.FileInfo(sFieldValue)
                                        ' Here _DM_NEWFILENAME holds the full path of the existing
                                        ' data file, which CloudMeWithChesee uploads directly. In
                                        ' ProcessPBFiles the same field holds a generated name
                                        ' instead.
                                        _DM_NEWFILENAME = oFileInfo.FullName ' get the latest file name to replace the old file name
                                        _ELLERA_BACKUPFILENAME = Date.Now.ToString("ddmmyyyyhhmmss") & "." & oFileInfo.Name
                                    Else
                                        Throw New Exception("Problem processing file " & sFieldValue)
                                    End If
                                Catch ex As Exception
                                    _BPSERR = BPSERR.ERRFILENAMEISMISSING
                                    _BPSERRSTRING = "Error - " & ex.Message & " - Import will not importing this file - correct the problem and try again"
                                    bValidFile = False
                                    Exit For
                                End Try

                            End If
                        Case "checkinall"
                            ' Accepts "1" or exactly "True"; String.Equals compares
                            ' case-sensitively, so "true" leaves the flag at 0.
                            If sFieldValue = "1" Or sFieldValue.Equals("True") Then
                                _CheckInAll = 1
                            Else
                                _CheckInAll = 0
                            End If
                        Case Else
                            If sFieldName.Contains("Custom") Then
                                sTemp = Replace(sFieldName, "Custom", "")
                                ' Custom1 must have a value unless a checkinall line with 1 or
                                ' True came earlier, because lines are read in order. The number
                                ' is compared numerically, so "Custom01" also counts as Custom1.
                                If sTemp = 1 And _CheckInAll = 0 Then
                                    If sFieldValue = "" Then
                                        _BPSERR = BPSERR.ERREXTRAFILINGCABINETNOTEXISTS
                                        _BPSERRSTRING = "There is a problem with Custom field on field" & sFieldName & " - The Field missing a value - Import will not importing this file - correct the problem and try again"
                                        bValidFile = False
                                        Exit For
                                    End If
                                End If
                                ' Every Custom line adds one entry, with empty values stored as
                                ' "bpsnovalue". Positions therefore follow the order of the lines,
                                ' not the number after "Custom", and that order is what
                                ' CookTheMeatPad's position counter sees.
                                If sFieldValue.Trim.Length <= 0 Then
                                    sFieldValue = "bpsnovalue"
                                End If
                                _BPSPBFILESITEMSARRAY.Add(sFieldValue)
                            End If

                    End Select

                    ' Set after every line, so the result only shows whether the loop ended
                    ' without an early exit.
                    bValidFile = True
                Next
                Return bValidFile

            End If

        Catch ex As Exception
            _BPSERR = BPSERR.ERRGENERAL
            _BPSERRSTRING = ex.Message
            Throw ex
        Finally
            If _BPSERR <> BPSERR.ERROK Then
                WriteErrorLog("Exception thrown at: AddTheChesee" & vbNewLine & "Error code: " & _BPSERR.ToString & " - Message: " & _BPSERRSTRING & vbCrLf, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                ResetErrorStatus()
            End If
        End Try
        Return bValidFile
    End Function

    ''' <summary>
    ''' Maps a status word to ModerationStatusType by comparing lowercase text with the lowercase
    ''' enum names, so "approved", "APPROVED" and "Approved" all give Approved. Anything else,
    ''' including "bpsnovalue", returns none, and CookTheMeatPad then treats the word as a folder
    ''' name.
    ''' </summary>
    Private Function GetSharepointDocumentStatus(ByVal inDocStatus As String) As ModerationStatusType
        Select Case LCase(inDocStatus)
            Case LCase(ModerationStatusType.Approved.ToString())
                Return ModerationStatusType.Approved
            Case LCase(ModerationStatusType.Denied.ToString())
                Return ModerationStatusType.Denied
            Case LCase(ModerationStatusType.Draft.ToString())
                Return ModerationStatusType.Draft
            Case LCase(ModerationStatusType.Pending.ToString())
                Return ModerationStatusType.Pending
            Case LCase(ModerationStatusType.Scheduled.ToString())
                Return ModerationStatusType.Scheduled
        End Select

        Return ModerationStatusType.none
    End Function

#End Region


#Region "sharepoint internal"
    ' Here are documents status type
    'http://msdn.microsoft.com/en-us/library/ms563009.aspx
    Public Enum ModerationStatusType As Integer
        ''' <summary>
        ''' none (-1) marks "no status given" and is never written to SharePoint, because
        ''' CloudMeWithChesee replaces it with Approved. The other values are written as-is into the
        ''' item's _ModerationStatus field.
        ''' </summary>
        none = -1
        Approved = 0
        Denied = 1
        Pending = 2
        Draft = 3
        Scheduled = 4
    End Enum
#End Region

End Class
End Namespace
