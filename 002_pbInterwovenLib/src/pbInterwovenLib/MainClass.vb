' Imports documents into an IManage document server, driven by metadata text files found in the
' gregdir folder. RunAutoImport validates the configuration, logs in with up to three attempts and
' lists the metadata files through GetMetadataFilesCount. It then hands over to
' ProcessMETADATAFiles, which reads each file into metadataarray and calls
' ProcessFilesToInterwoven to build oFileProfile and run CheckInFileNoResult. The pair of files is
' moved to backup only while errorvalue is still 200. The steps share state through fields such as
' internalStatus, errorvalue, metadataarray, oFileProfile, pSession and sErrorFileImport, and
' every check-in clears metadataarray and oFileProfile, so both must be reloaded for each file.
Imports IManage
Imports System.IO
Namespace pbInterwovenLib
''' <summary>
''' Coordinates the import through shared fields rather than return values. internalStatus uses 0
''' ok, 2 configuration not valid, 4 login failed, 5 bad metadata or profile, 7 database not found,
''' 8 no session and 9 nothing to import. errorvalue uses 200 ok, 201 check-in error, 202 workspace not found, 204 no
''' subfolders, 205 folder not found, 208 backup source missing and 210 metadata file not opened.
''' Methods reset these on entry, so the call order used by RunAutoImport matters.
''' </summary>
Public Class MainClass

    ''' <summary>
    ''' Runs one import pass from start to finish and always returns String.Empty, so the outcome is
    ''' left in the report and in the shared status fields. The two exceptions thrown on purpose,
    ''' for bad configuration and for failed login, land in the Catch at the bottom like any other.
    ''' In those cases GetMetadataFilesCount, ProcessMETADATAFiles and LogoutFromInterwoven are
    ''' never reached.
    ''' </summary>
    Friend Function RunAutoImport() As Object

        ' vLoginAttempts starts at 1 and is raised after each try, so the loop test vLoginAttempts
        ' <= 3 allows three tries. After the first failure it is 2, after the second 3 and after
        ' the third 4, when the loop stops. The retry lines therefore show 2, 3 and 4.
        Dim vLoginAttempts As Integer = 1

        Try

            '****************************************************************************
            'Validate information before we begin
            '****************************************************************************

            internalStatus = 0
            WriteReport("Checking import routine configuration setup, please wait... ", enumReportErrorType.Info)

            ' A False result sets status 2 and throws, so control goes straight to the Catch. No
            ' start log is written and no login is attempted.
            If Not ValidateConfiguration() Then
                WriteReport("Checking import routine configuration setup, please wait... failed", enumReportErrorType.Info)
                internalStatus = 2
                Throw New Exception("Cannot validate configuration entry, please contact your vendor")
            Else
                WriteReport("Checking import routine configuration setup, please wait... passed", enumReportErrorType.Info) 'mark the start of the process
            End If

            'once we have passed all the validation we can now write to the log file confident that the system works.
            WriteImportStartLog()


            '****************************************************************************
            'Connect to worksite
            '****************************************************************************
            WriteReport("Login to worksite, please wait...", enumReportErrorType.Info)

            'PB-155
            Do
                ' Three empty arguments make LoginToInterwoven fall back to glogondms, glogonname
                ' and glogonpassword. Each call builds a new ManDMS object and a new session, so a
                ' retry starts from fresh objects rather than the previous session.
                LoginToInterwoven("", "", "")

                vLoginAttempts += 1

                ' LoginToInterwoven sets 0 on entry and 4 on any failure, so only a failed login
                ' keeps the loop going.
                If internalStatus = 4 Then
                    WriteReport("Login to worksite, please wait... failed, re-try: " & vLoginAttempts, enumReportErrorType.Info)
                End If

            Loop While internalStatus = 4 And vLoginAttempts <= 3

            ' Status 0 after the loop means the last try connected. The ElseIf branch throws,
            ' which sends control to the Catch and skips the file scan, the processing and the
            ' logout.
            If internalStatus = 0 Then
                WriteReport("Login to worksite, please wait... sucess", enumReportErrorType.Info)
            ElseIf internalStatus = 4 Then
                WriteReport("Cannot contacting the worksite, import process cannot continue with out connection to WORKSITE ... Import aborted", enumReportErrorType.Info)
                Throw New Exception("Cannot contact WORKSITE, please check your LOGIN DETAILS or contact your WORKSITE administrator")

            End If
            '****************************************************************************

            '****************************************************************************
            'Checking if there are any files for import
            '****************************************************************************
            WriteReport("Optimising METADATA, please wait... ", enumReportErrorType.Info)

            ' Fills filelist and filearraycount, and sets internalStatus 9 when no matching file
            ' exists or the scan raises an error. Its string result, the count as text, is not
            ' used here.
            GetMetadataFilesCount()

            ' Status 9 only changes the messages written. ProcessMETADATAFiles is still called and
            ' resets the status to 0, and with filearraycount at 0 its loop runs zero times.
            If internalStatus = 9 Then
                WriteReport("Cannot locate METADATA, there is nothing to be imported at this time...", enumReportErrorType.Info)
            End If

            WriteReport("Optimising METADATA, please wait... done", enumReportErrorType.Info)

            '****************************************************************************
            'Prcoessing format PB file to loading structures
            '****************************************************************************

            If internalStatus = 0 Then
                WriteReport("Prcessing METADATA, please wait... ", enumReportErrorType.Info)
            End If

            ' ProcessMETADATAFiles resets internalStatus on entry, and ProcessFilesToInterwoven
            ' resets it again for each file, so after this call the status reflects only the last
            ' file handled.
            ProcessMETADATAFiles()

            ' Example: three files where only the last has an unknown Custom4 value leave
            ' internalStatus at 5. The end line is then not written, even though all three
            ' documents were checked in.
            If internalStatus = 0 Then
                WriteReport("Import process end... ", enumReportErrorType.Info)
            End If


            '****************************************************************************
            'Logout from worksite
            '****************************************************************************

            WriteReport("Loging out from Worksite, please wait...", enumReportErrorType.Info)
            ' Reached only when no earlier step threw. LogoutFromInterwoven itself copes with a
            ' session that was never created.
            LogoutFromInterwoven()

        Catch ex As Exception
            ' Error lines throughout use -1 as the second WriteReport argument, and progress lines
            ' use enumReportErrorType.Info.
            WriteReport("RunImportUsingPBFiles - error: " & ex.Message, -1)
        End Try


        'PB-60
        Return String.Empty

    End Function

    ''' <summary>
    ''' Opens a session on the document server and reports the outcome twice: as the Boolean result
    ''' and as internalStatus, 0 when connected and 4 when not. pDMS, pSessions and pSession are
    ''' replaced on every call, so the reconnect loops elsewhere read pSession.Connected afterwards
    ''' to judge the newest session.
    ''' </summary>
    Friend Function LoginToInterwoven(ByVal inServer As String, ByVal inUsername As String, ByVal inPass As String, Optional ByVal inDMS As String = "") As Boolean

        Try

            WriteReport("executing ...", enumReportErrorType.Info)

            ' Reset here so a failure left by an earlier call does not outlive a successful login.
            internalStatus = 0

            WriteReport("Create worksite object ...", enumReportErrorType.Info)
            pDMS = New ManDMS

            Dim vlogonDMS As String
            Dim vlogonName As String
            Dim vlogonPassword As String

            WriteReport("Checking the login details ...", enumReportErrorType.Info)

            ' The globals are used only when all three arguments are empty. If any one is
            ' supplied, all three come from the arguments, so passing just a server name logs in
            ' with an empty user name and password.
            If inServer = "" And inUsername = "" And inPass = "" Then
                vlogonDMS = glogondms
                vlogonName = glogonname
                vlogonPassword = glogonpassword
            Else
                vlogonDMS = inServer
                vlogonName = inUsername
                vlogonPassword = inPass
            End If

            WriteReport("Create session details ...", enumReportErrorType.Info)
            pSessions = pDMS.Sessions

            ' Sessions.Add takes the server name chosen above. Whether a usable connection exists
            ' is judged only afterwards, through pSession.Connected.
            pSession = pSessions.Add(vlogonDMS)
            WriteReport("Try the Login to interwoven on dms : " & glogondms & " using userid:" & vlogonName, enumReportErrorType.Info)

            ' Success is read from Connected rather than from a return value, so a Login that
            ' returns without connecting takes the Else branch with status 4.
            pSession.Login(vlogonName, vlogonPassword)

            If pSession.Connected Then
                WriteReport("Login to interwoven was Successful on dms : " & glogondms, enumReportErrorType.Info)
                Return True
            Else
                WriteReport("Login to interwoven was not successful - Import routine can not proceed", enumReportErrorType.Info)
                internalStatus = 4
                Return False
            End If

        Catch ex As Exception
            ' An exception counts as a failed login (4). The message box is shown only to a manual
            ' import, so the automatic import is never held up by it.
            internalStatus = 4
            If Not bUsePBFiles Then MsgBox("LoginToInterwoven, error: " & ex.Message)
            WriteReport("LoginToInterwoven, error: " & ex.Message, -1)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Logs out only a session that has been created. pSession stays assigned afterwards.
    ''' </summary>
    Friend Sub LogoutFromInterwoven()

        WriteReport("Loging out from interwoven ...", enumReportErrorType.Info)
        If pSession Is Nothing = False Then
            pSession.Logout()
            WriteReport("Log out from interwoven ... successful", enumReportErrorType.Info)
        End If

    End Sub

#Region "Logic for new structure of interwoven"
    'PB-97
    Private Function CheckInFileNoResult() As Integer

        ' CheckInFileNoResult files the one document described by oFileProfile, which
        ' CreateFileProfile must fill first. It reconnects if needed, looks up gdatabase, resolves
        ' a workspace through up to four searches and a folder inside it, sets profile attributes
        ' with lookup checks, checks the file in and links it to the folder. Failures are reported
        ' through internalStatus (5, 7, 8) and errorvalue (201, 202, 205), and an early exit
        ' returns -1.
        Dim vDMSString As New ManStrings
        Dim cont As Boolean
        Dim vUseDMS As String
        Dim oAttrib As IManCustomAttribute
        Dim oAttribs As IManCustomAttributes
        Dim oFolder As IManDocumentFolder
        Dim oError As IManProfileError
        Dim oErrors As IManProfileErrors
        Dim oFolderParams As IManFolderSearchParameters
        ' startWSFLag stays 0 unless a workspace has been confirmed. The block after
        ' StartSubFolder uses it to decide whether the folder search runs at all.
        Dim startWSFLag As Integer
        Dim vConnectAttempt As Integer
        Dim objCheckInResult As IManCheckinResult

        Dim oDatabase As IManDatabase
        Dim oDocument As IManDocument
        Dim oWorkspace As IManWorkspace
        Dim oUser As IManUser

        Dim oSubFolders As IManFolders
        Dim Y, X As Integer
        Dim vThisFolder() As String
        Dim oThisFolder As IManFolders
        Dim vProfParams As IManProfileSearchParameters
        Dim vWorkspaceParams As IManWorkspaceSearchParameters
        Dim oWorkspaces As IManFolders
        Dim oDocuments As IManDocuments

        'mark results as being optimistic
        internalStatus = 0
        ' Reset for each document so the callers read only this call's result. Any value other
        ' than 200 afterwards keeps the file out of the backup in ProcessMETADATAFiles.
        errorvalue = 200

        'mark that we want to use a workspace
        bUseWorkspace = False
        ' Both flags are shared fields read at FileDocToFolder. Clearing them first stops the
        ' previous document's values from deciding whether this one is linked to a folder.
        bFolderNotInUse = False


        ' The database comes from the gdatabase setting for every document, because the metadata
        ' carries no database field.
        vUseDMS = gdatabase

        WriteReport("Contacting current database: " & vUseDMS, enumReportErrorType.Info)

        WriteReport("current Workspace: " & oFileProfile.DocWorkspace, enumReportErrorType.Info)

        ' Clearing oFolder matters because the later test oFolder Is Nothing is how the code
        ' decides that no folder matched.
        oFolder = Nothing
        oSubFolders = Nothing

        Try

            'attempts to filed in a workspace first!
            If Not pSession.Connected Then
                ' Makes up to three new logins with the global credentials. Each LoginToInterwoven
                ' call replaces pSession, so the Connected test reads the newest session. Example:
                ' fail, fail, connect sets cont True on the third pass.
                cont = False
                WriteReport("No session available - Attempting to established connection ...", enumReportErrorType.Info)
                For vConnectAttempt = 1 To 3
                    WriteReport("Attempting to established connection " & vConnectAttempt & " of 3 ...", enumReportErrorType.Info)
                    'force a dms log on so that 
                    LoginToInterwoven(glogondms, glogonname, glogonpassword)
                    If pSession.Connected Then
                        cont = True
                        Exit For
                    End If
                Next

                'after the loop if we have a bad loging we need to bug out completely
                If Not cont Then
                    ' Ends with status 8 and -1. errorvalue stays 200, so the Finally writes its
                    ' success text, and ProcessFilesToInterwoven then changes the -1 into
                    ' errorvalue 201, which keeps the file in gregdir.
                    internalStatus = 8
                    WriteReport("The session cannot be established - import routine can not continue", -1)
                    Return -1
                Else
                    WriteReport("Session available - session status: " & pSession.Connected, enumReportErrorType.Info)
                End If
            End If

            '''''''''''''''''''''''''''''''
            'Attemt to file the document in a database
            oDatabase = pSession.Databases.ItemByName(vUseDMS)

            ' ItemByName looks the database up by name on the session. A Nothing result ends the
            ' document with status 7 before any search parameters are built.
            If oDatabase Is Nothing Then
                WriteReport("The database cannot be found on the current session - import routine can not continue", -1)
                internalStatus = 7
                Return -1
            End If

            ' Define folder related information
            If Not oFileProfile.DocWorkspace = "cchnovalue" Then

                ' The whole workspace and folder block runs only when the metadata names a
                ' workspace. With DocWorkspace blank ("cchnovalue"), bUseWorkspace stays False and
                ' the document is checked in without being linked to any folder.
                WriteReport("Optimising components to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                'Specify the name of the database to search. 
                vDMSString.Add(oDatabase.Name)

                'Instantiate the FolderSearchParameters object. 
                oFolderParams = pDMS.CreateFolderSearchParameters()
                WriteReport("Optimising the Folder search parameters to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                'Instantiate a ProfileSearchParameters object. 
                vProfParams = pDMS.CreateProfileSearchParameters()
                WriteReport("Optimising the Profile search parameters to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                'Instantiate a WorkspaceSearchParameters object. 
                vWorkspaceParams = pDMS.CreateWorkspaceSearchParameters()
                WriteReport("Optimising the Workspace search parameters to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                WriteReport("Components optimised ...processing", enumReportErrorType.Info)

                'Specify the attributes and their desired values. 
                WriteReport("Searching for the Workspace: " & oFileProfile.DocWorkspace & " using Unique Custom1 value: " & oFileProfile.DocCustom1, enumReportErrorType.Info)

                WriteReport("Adding " & oFileProfile.DocCustom1 & " to profile parameters", enumReportErrorType.Info)
                ' vProfParams starts with Custom1 only. Level 1 searches with it, level 3 adds
                ' Custom2 and Custom3 to it, and level 4 clears it and rebuilds it.
                vProfParams.Add(imProfileAttributeID.imProfileCustom1, oFileProfile.DocCustom1)

                WriteReport("Adding " & oFileProfile.DocWorkspace & " to profile parameters", enumReportErrorType.Info)
                ' Level 1 wraps the workspace name in literal double quotes, so a workspace called
                ' Smith is searched as "Smith" together with Custom1. Level 2 retries with the
                ' bare name.
                vWorkspaceParams.Add(imFolderAttributeID.imFolderName, """" & oFileProfile.DocWorkspace & """")

                ' Execute search- This search uses Custom 1 (Archive ID) to identify the workspace desenation,
                ' this is the most secure value to identify the destination name as it is Unique
                WriteReport("Execute LEVEL 1 search  ...", enumReportErrorType.Info)

                Try
                    ' Level 1 asks the database for workspaces that match both the quoted name and
                    ' Custom1. A search exception is logged here instead of ending the method.
                    oWorkspaces = oDatabase.SearchWorkspaces(vProfParams, vWorkspaceParams)
                Catch ex As Exception
                    WriteReport("Execute LEVEL 1 search failed ... error" & ex.Message & " Component: SearchWorkspaceExceptionLevel1 Inner exception: " & ex.InnerException.Message, -1)
                End Try

                'if we do not fined the workspace with the above then try to refine a little
                If oWorkspaces.Empty = True Then
                    ' Level 2 drops Custom1 by passing a fresh, empty profile parameter set and
                    ' searches by the unquoted name only. vProfParams itself still holds Custom1
                    ' for level 3.
                    WriteReport("LEVEL 1 search failed ... Try LEVEL 2 search ...", enumReportErrorType.Info)

                    'clear out the profile search
                    vWorkspaceParams.Clear()

                    'search for the workspace by the name specified in metadata
                    vWorkspaceParams.Add(imFolderAttributeID.imFolderName, oFileProfile.DocWorkspace)

                    ' Execute search 
                    Try
                        oWorkspaces = oDatabase.SearchWorkspaces(pDMS.CreateProfileSearchParameters(), vWorkspaceParams)
                    Catch ex As Exception
                        WriteReport("Execute LEVEL 2 search failed ... error " & ex.Message & " Component: SearchWorkspaceExceptionLevel2 inner exception: " & ex.InnerException.Message, -1)
                    End Try

                    If oWorkspaces.Empty = True Then

                        ' Level 3 runs only when level 2 also found nothing. The name criterion is
                        ' cleared and Custom2 and Custom3 are added beside Custom1, so a workspace
                        ' must match all three values. The search goes through the session with
                        ' vDMSString, which lists only this database.
                        WriteReport("LEVEL 2 search failed ... Try LEVEL 3 search ...", enumReportErrorType.Info)
                        WriteReport("Optimising Level 3 parameters ...", enumReportErrorType.Info)

                        'clear out all the previous definitions.
                        vWorkspaceParams.Clear()

                        'add further search parameters

                        '''''''''''''''''''''''''
                        'Specify the attributes and their desired values. 
                        WriteReport("Adding " & oFileProfile.DocCustom2 & " to profile parameters", enumReportErrorType.Info)
                        vProfParams.Add(imProfileAttributeID.imProfileCustom2, oFileProfile.DocCustom2)

                        WriteReport("Adding " & oFileProfile.DocCustom3 & " to profile parameters", enumReportErrorType.Info)
                        vProfParams.Add(imProfileAttributeID.imProfileCustom3, oFileProfile.DocCustom3)

                        ' Execute search
                        Try
                            oWorkspaces = pSession.SearchWorkspaces(vDMSString, vProfParams, vWorkspaceParams)
                        Catch ex As Exception
                            WriteReport("Execute LEVEL 3 search failed..." & ex.Message & " Component: SearchWorkspaceExceptionLevel3 Inner error: " & ex.InnerException.Message, -1)
                        End Try
                    End If

                    If oWorkspaces.Empty = True Then
                        ' Level 4 runs when levels 1 to 3 all found nothing. It clears both
                        ' parameter sets and searches on Custom1 alone, without any name.
                        WriteReport("LEVEL 3 search failed ... Try LEVEL 4 search ...", enumReportErrorType.Info)
                        WriteReport("Optimising Level 4 parameters ...", enumReportErrorType.Info)
                        'clear out all the previous definitions.
                        vWorkspaceParams.Clear()
                        vProfParams.Clear()

                        'add further search parameters
                        WriteReport("Adding " & oFileProfile.DocCustom1 & " to profile parameters", enumReportErrorType.Info)
                        vProfParams.Add(imProfileAttributeID.imProfileCustom1, oFileProfile.DocCustom1)

                        ' Execute search
                        Try
                            oWorkspaces = oDatabase.SearchWorkspaces(vProfParams, vWorkspaceParams)
                        Catch ex As Exception
                            WriteReport("Execute LEVEL 4 search failed..." & ex.Message & " Component: SearchWorkspaceExceptionLevel4 Inner error: " & ex.InnerException.Message, -1)
                        End Try
                    End If


                End If

                ' After the search cascade an empty result has two outcomes, chosen by
                ' DocCheckinAll, the last value read from the metadata file.
                If oWorkspaces.Empty = True Then
                    ' If DocCheckinAll is "cchnovalue", there is no fallback and the file fails
                    ' with errorvalue 202. Any other value jumps ahead with startWSFLag still 0,
                    ' which skips the folder search, and with no folder to link the document to.
                    If Not oFileProfile.DocCheckinAll = "cchnovalue" Then
                        WriteReport("The Workspace defined does not exist - Proceed to 'File into All Workspace' instead", enumReportErrorType.Info)
                        ' With bFolderNotInUse True, bUseWorkspace still becomes True at
                        ' StartAllFolder, but FileDocToFolder needs bFolderNotInUse to be False
                        ' before it links anything.
                        bFolderNotInUse = True
                        GoTo StartSubFolder
                    Else
                        'clear down and get out completely
                        WriteReport("The Workspace defined does not exist - exiting routine - No instruction to 'File to All Workspace'", enumReportErrorType.Info)
                        ' errorvalue 202 makes the Finally append a workspace-not-found line to
                        ' sErrorFileImport and keeps this file out of the backup.
                        errorvalue = 202
                        startWSFLag = 0
                        Return -1
                    End If
                End If

                WriteReport(oWorkspaces.Count & " Workspace found ...", enumReportErrorType.Info)

                'If more than one workspace identified then we need to apply further tests
                If oWorkspaces.Count > 1 Then
                    WriteReport("More than 1 workspace found, executing LEVEL 3 search ...", enumReportErrorType.Info)
                    WriteReport("Optimising Level 3 parameters ...", enumReportErrorType.Info)

                    'clear out all the previous definitions.
                    vWorkspaceParams.Clear()

                    'Specify the attributes and their desired values. 
                    WriteReport("Adding " & oFileProfile.DocCustom2 & " to profile parameters", enumReportErrorType.Info)
                    vProfParams.Add(imProfileAttributeID.imProfileCustom2, oFileProfile.DocCustom2)

                    WriteReport("Adding " & oFileProfile.DocCustom3 & " to profile parameters", enumReportErrorType.Info)
                    vProfParams.Add(imProfileAttributeID.imProfileCustom3, oFileProfile.DocCustom3)

                    ' Execute search
                    Try
                        oWorkspaces = pSession.SearchWorkspaces(vDMSString, vProfParams, vWorkspaceParams)
                    Catch ex As Exception
                        WriteReport("Execute LEVEL 3 search failed..." & ex.Message & " Component: SearchWorkspaceExceptionLevel3MultipleWorkspace  Inner Exception: " & ex.InnerException.Message, -1)
                    End Try

                End If

                ' Checked again because the narrowing search may have matched nothing. With
                ' DocCheckinAll set, this only writes a log line and execution continues below.
                If oWorkspaces.Empty = True Then
                    If Not oFileProfile.DocCheckinAll = "cchnovalue" Then
                        WriteReport("Can not find specific Workspace to file the document - Proceed to 'File into All Workspace' instead", enumReportErrorType.Info)
                    Else
                        'clear down and get out completely
                        WriteReport("Can not find specific Workspace to file the document - exiting routine - No instruction to 'File to All Workspace'", enumReportErrorType.Info)
                        errorvalue = 202
                        startWSFLag = 0
                        Return -1
                    End If
                End If

                ' The loops here index from 1 to Count, so ItemByIndex(Count) is the last
                ' workspace found, and it is only named in the report. Setting startWSFLag to 1
                ' enables the folder search below.
                WriteReport(("Workspace " & oWorkspaces.ItemByIndex(oWorkspaces.Count).Name & " found - locating " & oFileProfile.DocFolder & " folder"), enumReportErrorType.Info)
                startWSFLag = 1

                ' Define folder related information
                'PB-109
StartSubFolder:
                ' Err.Clear resets the legacy VB error object. The code after this label is
                ' reached both in sequence and by the jump from the empty-workspace branch.
                Err.Clear()
                ' DocFolder is split on backslashes. Example: "Letters" gives one element (UBound
                ' 0), "Client\Letters" gives UBound 1 and "Client\Matter\Letters" gives UBound 2.
                vThisFolder = Split(oFileProfile.DocFolder, "\")

                'PB-68
                If Not startWSFLag = 1 Then                'Only start if it's the workspace flag to start
                    GoTo StartAllFolder
                End If

                If oWorkspaces.Count > 0 Then

                    ' Every workspace found is searched in turn, and a match in a later workspace
                    ' replaces oFolder from an earlier one. With several workspaces, the folder
                    ' from the last one that matches is used.
                    For X = 1 To oWorkspaces.Count

                        WriteReport("Execute folder search ...", enumReportErrorType.Info)

                        'start searching the sub folder from the root of the workspace
                        oSubFolders = oWorkspaces.ItemByIndex(X).SubFolders

                        ' A workspace without a SubFolders collection stops the search of all
                        ' remaining workspaces with errorvalue 204. The Finally does not report
                        ' 204, but because it is not 200 the file is kept out of the backup. If no
                        ' folder was found and DocCheckinAll is blank, 205 replaces it.
                        If oSubFolders Is Nothing Then
                            errorvalue = 204
                            Exit For
                        End If

                        'PB-100
                        If UBound(vThisFolder) > 1 Then
                            WriteReport("Searching for more than one folder ...", enumReportErrorType.Info)
                            For Y = 1 To UBound(vThisFolder)
                                ' With more than one subfolder at this level, FindFolder is asked
                                ' for the segment. A non-Nothing result becomes the collection
                                ' searched for the next segment.
                                If oSubFolders.Count > 1 Then
                                    WriteReport("Find folder in the stack ... " & vThisFolder(Y), enumReportErrorType.Info)

                                    'PB-100
                                    ' Call the new function to find the target workspace by searching through the folder in the workspace.
                                    ' This function recursive and identify the required folder through the structural hierarchy

                                    oThisFolder = FindFolder(oSubFolders, vThisFolder(Y))

                                    If Not oThisFolder Is Nothing Then
                                        WriteReport("More than one folder found in " & vThisFolder(Y) & "; searching subfolder for mathing folder ...", enumReportErrorType.Info)
                                        oSubFolders = oThisFolder

                                    Else
                                        ' When FindFolder returns Nothing, only the last subfolder
                                        ' in the collection is compared with the segment. A match
                                        ' becomes oFolder, and no match leaves oFolder as it was.
                                        WriteReport("Folder " & vThisFolder(Y) & " ...found - matching identity of the folder", enumReportErrorType.Info)
                                        'searching for identic folder because from the stack we cannot get one.
                                        If oSubFolders.ItemByIndex(oSubFolders.Count).Name = vThisFolder(Y) Then
                                            oFolder = oSubFolders.ItemByIndex(oSubFolders.Count)
                                            WriteReport("Folder " & oFolder.Name & " ...match", enumReportErrorType.Info)
                                        End If

                                    End If

                                Else
                                    'PB-134
                                    If oSubFolders.Count < UBound(vThisFolder) Then
                                        WriteReport("The destination folder count not the same with source folder ... cannot continue", enumReportErrorType.Info)
                                        Exit For
                                    End If

                                    WriteReport("Searching and matching the folder " & vThisFolder(Y), enumReportErrorType.Info)
                                    If oSubFolders.ItemByIndex(oSubFolders.Count).Name = vThisFolder(Y) Then
                                        oFolder = oSubFolders.ItemByIndex(oSubFolders.Count)
                                        WriteReport("Folder " & oFolder.Name & " ...match", enumReportErrorType.Info)
                                    Else
                                        Exit For
                                    End If

                                End If
                            Next
                        Else
                            ' One- and two-segment paths are compared whole against the names of
                            ' the workspace's top-level folders. Example: "Letters" matches a top
                            ' folder named Letters, while "Client\Letters" is compared as that
                            ' full string, backslash included.
                            WriteReport("Searching for folder " & oFileProfile.DocFolder & " ...", enumReportErrorType.Info)
                            If oSubFolders.Count > 0 Then

                                'go through folders to find the one we are interested in.
                                For Y = 1 To oSubFolders.Count
                                    WriteReport("Processing folder " & oSubFolders.ItemByIndex(Y).Name, enumReportErrorType.Info)
                                    ' The first top-level folder with an equal name is taken and
                                    ' the inner loop ends. The outer loop still moves on to the
                                    ' next workspace.
                                    If oSubFolders.ItemByIndex(Y).Name = oFileProfile.DocFolder Then
                                        oFolder = oSubFolders.ItemByIndex(Y)
                                        WriteReport("Folder " & oFolder.Name & " ...found", enumReportErrorType.Info)
                                        'we have found the folder that we want, so get out
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                    Next

                End If

                'PB-102
                If oFolder Is Nothing Then
                    'PB-73
                    If Not oFileProfile.DocCheckinAll = "cchnovalue" Then
                        ' No folder matched. With DocCheckinAll set, the document is still checked
                        ' in to the database, but with bFolderNotInUse True it is never linked to
                        ' a folder.
                        WriteReport("Destination folder does not exist - Proceed to 'File into All Workspace' instead", enumReportErrorType.Info)
                        bFolderNotInUse = True

                        'File in was we resolved the workspace
                    Else
                        'clear down and get out completely
                        WriteReport("Destination folder does not exist - exiting routine - No instruction to 'File to All Workspace'", enumReportErrorType.Info)
                        ' errorvalue 205 makes the Finally record a folder-not-found line and
                        ' keeps the file out of the backup.
                        errorvalue = 205
                        Return -1
                        'No folder defined - error
                    End If
                End If

' StartAllFolder is reached after the folder search or directly by the jump from the
' StartSubFolder block. In both cases bUseWorkspace turns True here.
StartAllFolder:

                'flag that we WILL be using a WORKSPACE
                bUseWorkspace = True
            End If

            ''''''''''''''''''''''''''''''''''''''''''
            'Set the attributes
            oDocument = oDatabase.CreateDocument

            'Set the attributes of the document - into which to checkin your Word document
            'check that this filed is in fact used
            WriteReport("Set attribute docname: " & oFileProfile.DocName, enumReportErrorType.Info)
            ' A blank name falls back to gdefaultname, so every document gets a description.
            If Not oFileProfile.DocName = "cchnovalue" Then
                ' Every "cchnovalue" test below means the metadata line was 17 characters or
                ' shorter, or blank after its 17th character, as ProcessMETADATAFiles reads it.
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileDescription, oFileProfile.DocName)
            Else
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileDescription, gdefaultname)
                WriteReport("Set attribute docname: " & oFileProfile.DocName, enumReportErrorType.Info)
            End If

            WriteReport("Set attribute author: " & oFileProfile.DocAuthor, enumReportErrorType.Info)
            ' A blank author leaves the author attribute unset. A given author must be found by
            ' GetUser in the database, or the document ends with status 5 before check-in.
            If Not oFileProfile.DocAuthor = "cchnovalue" Then
                'apply rule to the author field so it will fall back to the defualt profile if the user id is not available
                oUser = oDatabase.GetUser(oFileProfile.DocAuthor)

                If oUser Is Nothing Then
                    WriteReport("the author defined does not exist - cannot proceed", -1)
                    internalStatus = 5
                    Return -1
                Else
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileAuthor, oFileProfile.DocAuthor)
                End If
            End If
            WriteReport("Set attribute operator: " & oFileProfile.DocOperator, enumReportErrorType.Info)
            ' Operator, type and class are mandatory, and each blank value ends the document with
            ' status 5 and -1. errorvalue stays 200, so ProcessFilesToInterwoven turns it into 201
            ' and the file is not backed up.
            If Not oFileProfile.DocOperator = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileOperator, oFileProfile.DocOperator)
            Else
                WriteReport("Operator field is mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                internalStatus = 5
                Return -1
                'default is manatory for this operation - so do not upload if it fails
            End If
            WriteReport("Set attribute type: " & oFileProfile.DocType, enumReportErrorType.Info)
            If Not oFileProfile.DocType = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileType, oFileProfile.DocType)
            Else
                WriteReport("Type field is mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                internalStatus = 5
                Return -1
            End If

            WriteReport("Set attribute class: " & oFileProfile.DocClass, enumReportErrorType.Info)
            If Not oFileProfile.DocClass = "cchnovalue" Then
                'apply the default here of the client id is not found
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileClass, oFileProfile.DocClass)
            Else
                'mark to fail hard at this point
                WriteReport("Class field is mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                internalStatus = 5
                Return -1
            End If


            '20070309 - if all else fails, this one has to be used to provide some sort of security.
            '	20070907 - -1 security does not work, so overriding the value defined in pb file
            WriteReport("Set attribute security: " & oFileProfile.DocDefaultSecurity, enumReportErrorType.Info)
            ' Default security is set only when SearchCustomAttributes finds the value as an
            ' enabled ID. An unknown value is left off silently, without any status change.
            If Not oFileProfile.DocDefaultSecurity = "cchnovalue" Then

                'attempt to fall back to the default only if it is not a generic identifier and the value is >-1
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocDefaultSecurity, imProfileAttributeID.imProfileDefaultSecurity, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileDefaultSecurity, oFileProfile.DocDefaultSecurity)
                End If
            End If


            WriteReport("Set attribute location: " & oFileProfile.DocFolder, enumReportErrorType.Info)
            ' Location takes the raw DocFolder text, backslashes included, whether or not a
            ' matching folder was found.
            If Not oFileProfile.DocFolder = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileLocation, oFileProfile.DocFolder)
            End If

            WriteReport("Set attribute subclass: " & oFileProfile.DocSubClass, enumReportErrorType.Info)
            If Not oFileProfile.DocSubClass = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileSubClass, oFileProfile.DocSubClass)
            End If

            WriteReport("Set attribute custom1: " & oFileProfile.DocCustom1, enumReportErrorType.Info)
            'test the class codes always and try to fall back to generic codes
            If Not oFileProfile.DocCustom1 = "cchnovalue" Then
                ' Custom1 is required and must exist as an enabled lookup entry, so a blank or
                ' unknown value ends the document with status 5. It is also the key of the level 1
                ' and level 4 workspace searches.
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom1, imProfileAttributeID.imProfileCustom1, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom1, oFileProfile.DocCustom1)
                Else
                    WriteReport("Custom1 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom1, -1)
                    internalStatus = 5
                    Return -1
                End If
            Else
                WriteReport("Custom1 field is required for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom1, -1)
                internalStatus = 5
                Return -1
            End If

            WriteReport("Set attribute custom2: " & oFileProfile.DocCustom2, enumReportErrorType.Info)
            ' Custom2 is optional, but a value the lookup cannot find ends the document the same
            ' way as a bad Custom1.
            If Not oFileProfile.DocCustom2 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom2, imProfileAttributeID.imProfileCustom2, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom2, oFileProfile.DocCustom2)
                Else
                    WriteReport("Custom2 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom2, -1)
                    internalStatus = 5
                    Return -1
                End If
            End If

            WriteReport("Set attribute custom3: " & oFileProfile.DocCustom3, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom3 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom3, imProfileAttributeID.imProfileCustom3, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom3, oFileProfile.DocCustom3)
                Else
                    WriteReport("Custom3 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom3, -1)
                    ' For Custom3 to Custom12, and for Custom29 and Custom30, an unknown value
                    ' sets status 5 without returning. The attribute is left unset and the
                    ' document is still checked in. ProcessFilesToInterwoven then returns False,
                    ' but errorvalue stays 200, so the files are still backed up.
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom4: " & oFileProfile.DocCustom4, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom4 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom4, imProfileAttributeID.imProfileCustom4, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom4, oFileProfile.DocCustom4)
                Else
                    WriteReport("Custom4 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom4, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom5: " & oFileProfile.DocCustom5, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom5 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom5, imProfileAttributeID.imProfileCustom5, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom5, oFileProfile.DocCustom5)
                Else
                    WriteReport("Custom5 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom5, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom6: " & oFileProfile.DocCustom6, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom6 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom6, imProfileAttributeID.imProfileCustom6, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom6, oFileProfile.DocCustom6)
                Else
                    WriteReport("Custom6 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom6, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom7: " & oFileProfile.DocCustom7, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom7 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom7, imProfileAttributeID.imProfileCustom7, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom7, oFileProfile.DocCustom7)
                Else
                    WriteReport("Custom7 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom7, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom8: " & oFileProfile.DocCustom8, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom8 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom8, imProfileAttributeID.imProfileCustom8, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom8, oFileProfile.DocCustom8)
                Else
                    WriteReport("Custom8 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom8, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom9: " & oFileProfile.DocCustom9, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom9 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom9, imProfileAttributeID.imProfileCustom9, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom9, oFileProfile.DocCustom9)
                Else
                    WriteReport("Custom9 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom9, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom10: " & oFileProfile.DocCustom10, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom10 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom10, imProfileAttributeID.imProfileCustom10, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom10, oFileProfile.DocCustom10)
                Else
                    WriteReport("Custom10 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom10, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom11: " & oFileProfile.DocCustom11, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom11 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom11, imProfileAttributeID.imProfileCustom11, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom11, oFileProfile.DocCustom11)
                Else
                    WriteReport("Custom11 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom11, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom12: " & oFileProfile.DocCustom12, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom12 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom12, imProfileAttributeID.imProfileCustom12, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom12, oFileProfile.DocCustom12)
                Else
                    WriteReport("Custom12 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom12, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom13: " & oFileProfile.DocCustom13, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom13 = "cchnovalue" Then
                ' Custom13 to Custom16 and Custom21 to Custom28 are copied as given, with no
                ' lookup check.
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom13, oFileProfile.DocCustom13)
            End If
            WriteReport("Set attribute custom14: " & oFileProfile.DocCustom14, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom14 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom14, oFileProfile.DocCustom14)
            End If
            WriteReport("Set attribute custom15: " & oFileProfile.DocCustom15, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom15 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom15, oFileProfile.DocCustom15)
            End If
            WriteReport("Set attribute custom16: " & oFileProfile.DocCustom16, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom16 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom16, oFileProfile.DocCustom16)
            End If
            WriteReport("Set attribute custom17: " & oFileProfile.DocCustom17, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom17 = "cchnovalue" Then
                ' Custom17 to Custom20 are compared with the number 0, which makes VB convert the
                ' text to a number. "0" leaves the field unset and any other number is set. Text
                ' that is not numeric raises a conversion error, which the outer Catch turns into
                ' errorvalue 201.
                If Not oFileProfile.DocCustom17 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom17, oFileProfile.DocCustom17)
                End If
            End If

            WriteReport("Set attribute custom18: " & oFileProfile.DocCustom18, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom18 = "cchnovalue" Then
                If Not oFileProfile.DocCustom18 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom18, oFileProfile.DocCustom18)
                End If
            End If

            'start having issue with custom19 and custom20
            WriteReport("Set attribute custom19: " & oFileProfile.DocCustom19, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom19 = "cchnovalue" Then
                If Not oFileProfile.DocCustom19 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom19, oFileProfile.DocCustom19)
                End If
            End If

            'start having issue with custom19 and custom20
            WriteReport("Set attribute custom20: " & oFileProfile.DocCustom20, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom20 = "cchnovalue" Then
                If Not oFileProfile.DocCustom20 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom20, oFileProfile.DocCustom20)
                End If
            End If


            WriteReport("Set attribute custom21: " & oFileProfile.DocCustom21, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom21 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom21, oFileProfile.DocCustom21)
            End If
            WriteReport("Set attribute custom22: " & oFileProfile.DocCustom22, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom22 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom22, oFileProfile.DocCustom22)
            End If
            WriteReport("Set attribute custom23: " & oFileProfile.DocCustom23, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom23 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom23, oFileProfile.DocCustom23)
            End If
            WriteReport("Set attribute custom24: " & oFileProfile.DocCustom24, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom24 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom24, oFileProfile.DocCustom24)
            End If
            WriteReport("Set attribute custom25: " & oFileProfile.DocCustom25, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom25 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom25, oFileProfile.DocCustom25)
            End If
            WriteReport("Set attribute custom26: " & oFileProfile.DocCustom26, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom26 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom26, oFileProfile.DocCustom26)
            End If
            WriteReport("Set attribute custom27: " & oFileProfile.DocCustom27, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom27 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom27, oFileProfile.DocCustom27)
            End If
            WriteReport("Set attribute custom28: " & oFileProfile.DocCustom28, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom28 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom28, oFileProfile.DocCustom28)
            End If

            WriteReport("Set attribute custom29: " & oFileProfile.DocCustom29, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom29 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom29, imProfileAttributeID.imProfileCustom29, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom29, oFileProfile.DocCustom29)
                Else
                    WriteReport("Custom29 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom29, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom30: " & oFileProfile.DocCustom30, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom30 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom30, imProfileAttributeID.imProfileCustom30, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom30, oFileProfile.DocCustom30)
                Else
                    WriteReport("Custom30 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom30, -1)
                    internalStatus = 5

                End If
            End If

            'try to checkin the document first time around
            Try

                WriteReport("Checkin Document " & oFileProfile.DocFilename & " ... ", enumReportErrorType.Info)

                ' CheckInExWithResults uploads DocFilename as a new document without keeping it
                ' checked out, records a new-document history event with the application name and
                ' comment given here, and passes DocFolder as the location text. The result object
                ' carries Succeeded and, on failure, ErrorList, ErrorMessage and ErrorCode.
                objCheckInResult = oDocument.CheckInExWithResults(oFileProfile.DocFilename, imCheckinDisposition.imCheckinNewDocument, imCheckinOptions.imDontKeepCheckedOut, imHistEvent.imHistoryNew, "Paper Buster", "Paper Buster File Import", oFileProfile.DocFolder)
                If objCheckInResult.Succeeded = True Then
                    ' If the checkin of the document succeeded, release the document's
                    ' global reference, and create a new global reference for the check-in clone
                    WriteReport("Document imported into interwoven successfully", enumReportErrorType.Info)
                    ' The jump lands just past this Try block, where execution would continue
                    ' anyway once the check-in has succeeded.
                    GoTo FileDocToFolder
                Else
                    ' Each profile error is logged with its attribute ID and code before the
                    ' method gives up with errorvalue 201.
                    oErrors = objCheckInResult.ErrorList
                    For Each oError In oErrors
                        WriteReport("Description: " & oError.Description & vbNewLine & "Attrib: " & oError.AttribID & vbNewLine & "Error Code: " & oError.ErrorCode & vbNewLine, -1)
                    Next oError
                    'rapid debug on error
                    errorvalue = 201
                    ' The message box holds the method until someone dismisses it, and only then
                    ' does the method return -1.
                    MsgBox(objCheckInResult.ErrorMessage & vbNewLine & "Error Code: " & objCheckInResult.ErrorCode & vbNewLine)
                    Return -1
                End If

            Catch ex As Exception
                ' An exception from the check-in call fails the file as a general check-in error.
                WriteReport("Checkin Document " & oFileProfile.DocFilename & " ... ERROR, " & ex.Message, -1)
                errorvalue = 201
                Return -1
            End Try
FileDocToFolder:

            'if using a workspare
            If bUseWorkspace And Not bFolderNotInUse Then
                WriteReport("Linking document to folder", enumReportErrorType.Info)
                Try
                    If oFolder Is Nothing = False Then
                        oDocuments = oFolder.Contents
                        ' AddDocumentReference puts a reference to the checked-in document into
                        ' the folder's contents. A failure here is only logged: errorvalue stays
                        ' 200, so the file still counts as imported and is backed up.
                        oDocuments.AddDocumentReference(oDocument)
                    End If
                    WriteReport("Linking document " & oFileProfile.DocName & " to folder " & oFolder.Name & " ... Done", enumReportErrorType.Info)
                Catch ex As Exception
                    WriteReport("Linking document " & oFileProfile.DocName & " to folder " & oFolder.Name & " ... error", -1)
                End Try
            End If

        Catch
            ' The bare Catch covers any exception not handled inside, such as one from an
            ' attribute lookup. Execution then passes through the Finally to the final Return 0,
            ' so such a failure returns 0 with errorvalue 201 rather than -1.
            errorvalue = 201
        Finally
            ' The Finally runs on every exit, the early Return -1 cases included, and drops the
            ' local COM references.
            oDocument = Nothing
            oDocuments = Nothing
            oDatabase = Nothing
            oFolderParams = Nothing
            vProfParams = Nothing
            vWorkspaceParams = Nothing
            oSubFolders = Nothing
            oWorkspaces = Nothing
            vDMSString = Nothing
            oFolder = Nothing
            oAttribs = Nothing
            oAttrib = Nothing
            objCheckInResult = Nothing
            oDocuments = Nothing
            oWorkspace = Nothing
            oWorkspaces = Nothing

            'PB-60
            If errorvalue = 202 Then
                sErrorFileImport = sErrorFileImport & "File: " & oFileProfile.DocFilename & ", Reason: workspace '" & oFileProfile.DocWorkspace & "' not exists" & vbNewLine
                'PB-76    
            ElseIf errorvalue = 205 Then
                sErrorFileImport = sErrorFileImport & "File: " & oFileProfile.DocFilename & ", Reason: folder '" & oFileProfile.DocFolder & "' not exists" & vbNewLine
                'PB-57
            ElseIf errorvalue = 201 Then
                sErrorFileImport = sErrorFileImport & "File: " & oFileProfile.DocFilename & ", Reason: General checkin file error" & vbNewLine
            Else
                sErrorFileImport = "All file successfuly imported... "
            End If


            ' The report shows sErrorFileImport as it stands after this document, including lines
            ' from earlier files since the last success.
            WriteReport(sErrorFileImport, enumReportErrorType.Info) 'write the current status to file 

            WriteReport("Exiting import routine ....", enumReportErrorType.Info)

            ' Both shared fields are cleared after every document, whether it succeeded or not.
            ' The next file needs metadataarray reloaded by ProcessMETADATAFiles and oFileProfile
            ' rebuilt by CreateFileProfile.
            metadataarray = Nothing
            oFileProfile = Nothing

        End Try

        ' Early exits return -1, and reaching the end returns 0 once the document is checked in.
        Return 0
    End Function

    '16Oct2017
    Friend Function CheckInFile(ByVal inFullPathsFileToCheckIn As String) As Integer

        ' CheckInFile follows the same workspace, folder and attribute steps as
        ' CheckInFileNoResult, with three differences. It builds oFileProfile from metadataarray
        ' itself when none exists, several attribute steps only log an exception and go on, and it
        ' checks in with CheckInEx and returns the new document number, or -1 when there is none.
        Dim vDMSString As New ManStrings
        Dim cont As Boolean
        Dim vUseDMS As String
        Dim oAttrib As IManCustomAttribute
        Dim oAttribs As IManCustomAttributes
        Dim oDocumentFolder As IManDocumentFolder
        Dim oError As IManProfileError
        Dim oErrors As IManProfileErrors
        Dim oFolderParams As IManFolderSearchParameters
        Dim startWSFLag As Integer
        Dim vConnectAttempt As Integer
        ' objCheckInOutResult receives the document returned by CheckInEx. The Finally does not
        ' clear it, so its Number can still be returned after the Try.
        Dim objCheckInOutResult As IManDocument = Nothing
        ' objCheckInClone is handed to CheckInEx as its last argument, and the failure branch
        ' reads ErrorList, ErrorMessage and ErrorCode from it.
        Dim objCheckInClone As Object

        Dim oDatabase As IManDatabase
        Dim oDocument As IManDocument
        Dim oWorkspace As IManWorkspace
        Dim oUser As IManUser

        Dim oSubFolders As IManFolders = Nothing
        Dim Y, X As Integer
        Dim vThisFolder() As String
        Dim oThisFolder As IManFolders
        Dim vProfParams As IManProfileSearchParameters
        Dim vWorkspaceParams As IManWorkspaceSearchParameters
        Dim oWorkspaces As IManFolders
        Dim oDocuments As IManDocuments

        'mark results as being optimistic
        internalStatus = 0
        ' Reset as in CheckInFileNoResult. The Finally reads errorvalue to decide which line to
        ' add to sErrorFileImport.
        errorvalue = 200

        'mark that we want to use a workspace
        bUseWorkspace = False
        bFolderNotInUse = False

        ' metadataarray must already hold the parsed metadata lines. After ReDim metadataarray(42)
        ' in ProcessMETADATAFiles it has 43 entries, so this test fails only for an empty array.
        If metadataarray.Count <= 0 Then
            WriteReport("METADATA components missing, import cannot continue.... abborting", enumReportErrorType.Info)
            Return -1
        End If

        ' An existing oFileProfile is reused as it stands, and a new one is built only when none
        ' exists. The inner metadataarray test repeats the one above.
        If oFileProfile Is Nothing Then

            If metadataarray.Count > 0 Then
                'get the next meta file that we loaded

                WriteReport("Creating file profile.... ", enumReportErrorType.Info)

                ' Only the name part of inFullPathsFileToCheckIn is passed, and CreateFileProfile
                ' uses it just in its report line. The file actually checked in is DocFilename
                ' from the metadata. Example: a path ending in \a.pdf passes "a.pdf".
                ' CreateFileProfile's return value is not read here.
                Call CreateFileProfile(New FileInfo(inFullPathsFileToCheckIn).Name)

            Else
                WriteReport("METADATA components missing, import cannot continue.... abborting", enumReportErrorType.Info)
                Return -1
            End If

        End If

        vUseDMS = gdatabase

        WriteReport("Contacting current database: " & vUseDMS, enumReportErrorType.Info)

        WriteReport("current Workspace: " & oFileProfile.DocWorkspace, enumReportErrorType.Info)

        oDocumentFolder = Nothing
        oSubFolders = Nothing

        Try

            'attempts to filed in a workspace first!
            If Not pSession.Connected Then
                cont = False
                WriteReport("No session available - Attempting to established connection ...", enumReportErrorType.Info)
                ' The reconnect rule is the same as in CheckInFileNoResult: three logins with the
                ' global credentials, then status 8 and -1 if none connects.
                For vConnectAttempt = 1 To 3
                    WriteReport("Attempting to established connection " & vConnectAttempt & " of 3 ...", enumReportErrorType.Info)

                    'force a dms log on so that 
                    LoginToInterwoven(glogondms, glogonname, glogonpassword)
                    If pSession.Connected Then
                        cont = True
                        Exit For
                    End If
                Next

                'after the loop if we have a bad loging we need to bug out completely
                If Not cont Then
                    internalStatus = 8
                    WriteReport("The session cannot be established - import routine can not continue", -1)
                    Return -1
                Else
                    WriteReport("Ssession available - session status: " & pSession.Connected, enumReportErrorType.Info)
                End If
            End If

            '''''''''''''''''''''''''''''''
            'Attemt to file the document in a database
            oDatabase = pSession.Databases.ItemByName(vUseDMS)

            ' A database missing from the session ends the call with status 7 before any search
            ' parameters are built.
            If oDatabase Is Nothing Then
                WriteReport("The database cannot be found on the current session - import routine can not continue", -1)
                internalStatus = 7
                Return -1
            End If

            ' Define folder related information
            If Not oFileProfile.DocWorkspace = "cchnovalue" Then

                ' The workspace and folder block again runs only when DocWorkspace is not blank.
                ' Otherwise bUseWorkspace stays False and the document is not linked to a folder.
                WriteReport("Optimising components to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                'Specify the name of the database to search. 
                vDMSString.Add(oDatabase.Name)

                'Instantiate the FolderSearchParameters object. 
                oFolderParams = pDMS.CreateFolderSearchParameters()
                WriteReport("Optimising the Folder search parameters to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                'Instantiate a ProfileSearchParameters object. 
                vProfParams = pDMS.CreateProfileSearchParameters()
                WriteReport("Optimising the Profile search parameters to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                'Instantiate a WorkspaceSearchParameters object. 
                vWorkspaceParams = pDMS.CreateWorkspaceSearchParameters()
                WriteReport("Optimising the Workspace search parameters to search under database: " & oDatabase.Name, enumReportErrorType.Info)

                WriteReport("Components optimised ...processing", enumReportErrorType.Info)

                'Specify the attributes and their desired values. 
                WriteReport("Searching for the Workspace: " & oFileProfile.DocWorkspace & " using Unique Custom1 value: " & oFileProfile.DocCustom1, enumReportErrorType.Info)

                WriteReport("Adding " & oFileProfile.DocCustom1 & " to profile parameters", enumReportErrorType.Info)
                vProfParams.Add(imProfileAttributeID.imProfileCustom1, oFileProfile.DocCustom1)

                WriteReport("Adding " & oFileProfile.DocWorkspace & " to profile parameters", enumReportErrorType.Info)
                ' The four-level search matches CheckInFileNoResult: quoted name plus Custom1,
                ' then the bare name, then Custom1 to Custom3, then Custom1 alone.
                vWorkspaceParams.Add(imFolderAttributeID.imFolderName, """" & oFileProfile.DocWorkspace & """")

                'PB-78

                ' Execute search- This search uses Custom 1 (Archive ID) to identify the workspace desenation,
                ' this is the most secure value to identify the destination name as it is Unique
                WriteReport("Execute LEVEL 1 search  ...", enumReportErrorType.Info)

                Try
                    oWorkspaces = oDatabase.SearchWorkspaces(vProfParams, vWorkspaceParams)
                Catch ex As Exception
                    WriteReport("Execute LEVEL 1 search failed ... error" & ex.Message & " Component: SearchWorkspaceExceptionLevel1 Inner exception: " & ex.InnerException.Message, -1)
                End Try

                'if we do not fined the workspace with the above then try to refine a little
                If oWorkspaces.Empty = True Then
                    WriteReport("LEVEL 1 search failed ... Try LEVEL 2 search ...", enumReportErrorType.Info)

                    'clear out the profile search
                    vWorkspaceParams.Clear()

                    'search for the workspace by the name specified in metadata
                    vWorkspaceParams.Add(imFolderAttributeID.imFolderName, oFileProfile.DocWorkspace)

                    ' Execute search 
                    Try
                        ' Level 2 again passes a fresh, empty profile parameter set, so only the
                        ' unquoted name is searched.
                        oWorkspaces = oDatabase.SearchWorkspaces(pDMS.CreateProfileSearchParameters(), vWorkspaceParams)
                    Catch ex As Exception
                        WriteReport("Execute LEVEL 2 search failed ... error " & ex.Message & " Component: SearchWorkspaceExceptionLevel2 inner exception: " & ex.InnerException.Message, -1)
                    End Try

                    If oWorkspaces.Empty = True Then

                        WriteReport("LEVEL 2 search failed ... Try LEVEL 3 search ...", enumReportErrorType.Info)
                        WriteReport("Optimising Level 3 parameters ...", enumReportErrorType.Info)

                        'clear out all the previous definitions.
                        vWorkspaceParams.Clear()

                        'add further search parameters

                        '''''''''''''''''''''''''
                        'Specify the attributes and their desired values. 
                        WriteReport("Adding " & oFileProfile.DocCustom2 & " to profile parameters", enumReportErrorType.Info)
                        vProfParams.Add(imProfileAttributeID.imProfileCustom2, oFileProfile.DocCustom2)

                        WriteReport("Adding " & oFileProfile.DocCustom3 & " to profile parameters", enumReportErrorType.Info)
                        vProfParams.Add(imProfileAttributeID.imProfileCustom3, oFileProfile.DocCustom3)

                        ' Execute search
                        Try
                            ' Level 3 keeps Custom1 from level 1 and adds Custom2 and Custom3,
                            ' searching this one database through the session.
                            oWorkspaces = pSession.SearchWorkspaces(vDMSString, vProfParams, vWorkspaceParams)
                        Catch ex As Exception
                            WriteReport("Execute LEVEL 3 search failed..." & ex.Message & " Component: SearchWorkspaceExceptionLevel3 Inner error: " & ex.InnerException.Message, -1)
                        End Try
                    End If

                    If oWorkspaces.Empty = True Then
                        WriteReport("LEVEL 3 search failed ... Try LEVEL 4 search ...", enumReportErrorType.Info)
                        WriteReport("Optimising Level 4 parameters ...", enumReportErrorType.Info)
                        'clear out all the previous definitions.
                        vWorkspaceParams.Clear()
                        vProfParams.Clear()

                        'add further search parameters
                        WriteReport("Adding " & oFileProfile.DocCustom1 & " to profile parameters", enumReportErrorType.Info)
                        vProfParams.Add(imProfileAttributeID.imProfileCustom1, oFileProfile.DocCustom1)

                        ' Execute search
                        Try
                            ' Level 4 searches on Custom1 alone after both parameter sets have
                            ' been cleared.
                            oWorkspaces = oDatabase.SearchWorkspaces(vProfParams, vWorkspaceParams)
                        Catch ex As Exception
                            WriteReport("Execute LEVEL 4 search failed..." & ex.Message & " Component: SearchWorkspaceExceptionLevel4 Inner error: " & ex.InnerException.Message, -1)
                        End Try
                    End If


                End If

                If oWorkspaces.Empty = True Then
                    ' A blank DocCheckinAll ends the call with 202. Any other value jumps ahead
                    ' with startWSFLag 0, which skips the folder search and leaves bFolderNotInUse
                    ' True, so nothing is linked.
                    If Not oFileProfile.DocCheckinAll = "cchnovalue" Then
                        WriteReport("The Workspace defined does not exist - Proceed to 'File into All Workspace' instead", enumReportErrorType.Info)
                        bFolderNotInUse = True
                        GoTo StartSubFolder
                    Else
                        'clear down and get out completely
                        WriteReport("The Workspace defined does not exist - exiting routine - No instruction to 'File to All Workspace'", enumReportErrorType.Info)
                        errorvalue = 202
                        startWSFLag = 0
                        Return -1
                    End If
                End If

                WriteReport(oWorkspaces.Count & " Workspace found ...", enumReportErrorType.Info)

                'If more than one workspace identified then we need to apply further tests
                If oWorkspaces.Count > 1 Then
                    WriteReport("More than 1 workspace found, executing LEVEL 3 search ...", enumReportErrorType.Info)
                    WriteReport("Optimising Level 3 parameters ...", enumReportErrorType.Info)

                    'clear out all the previous definitions.
                    vWorkspaceParams.Clear()

                    'Specify the attributes and their desired values. 
                    WriteReport("Adding " & oFileProfile.DocCustom2 & " to profile parameters", enumReportErrorType.Info)
                    vProfParams.Add(imProfileAttributeID.imProfileCustom2, oFileProfile.DocCustom2)

                    WriteReport("Adding " & oFileProfile.DocCustom3 & " to profile parameters", enumReportErrorType.Info)
                    vProfParams.Add(imProfileAttributeID.imProfileCustom3, oFileProfile.DocCustom3)

                    ' Execute search
                    Try
                        oWorkspaces = pSession.SearchWorkspaces(vDMSString, vProfParams, vWorkspaceParams)
                    Catch ex As Exception
                        WriteReport("Execute LEVEL 3 search failed..." & ex.Message & " Component: SearchWorkspaceExceptionLevel3MultipleWorkspace  Inner Exception: " & ex.InnerException.Message, -1)
                    End Try

                End If

                If oWorkspaces.Empty = True Then
                    If Not oFileProfile.DocCheckinAll = "cchnovalue" Then
                        WriteReport("Can not find specific Workspace to file the document - Proceed to 'File into All Workspace' instead", enumReportErrorType.Info)
                    Else
                        'clear down and get out completely
                        WriteReport("Can not find specific Workspace to file the document - exiting routine - No instruction to 'File to All Workspace'", enumReportErrorType.Info)
                        errorvalue = 202
                        startWSFLag = 0
                        Return -1
                    End If
                End If

                ' ItemByIndex(Count) is the last workspace found and is only named in the report.
                ' startWSFLag 1 lets the folder search run.
                WriteReport(("Workspace " & oWorkspaces.ItemByIndex(oWorkspaces.Count).Name & " found - locating " & oFileProfile.DocFolder & " folder"), enumReportErrorType.Info)
                startWSFLag = 1

                ' Define folder related information
                'PB-109
StartSubFolder:
                Err.Clear()
                ' Path segments come from splitting DocFolder on backslashes. One- and two-segment
                ' paths are compared whole, and longer paths are walked from the second segment
                ' on.
                vThisFolder = Split(oFileProfile.DocFolder, "\")

                'PB-68
                If Not startWSFLag = 1 Then                'Only start if it's the workspace flag to start
                    GoTo StartAllFolder
                End If

                If oWorkspaces.Count > 0 Then

                    ' As before, a match in a later workspace replaces oDocumentFolder from an
                    ' earlier one.
                    For X = 1 To oWorkspaces.Count

                        WriteReport("Execute folder search ...", enumReportErrorType.Info)

                        'start searching the sub folder from the root of the workspace
                        oSubFolders = oWorkspaces.ItemByIndex(X).SubFolders

                        If oSubFolders Is Nothing Then
                            ' errorvalue 204 ends the search over all workspaces. Because it is
                            ' not 200, the file is kept out of the backup even when the check-in
                            ' goes ahead.
                            errorvalue = 204
                            Exit For
                        End If

                        'PB-100
                        If UBound(vThisFolder) > 1 Then
                            WriteReport("Searching for more than one folder ...", enumReportErrorType.Info)
                            For Y = 1 To UBound(vThisFolder)
                                If oSubFolders.Count > 1 Then
                                    WriteReport("Find folder in the stack ... " & vThisFolder(Y), enumReportErrorType.Info)

                                    'PB-100
                                    ' Call the new function to find the target workspace by searching through the folder in the workspace.
                                    ' This function recursive and identify the required folder through the structural hierarchy

                                    oThisFolder = FindFolder(oSubFolders, vThisFolder(Y))

                                    If Not oThisFolder Is Nothing Then
                                        WriteReport("More than one folder found in " & vThisFolder(Y) & "; searching subfolder for mathing folder ...", enumReportErrorType.Info)
                                        oSubFolders = oThisFolder

                                    Else
                                        WriteReport("Folder " & vThisFolder(Y) & " ...found - matching identity of the folder", enumReportErrorType.Info)
                                        'searching for identic folder because from the stack we cannot get one.
                                        If oSubFolders.ItemByIndex(oSubFolders.Count).Name = vThisFolder(Y) Then
                                            oDocumentFolder = oSubFolders.ItemByIndex(oSubFolders.Count)
                                            WriteReport("Folder " & oDocumentFolder.Name & " ...match", enumReportErrorType.Info)
                                        End If

                                    End If

                                Else
                                    'PB-134
                                    If oSubFolders.Count < UBound(vThisFolder) Then
                                        WriteReport("The destination folder count not the same with source folder ... cannot continue", enumReportErrorType.Info)
                                        Exit For
                                    End If

                                    WriteReport("Searching and matching the folder " & vThisFolder(Y), enumReportErrorType.Info)
                                    If oSubFolders.ItemByIndex(oSubFolders.Count).Name = vThisFolder(Y) Then
                                        oDocumentFolder = oSubFolders.ItemByIndex(oSubFolders.Count)
                                        WriteReport("Folder " & oDocumentFolder.Name & " ...match", enumReportErrorType.Info)
                                    Else
                                        Exit For
                                    End If

                                End If
                            Next
                        Else
                            WriteReport("Searching for folder " & oFileProfile.DocFolder & " ...", enumReportErrorType.Info)
                            If oSubFolders.Count > 0 Then

                                'go through folders to find the one we are interested in.
                                For Y = 1 To oSubFolders.Count
                                    WriteReport("Processing folder " & oSubFolders.ItemByIndex(Y).Name, enumReportErrorType.Info)
                                    If oSubFolders.ItemByIndex(Y).Name = oFileProfile.DocFolder Then
                                        oDocumentFolder = oSubFolders.ItemByIndex(Y)
                                        WriteReport("Folder " & oDocumentFolder.Name & " ...found", enumReportErrorType.Info)
                                        'we have found the folder that we want, so get out
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                    Next

                End If

                'PB-102
                If oDocumentFolder Is Nothing Then
                    'PB-73
                    If Not oFileProfile.DocCheckinAll = "cchnovalue" Then
                        ' No folder matched. With DocCheckinAll set, the document is still checked
                        ' in but not linked, and with it blank the call ends with 205.
                        WriteReport("Destination folder does not exist - Proceed to 'File into All Workspace' instead", enumReportErrorType.Info)
                        bFolderNotInUse = True

                        'File in was we resolved the workspace
                    Else
                        'clear down and get out completely
                        WriteReport("Destination folder does not exist - exiting routine - No instruction to 'File to All Workspace'", enumReportErrorType.Info)
                        errorvalue = 205
                        Return -1
                        'No folder defined - error
                    End If
                End If

StartAllFolder:

                'flag that we WILL be using a WORKSPACE
                bUseWorkspace = True
            End If

            ''''''''''''''''''''''''''''''''''''''''''
            'Set the attributes
            oDocument = oDatabase.CreateDocument

            'Set the attributes of the document - into which to checkin your Word document
            'check that this filed is in fact used
            WriteReport("Set attribute docname: " & oFileProfile.DocName, enumReportErrorType.Info)

            'PB-120
            Try

                If Not oFileProfile.DocName = "cchnovalue" Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileDescription, oFileProfile.DocName)
                Else
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileDescription, gdefaultname)
                    WriteReport("Set attribute docname: " & oFileProfile.DocName, enumReportErrorType.Info)
                End If

            Catch ex As Exception
                WriteReport("Error in attribute docname: " & oFileProfile.DocName & vbNewLine & ex.Message, enumReportErrorType.Info)
            End Try

            WriteReport("Set attribute author: " & oFileProfile.DocAuthor, enumReportErrorType.Info)
            If Not oFileProfile.DocAuthor = "cchnovalue" Then
                'apply rule to the author field so it will fall back to the defualt profile if the user id is not available

                'PB-120
                Try
                    oUser = oDatabase.GetUser(oFileProfile.DocAuthor)

                    If oUser Is Nothing Then
                        WriteReport("the author defined does not exist - cannot proceed", -1)
                        internalStatus = 5
                        Return -1
                    Else
                        oDocument.SetAttributeByID(imProfileAttributeID.imProfileAuthor, oFileProfile.DocAuthor)
                    End If

                Catch ex As Exception
                    WriteReport("the author defined does not exist - cannot proceed", -1)
                    'PB-60   -PB-142
                End Try

            End If
            WriteReport("Set attribute operator: " & oFileProfile.DocOperator, enumReportErrorType.Info)
            If Not oFileProfile.DocOperator = "cchnovalue" Then

                'PB-60    
                Try
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileOperator, oFileProfile.DocOperator)
                Catch ex As Exception
                    WriteReport("Error in operator field, this field mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                End Try
            Else
                WriteReport("Operator field is mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                internalStatus = 5
                Return -1
                'default is manatory for this operation - so do not upload if it fails
            End If
            WriteReport("Set attribute type: " & oFileProfile.DocType, enumReportErrorType.Info)
            If Not oFileProfile.DocType = "cchnovalue" Then
                'PB-60   
                Try
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileType, oFileProfile.DocType)
                Catch ex As Exception
                    WriteReport("Error in Type field, this field mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                End Try
            Else
                WriteReport("Type field is mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                internalStatus = 5
                Return -1
            End If

            WriteReport("Set attribute class: " & oFileProfile.DocClass, enumReportErrorType.Info)
            If Not oFileProfile.DocClass = "cchnovalue" Then
                'apply the default here of the client id is not found
                'PB-60 PB-142  
                Try
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileClass, oFileProfile.DocClass)
                Catch ex As Exception
                    WriteReport("Error in Type field, this mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                End Try
            Else
                'mark to fail hard at this point
                WriteReport("Class field is mantatory for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocClass, -1)
                internalStatus = 5
                Return -1
            End If


            '20070309 - if all else fails, this one has to be used to provide some sort of security.
            '	20070907 - -1 security does not work, so overriding the value defined in pb file
            WriteReport("Set attribute security: " & oFileProfile.DocDefaultSecurity, enumReportErrorType.Info)
            If Not oFileProfile.DocDefaultSecurity = "cchnovalue" Then

                'attempt to fall back to the default only if it is not a generic identifier and the value is >-1
                'PB-91
                Try
                    ' Any exception from the security lookup is swallowed, so the document goes on
                    ' without a default security value.
                    oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocDefaultSecurity, imProfileAttributeID.imProfileDefaultSecurity, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                    If oAttribs.Count > 0 Then
                        oDocument.SetAttributeByID(imProfileAttributeID.imProfileDefaultSecurity, oFileProfile.DocDefaultSecurity)
                    End If
                Catch ex As Exception

                End Try
            End If


            WriteReport("Set attribute location: " & oFileProfile.DocFolder, enumReportErrorType.Info)
            If Not oFileProfile.DocFolder = "cchnovalue" Then
                'PB-143
                Try
                    ' Location and subclass failures are swallowed the same way, and neither
                    ' affects the status fields.
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileLocation, oFileProfile.DocFolder)
                Catch ex As Exception

                End Try
            End If

            WriteReport("Set attribute subclass: " & oFileProfile.DocSubClass, enumReportErrorType.Info)
            If Not oFileProfile.DocSubClass = "cchnovalue" Then
                'PB-144
                Try
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileSubClass, oFileProfile.DocSubClass)
                Catch ex As Exception

                End Try
            End If

            WriteReport("Set attribute custom1: " & oFileProfile.DocCustom1, enumReportErrorType.Info)
            'test the class codes always and try to fall back to generic codes
            If Not oFileProfile.DocCustom1 = "cchnovalue" Then
                'PB-57 PB-142
                Try
                    oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom1, imProfileAttributeID.imProfileCustom1, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                    If oAttribs.Count > 0 Then
                        oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom1, oFileProfile.DocCustom1)
                    Else
                        WriteReport("Custom1 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom1, -1)
                        internalStatus = 5
                        Return -1
                    End If
                    'PB-60
                Catch ex As Exception
                    'PB-57
                    WriteReport("Custom1 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom1, -1)
                    Return -1
                End Try
            Else
                WriteReport("Error in Custom1 field, this field required for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom1, -1)
                internalStatus = 5
                Return -1
            End If

            WriteReport("Set attribute custom2: " & oFileProfile.DocCustom2, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom2 = "cchnovalue" Then
                ' Custom2 has no Try of its own here, so a lookup exception goes to the outer
                ' Catch and sets errorvalue 201.
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom2, imProfileAttributeID.imProfileCustom2, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom2, oFileProfile.DocCustom2)
                Else
                    WriteReport("Custom2 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom2, -1)
                    internalStatus = 5
                    Return -1
                End If
            End If

            WriteReport("Set attribute custom3: " & oFileProfile.DocCustom3, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom3 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom3, imProfileAttributeID.imProfileCustom3, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom3, oFileProfile.DocCustom3)
                Else
                    WriteReport("Custom3 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom3, -1)
                    ' As in CheckInFileNoResult, an unknown Custom3 to Custom12, Custom29 or
                    ' Custom30 sets status 5 but does not stop the check-in.
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom4: " & oFileProfile.DocCustom4, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom4 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom4, imProfileAttributeID.imProfileCustom4, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom4, oFileProfile.DocCustom4)
                Else
                    WriteReport("Custom4 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom4, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom5: " & oFileProfile.DocCustom5, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom5 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom5, imProfileAttributeID.imProfileCustom5, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom5, oFileProfile.DocCustom5)
                Else
                    WriteReport("Custom5 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom5, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom6: " & oFileProfile.DocCustom6, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom6 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom6, imProfileAttributeID.imProfileCustom6, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom6, oFileProfile.DocCustom6)
                Else
                    WriteReport("Custom6 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom6, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom7: " & oFileProfile.DocCustom7, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom7 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom7, imProfileAttributeID.imProfileCustom7, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom7, oFileProfile.DocCustom7)
                Else
                    WriteReport("Custom7 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom7, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom8: " & oFileProfile.DocCustom8, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom8 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom8, imProfileAttributeID.imProfileCustom8, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom8, oFileProfile.DocCustom8)
                Else
                    WriteReport("Custom8 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom8, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom9: " & oFileProfile.DocCustom9, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom9 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom9, imProfileAttributeID.imProfileCustom9, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom9, oFileProfile.DocCustom9)
                Else
                    WriteReport("Custom9 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom9, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom10: " & oFileProfile.DocCustom10, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom10 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom10, imProfileAttributeID.imProfileCustom10, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom10, oFileProfile.DocCustom10)
                Else
                    WriteReport("Custom10 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom10, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom11: " & oFileProfile.DocCustom11, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom11 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom11, imProfileAttributeID.imProfileCustom11, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom11, oFileProfile.DocCustom11)
                Else
                    WriteReport("Custom11 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom11, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom12: " & oFileProfile.DocCustom12, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom12 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom12, imProfileAttributeID.imProfileCustom12, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom12, oFileProfile.DocCustom12)
                Else
                    WriteReport("Custom12 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom12, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom13: " & oFileProfile.DocCustom13, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom13 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom13, oFileProfile.DocCustom13)
            End If
            WriteReport("Set attribute custom14: " & oFileProfile.DocCustom14, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom14 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom14, oFileProfile.DocCustom14)
            End If
            WriteReport("Set attribute custom15: " & oFileProfile.DocCustom15, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom15 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom15, oFileProfile.DocCustom15)
            End If
            WriteReport("Set attribute custom16: " & oFileProfile.DocCustom16, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom16 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom16, oFileProfile.DocCustom16)
            End If
            WriteReport("Set attribute custom17: " & oFileProfile.DocCustom17, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom17 = "cchnovalue" Then
                ' Custom17 to Custom20 are compared numerically with 0, so "0" leaves the field
                ' unset and text that is not numeric ends in the outer Catch.
                If Not oFileProfile.DocCustom17 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom17, oFileProfile.DocCustom17)
                End If
            End If

            WriteReport("Set attribute custom18: " & oFileProfile.DocCustom18, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom18 = "cchnovalue" Then
                If Not oFileProfile.DocCustom18 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom18, oFileProfile.DocCustom18)
                End If
            End If

            'start having issue with custom19 and custom20
            WriteReport("Set attribute custom19: " & oFileProfile.DocCustom19, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom19 = "cchnovalue" Then
                If Not oFileProfile.DocCustom19 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom19, oFileProfile.DocCustom19)
                End If
            End If

            'start having issue with custom19 and custom20
            WriteReport("Set attribute custom20: " & oFileProfile.DocCustom20, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom20 = "cchnovalue" Then
                If Not oFileProfile.DocCustom20 = 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom20, oFileProfile.DocCustom20)
                End If
            End If


            WriteReport("Set attribute custom21: " & oFileProfile.DocCustom21, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom21 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom21, oFileProfile.DocCustom21)
            End If
            WriteReport("Set attribute custom22: " & oFileProfile.DocCustom22, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom22 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom22, oFileProfile.DocCustom22)
            End If
            WriteReport("Set attribute custom23: " & oFileProfile.DocCustom23, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom23 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom23, oFileProfile.DocCustom23)
            End If
            WriteReport("Set attribute custom24: " & oFileProfile.DocCustom24, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom24 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom24, oFileProfile.DocCustom24)
            End If
            WriteReport("Set attribute custom25: " & oFileProfile.DocCustom25, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom25 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom25, oFileProfile.DocCustom25)
            End If
            WriteReport("Set attribute custom26: " & oFileProfile.DocCustom26, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom26 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom26, oFileProfile.DocCustom26)
            End If
            WriteReport("Set attribute custom27: " & oFileProfile.DocCustom27, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom27 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom27, oFileProfile.DocCustom27)
            End If
            WriteReport("Set attribute custom28: " & oFileProfile.DocCustom28, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom28 = "cchnovalue" Then
                oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom28, oFileProfile.DocCustom28)
            End If

            WriteReport("Set attribute custom29: " & oFileProfile.DocCustom29, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom29 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom29, imProfileAttributeID.imProfileCustom29, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom29, oFileProfile.DocCustom29)
                Else
                    WriteReport("Custom29 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom29, -1)
                    internalStatus = 5

                End If
            End If

            WriteReport("Set attribute custom30: " & oFileProfile.DocCustom30, enumReportErrorType.Info)
            If Not oFileProfile.DocCustom30 = "cchnovalue" Then
                oAttribs = oDatabase.SearchCustomAttributes(oFileProfile.DocCustom30, imProfileAttributeID.imProfileCustom30, imSearchAttributeType.imSearchID, imSearchEnabledDisabled.imSearchEnabledOnly, True)
                'used where mandotory
                If oAttribs.Count > 0 Then
                    oDocument.SetAttributeByID(imProfileAttributeID.imProfileCustom30, oFileProfile.DocCustom30)
                Else
                    WriteReport("Custom30 field is invalid for this document please check the pb file and make sure that it is correct : " & oFileProfile.DocCustom30, -1)
                    internalStatus = 5

                End If
            End If

            'start the checin of the document  by using the new version above
            objCheckInClone = Nothing
            ' Both results are cleared before the call, so a check-in that throws leaves
            ' objCheckInOutResult Nothing and takes the failure branch below.
            objCheckInOutResult = Nothing

            'try to checkin the document first time around
            'PB-60    
            Try


                WriteReport("Checkin Document " & oFileProfile.DocFilename & " ... ", enumReportErrorType.Info)

                ' Passes sExecutingApp as the application name, where CheckInFileNoResult passes a
                ' fixed text. The new document comes back as the return value, and the result
                ' details come back through objCheckInClone.
                objCheckInOutResult = oDocument.CheckInEx(oFileProfile.DocFilename, imCheckinDisposition.imCheckinNewDocument, imCheckinOptions.imDontKeepCheckedOut, imHistEvent.imHistoryNew, sExecutingApp, "Paper Buster File Import", oFileProfile.DocFolder, objCheckInClone)

            Catch ex As Exception
                ' The exception is only logged. Whether the check-in worked is decided below from
                ' objCheckInOutResult alone.
                WriteReport("Checkin Document " & oFileProfile.DocFilename & " ... ERROR, " & ex.Message, -1)
            End Try

            If objCheckInOutResult Is Nothing = False Then

                ' If the checkin of the document succeeded, release the document's
                ' global reference, and create a new global reference for the check-in clone
                WriteReport("Document imported into interwoven successfully", enumReportErrorType.Info)

                ' Number and Version are read from the returned document. Number is also this
                ' method's result.
                WriteReport("Document ID: " & objCheckInOutResult.Number & " - Document Name: " & oFileProfile.DocName & " - Version: " & objCheckInOutResult.Version, enumReportErrorType.Info)


                GoTo FileDocToFolder
            Else
                ' The failure branch logs each profile error, sets errorvalue 201 and returns -1
                ' after the message box is dismissed.
                oErrors = objCheckInClone.ErrorList
                For Each oError In oErrors
                    WriteReport("Description: " & oError.Description & vbNewLine & "Attrib: " & oError.AttribID & vbNewLine & "Error Code: " & oError.ErrorCode & vbNewLine, -1)
                Next oError
                'rapid debug on error
                errorvalue = 201
                MsgBox(objCheckInClone.ErrorMessage & vbNewLine & "Error Code: " & objCheckInClone.ErrorCode & vbNewLine)
                Return -1
            End If


FileDocToFolder:

            'if using a workspare
            If bUseWorkspace And Not bFolderNotInUse Then
                ' Linking follows the same rule as in CheckInFileNoResult, and a linking failure
                ' is only logged, leaving errorvalue at 200.
                WriteReport("Linking document to folder", enumReportErrorType.Info)
                Try
                    If Not oDocumentFolder Is Nothing Then
                        oDocuments = oDocumentFolder.Contents
                        oDocuments.AddDocumentReference(oDocument)
                    End If
                    WriteReport("Linking document " & oFileProfile.DocName & " to folder " & oDocumentFolder.Name & " ... Done", enumReportErrorType.Info)
                Catch ex As Exception
                    WriteReport("Linking document " & oFileProfile.DocName & " to folder " & oDocumentFolder.Name & " ... error", -1)
                End Try
            End If

        Catch
            ' After this Catch the result still depends only on objCheckInOutResult. An exception
            ' raised after a successful check-in yields the document number with errorvalue 201.
            errorvalue = 201
        Finally
            oDocument = Nothing
            oDocuments = Nothing
            oDatabase = Nothing
            oFolderParams = Nothing
            vProfParams = Nothing
            vWorkspaceParams = Nothing
            oSubFolders = Nothing
            oWorkspaces = Nothing
            vDMSString = Nothing
            oDocumentFolder = Nothing
            oAttribs = Nothing
            oAttrib = Nothing
            objCheckInClone = Nothing
            oDocuments = Nothing
            oWorkspace = Nothing
            oWorkspaces = Nothing

            'PB-60
            If errorvalue = 202 Then
                ' The same reporting rule applies: 202, 205 and 201 append a line, and any other
                ' value replaces sErrorFileImport with the success message.
                sErrorFileImport = sErrorFileImport & "File: " & oFileProfile.DocFilename & ", Reason: workspace '" & oFileProfile.DocWorkspace & "' not exists" & vbNewLine
                'PB-76    
            ElseIf errorvalue = 205 Then
                sErrorFileImport = sErrorFileImport & "File: " & oFileProfile.DocFilename & ", Reason: folder '" & oFileProfile.DocFolder & "' not exists" & vbNewLine
                'PB-57
            ElseIf errorvalue = 201 Then
                sErrorFileImport = sErrorFileImport & "File: " & oFileProfile.DocFilename & ", Reason: General checkin file error" & vbNewLine
            Else
                sErrorFileImport = "All file successfuly imported... "
            End If


            WriteReport(sErrorFileImport, enumReportErrorType.Info) 'write the current status to file 

            WriteReport("Exiting import routine ....", enumReportErrorType.Info)

            ' metadataarray and oFileProfile are cleared here too, so a later call needs both
            ' reloaded before it can check anything in.
            metadataarray = Nothing
            oFileProfile = Nothing

        End Try

        If Not objCheckInOutResult Is Nothing Then
            ' The number of the newly created document is returned. Every path without a returned
            ' document gives -1.
            Return objCheckInOutResult.Number
        Else
            Return -1
        End If

    End Function 'End of function to implement the checkin of a document


    'PB-20
    Friend Function GetMetadataFilesCount() As String

        ' Lists the files directly inside gregdir whose extension matches gextensiontype and
        ' stores their names, not paths, in filelist with the count in filearraycount. The result
        ' is that count as text, for example "3". The earlier assignments to the function name are
        ' only for the report and are overwritten at the end.
        GetMetadataFilesCount = ""

        Try

            'mark results as being optimistic
            internalStatus = 0
            ' filelist is rebuilt on every call, so a second scan never carries names over from
            ' the first.
            filearraycount = 0
            filelist = New ArrayList

            'show the directory that we want to check
            origDir = CheckDirectory(gregdir)

            WriteReport("Directory to search: " & origDir, enumReportErrorType.Info)

            'Set the first file in the directory tree
            GetMetadataFilesCount = Dir(origDir, FileAttribute.Directory)

            ' The Dir result written here is only reported. The loop and the last line replace it.
            WriteReport("First directory to search: " & GetMetadataFilesCount, enumReportErrorType.Info)

            'PB-13 - the bug was the VB6 function DIR performed the logic under varios fa(x) parameters.

            Dim vFileInfo As FileInfo

            ' Directory.GetFiles returns full paths of files at the top level of origDir only, so
            ' subfolders are not searched.
            For Each vFile As String In System.IO.Directory.GetFiles(origDir)

                GetMetadataFilesCount = vFile

                ' FileInfo.Extension is the text from the last dot on, dot included, so
                ' gextensiontype must include its dot to match. Both sides are uppercased.
                ' Example: with ".ext", a file "a.pdf.EXT" matches and "a.pdf" does not.
                vFileInfo = New FileInfo(GetMetadataFilesCount)


                '20080205 fix of rego dat sent in uppercase
                'PB-13 - the case for UCase(gextensiontype) has to be the first one above
                If UCase(vFileInfo.Extension) = UCase(gextensiontype) Then

                    WriteReport("PB file to process: " & vFileInfo.Name, enumReportErrorType.Info)
                    WriteReport("Extension of the file: " & UCase(vFileInfo.Extension), enumReportErrorType.Info)
                    WriteReport("Add " & vFileInfo.Name & " to the list", enumReportErrorType.Info)

                    ' Only the bare name is kept, and ProcessMETADATAFiles puts the gregdir path
                    ' back in front when it opens the file.
                    filelist.Add(vFileInfo.Name)
                    filearraycount += 1

                End If

            Next

            WriteReport("Check number of files found... ", enumReportErrorType.Info)

            WriteReport("Number of files found: " & filearraycount.ToString, enumReportErrorType.Info)

            ' Zero matching files sets status 9, which RunAutoImport uses only to pick its
            ' messages.
            If filearraycount < 1 Then
                WriteReport("No need to proceed - close off and go home", enumReportErrorType.Info)
                internalStatus = 9
                WriteReport("No files found - nothing to process - exiting", enumReportErrorType.Info)
            End If

        Catch ex As Exception
            ' Any exception sets status 9. filearraycount keeps the files counted before the
            ' error, and that count is still returned.
            internalStatus = 9
            WriteReport("GetMetadataFilesCount - error in processing PB files, error: " & ex.Message, -1)
        End Try

        GetMetadataFilesCount = filearraycount.ToString

    End Function

    'PB-20
    Public Function ProcessMETADATAFiles() As Boolean

        ' Walks filelist from index 0 up to filearraycount - 1. For each file it reads every line
        ' into metadataarray and hands the file to ProcessFilesToInterwoven. If errorvalue is
        ' still 200 afterwards, it moves the metadata file and its document to backup.
        Dim vFileIndex As Integer
        Dim objReader As StreamReader = Nothing
        Dim arrayindex As Integer

        Try

            'mark results as being optimistic
            internalStatus = 0

            vFileIndex = 0

            WriteReport("Processing " & filearraycount & " " & UCase(Replace(gextensiontype, ".", "")) & " file ...", enumReportErrorType.Info)

            'here we will run through each PBdat files 
            Do While vFileIndex < filearraycount

                ' errorvalue is reset for each file, so one file's failure does not stop the next
                ' file from being read or backed up.
                errorvalue = 200

                WriteReport("Processing PB file number " & vFileIndex & " of " & filearraycount, enumReportErrorType.Info)

                workingfile = filelist(vFileIndex)

                WriteReport("Processing PB file: " & workingfile, enumReportErrorType.Info)

                'work with a file in a specific package only as we need to know it's exact location.
                'Open the file
                Try

                    objReader = New StreamReader(CheckDirectory(gregdir) & workingfile)

                Catch ex As Exception
                    WriteReport("Error opening " & gextensiontype & " file: " & gregdir & "\" & workingfile & " - Please check if the file is open or you have permission to modify the file", enumReportErrorType.Info)
                    WriteReport("Processing the next file ...", enumReportErrorType.Info)
                    ' A file that cannot be opened, for example because it is locked, gets
                    ' errorvalue 210 and is skipped, and the loop moves on to the next file.
                    errorvalue = 210
                End Try

                If errorvalue = 200 Then

                    arrayindex = 1
                    ReDim metadataarray(42)

                    Dim sLine As String

                    Do While objReader.Peek() >= 0

                        sLine = objReader.ReadLine()

                        'PB-16 - 06OCT2017
                        'to tile and check each fields having a default text in the coloumn 18 on you metadata file


                        'PB-16 - protection against all remaing blank values - always set default additional fileds for the metadata  to "covalue"  
                        If Len(sLine) <= 17 Then
                            ' Only the text after the first 17 characters of each line is kept. A
                            ' line of 17 characters or fewer, or one whose remaining text is only
                            ' spaces, becomes "cchnovalue". Example: a 25-character line keeps its
                            ' last 8 characters, surrounding spaces included, because the stored
                            ' value is not trimmed.
                            metadataarray(arrayindex) = "cchnovalue"
                            'PB-16 - if at the 18 coloumn the vaule is blank (plus white space) then assume that it was blanked out in the last coloumn
                        ElseIf Trim(Right(sLine, (Len(sLine) - 17))) = "" Then
                            metadataarray(arrayindex) = "cchnovalue"
                            'PB-16 - if the last possition is not blank (after removing white spaces),then assume that default used in the software.
                        Else
                            metadataarray(arrayindex) = Right(sLine, (Len(sLine) - 17))
                        End If

                        ' Each line fills the next slot, so the field order depends only on the
                        ' order of the lines in the file, not on their content.
                        arrayindex += 1

                        'PB-16 - 06OCT2017
                        '=========================================================================================================


                    Loop

                    ' The reader is closed only on this successful read path.
                    objReader.Close()

                End If

                If errorvalue = 200 Then
                    WriteReport("Checkin " & gextensiontype & " file " & gregdir & "\" & workingfile & " into interwoven ", enumReportErrorType.Info)

                    ' The Boolean result is not read here. Only errorvalue, as left by the
                    ' check-in, decides whether the backup runs.
                    ProcessFilesToInterwoven(workingfile)


                    'Backup the file to the BACKUP FOLDER - PB-16
                    If errorvalue = 200 Then

                        WriteReport("saving backup file: " & workingfile & " to backup storage.s", enumReportErrorType.Info)
                        ' BackupWorkingFiles may set errorvalue 208, but the next file resets it,
                        ' so that outcome shows up only in the report.
                        BackupWorkingFiles(workingfile)

                    End If

                End If

                'get the next file in the list
                vFileIndex += 1

            Loop

        Catch ex As Exception
            WriteReport("ProcessMETADATAFiles - error: " & ex.Message, -1)
            ' Any exception in the loop ends processing of all remaining files, and the reader is
            ' closed if one was opened.
            If objReader IsNot Nothing Then objReader.Close()
        End Try


    End Function

    'PB-20
    Private Function CreateFileProfile(ByVal inWorkingFile As String)

        'create  the file profile in our own system
        Try

            ' Copies metadataarray entries 1 to 41 into a new FileProfileClass held in the shared
            ' oFileProfile, one metadata line per field. Entries 0 and 42 are not read.
            ' inWorkingFile is only written to the report, and callers learn of failure through
            ' internalStatus 5.
            internalStatus = 0

            WriteReport("Creating FileProfile for meta file: " & inWorkingFile, enumReportErrorType.Info)
            oFileProfile = New FileProfileClass

            WriteReport("Optimising custom field(s)...", enumReportErrorType.Info)

            'PB-13 - got to be from 1 and not from 2 - in VB array start from 0
            'PB-16 - taking care of the last value which should be array 41 .. the array variable must from 0->41. 0 - 41 gives us 42 metadata which should be correct.

            oFileProfile.DocName = metadataarray(1)                 '1
            oFileProfile.DocAuthor = metadataarray(2)               '2
            oFileProfile.DocOperator = metadataarray(3)             '3
            oFileProfile.DocType = metadataarray(4)                 '4
            oFileProfile.DocClass = metadataarray(5)                '5
            oFileProfile.DocFilename = metadataarray(6)             '6
            oFileProfile.DocCustom1 = metadataarray(7)              '7
            oFileProfile.DocCustom2 = metadataarray(8)              '8
            oFileProfile.DocCustom3 = metadataarray(9)              '9
            oFileProfile.DocCustom4 = metadataarray(10)             '10
            oFileProfile.DocCustom5 = metadataarray(11)             '11
            oFileProfile.DocCustom6 = metadataarray(12)             '12
            oFileProfile.DocCustom7 = metadataarray(13)             '13
            oFileProfile.DocCustom8 = metadataarray(14)             '14
            oFileProfile.DocCustom9 = metadataarray(15)             '15
            oFileProfile.DocCustom10 = metadataarray(16)            '16
            oFileProfile.DocCustom11 = metadataarray(17)            '17
            oFileProfile.DocCustom12 = metadataarray(18)            '18
            oFileProfile.DocCustom13 = metadataarray(19)            '19
            oFileProfile.DocCustom14 = metadataarray(20)            '20
            oFileProfile.DocCustom15 = metadataarray(21)            '21
            oFileProfile.DocCustom16 = metadataarray(22)            '22
            oFileProfile.DocCustom17 = metadataarray(23)            '23
            oFileProfile.DocCustom18 = metadataarray(24)            '24
            oFileProfile.DocCustom19 = metadataarray(25)            '25
            oFileProfile.DocCustom20 = metadataarray(26)            '26
            oFileProfile.DocCustom21 = metadataarray(27)            '27
            oFileProfile.DocCustom22 = metadataarray(28)            '28
            oFileProfile.DocCustom23 = metadataarray(29)            '29
            oFileProfile.DocCustom24 = metadataarray(30)            '30
            oFileProfile.DocCustom25 = metadataarray(31)            '31
            oFileProfile.DocCustom26 = metadataarray(32)            '32
            oFileProfile.DocCustom27 = metadataarray(33)            '33
            oFileProfile.DocCustom28 = metadataarray(34)            '34
            oFileProfile.DocCustom29 = metadataarray(35)            '35
            oFileProfile.DocCustom30 = metadataarray(36)            '36
            oFileProfile.DocDefaultSecurity = metadataarray(37)     '37
            oFileProfile.DocWorkspace = metadataarray(38)           '38
            oFileProfile.DocFolder = metadataarray(39)              '39
            oFileProfile.DocSubClass = metadataarray(40)            '40
            oFileProfile.DocCheckinAll = metadataarray(41)          '41

            WriteReport("Optimising custom field(s)... done", enumReportErrorType.Info)

        Catch ex As Exception
            ' Any exception, for example from metadataarray being Nothing, sets status 5.
            ' ProcessFilesToInterwoven reads that status rather than this return value.
            internalStatus = 5
            WriteReport("Process MetaData Error, Inner error: " & ex.Message, -1)
            Return False
        End Try

        Return True

    End Function

    'PB-20
    Private Function ProcessFilesToInterwoven(ByVal inCurrentWorkFile As String) As Boolean

        'PB-104
        Try

            ' Builds oFileProfile from the lines already in metadataarray and checks the document
            ' in. The Boolean says whether internalStatus ended at 0, while the check-in outcome
            ' that decides the backup is left in errorvalue.
            WriteReport("Processing file " & inCurrentWorkFile & " into interwoven... done", enumReportErrorType.Info)

            ' Reset so the test below sees only CreateFileProfile's result.
            internalStatus = 0

            WriteReport("Validating METADATA...", enumReportErrorType.Info)

            Call CreateFileProfile(inCurrentWorkFile)

            ' A failed profile returns False without touching errorvalue. It stays 200, so
            ' ProcessMETADATAFiles still moves the files to backup.
            If internalStatus = 5 Then
                WriteReport("Validating METADATA... failed", enumReportErrorType.Info)
                Return False
            Else
                WriteReport("Validating METADATA... done", enumReportErrorType.Info)
            End If

            'PB-17
            If internalStatus = 0 Then
                ' Check-in runs only when the profile was built without error. An early exit that
                ' leaves errorvalue at 200 is marked 201, so the files are not moved to backup.
                If CheckInFileNoResult() = -1 And errorvalue = 200 Then errorvalue = 201
            End If


            ' Any non-zero status from the check-in, including the soft status 5 of an unknown
            ' optional custom value, turns into False here.
            If Not internalStatus = 0 Then
                Return False
            End If

        Catch ex As Exception
            WriteReport("ProcessFileToInterwoven Error, Inner error: " & ex.Message, -1)
            Return False
        End Try

        'ends ok
        Return True

    End Function

    ''' <summary>
    ''' Moves the metadata file to gupdatevalue and its document file to gpbbackup, each renamed with
    ''' a time stamp prefix. The document file name is the metadata name with gextensiontype
    ''' removed, so "a.pdf.ext" pairs with "a.pdf".
    ''' </summary>
    Friend Function BackupWorkingFiles(ByVal inFileToBackup As String) As Boolean

        'jsut as a precautionary method.

        ' PB-22
        'PB-23
        Dim vTimestamp As String = Format(Now, "yyyyMMddHHmmss")
        ' vTimestamp is formatted once, so both files of a pair get the same 14-digit prefix.
        ' Example: "a.pdf.ext" becomes <stamp>.a.pdf.ext in gupdatevalue and "a.pdf" becomes
        ' <stamp>.a.pdf in gpbbackup.
        Dim vDocumentFile As String = ""

        Try

            ' A 208 set below reaches the caller. A failed copy or delete returns False with
            ' errorvalue still 200.
            errorvalue = 200
            WriteReport("Validating " & inFileToBackup & "... ", enumReportErrorType.Info)

            ' A missing metadata file sets 208 and returns before anything is moved.
            If Not IO.File.Exists(CheckDirectory(gregdir) & inFileToBackup) Then
                WriteReport("Validating " & inFileToBackup & "... failed", -1)
                errorvalue = 208
                Return False
            End If

            'if the back up does not exist then we need to backup the pb file
            If Not IO.File.Exists(CheckDirectory(gupdatevalue) & vTimestamp & "." & inFileToBackup) Then

                ' copy the file to the backup location ..
                Try
                    'PB-23 vTimestamp
                    IO.File.Copy(CheckDirectory(gregdir) & inFileToBackup, CheckDirectory(gupdatevalue) & vTimestamp & "." & inFileToBackup, True)
                Catch ex As Exception
                    'PB-24
                    Return False
                End Try

                'erase the file from the backup location so that they do not have to mnaual remove the file.
                Try
                    ' Copy with overwrite followed by Delete moves the file. If the copy fails the
                    ' source stays, and if only the delete fails a copy exists in both places,
                    ' with False returned either way. When a file with the stamped name already
                    ' exists, both steps are skipped and the source stays in gregdir.
                    IO.File.Delete(CheckDirectory(gregdir) & inFileToBackup)
                Catch ex As Exception
                    'PB-24
                    Return False
                End Try

                'PB-23
                WriteReport("Backed up file " & CheckDirectory(gregdir) & inFileToBackup & " to " & CheckDirectory(gupdatevalue) & vTimestamp & "." & inFileToBackup, enumReportErrorType.Info)
            End If

            ' Replace removes every occurrence of gextensiontype with exact case. The extension
            ' must appear in the name with the same case as gextensiontype for the document name
            ' to differ from the metadata name. Otherwise the derived name is the metadata file
            ' just moved, and the test below fails with 208.
            vDocumentFile = Replace(inFileToBackup, gextensiontype, "")

            ' A missing document file sets 208 after the metadata file has already been moved, so
            ' only half of the pair reaches the backup.
            If Not IO.File.Exists(CheckDirectory(gregdir) & vDocumentFile) Then
                WriteReport("Validating " & vDocumentFile & "... failed", -1)
                errorvalue = 208
                Return False
            End If

            If Not IO.File.Exists(CheckDirectory(gpbbackup) & vTimestamp & "." & vDocumentFile) Then

                ' copy the file to the backup location ..
                Try
                    'PB-23
                    IO.File.Copy(CheckDirectory(gregdir) & vDocumentFile, CheckDirectory(gpbbackup) & vTimestamp & "." & vDocumentFile, True)
                Catch ex As Exception
                    'PB-24
                    Return False
                End Try

                'erase the file from the backup location so that they do not have to mnaual remove the file.
                Try
                    ' The document file is moved the same way as the metadata file, with the same
                    ' skip when the stamped name already exists.
                    IO.File.Delete(CheckDirectory(gregdir) & vDocumentFile)
                Catch ex As Exception
                    'PB-24
                    Return False
                End Try

                'PB-23
                WriteReport("Backed up file " & CheckDirectory(gregdir) & vDocumentFile & " to " & CheckDirectory(gpbbackup) & vTimestamp & "." & vDocumentFile, enumReportErrorType.Info)

            End If

        Catch ex As Exception
        Finally

            ' The Finally turns a 208 into a report line, whichever of the two files was missing.
            If errorvalue = 208 Then
                WriteReport("BackupWorkingFile SOURCE MISSING error, cannot locate " & inFileToBackup & " from the source location, FILE NOT BACKED UP", -1)
            End If

            If errorvalue = 209 Then
                WriteReport("BackupWorkingFile GENERAL error, cannot backup " & inFileToBackup & " to backup location, FILE NOT BACKED UP", -1)
            End If

        End Try

        ' True is returned on the normal path and after the outer Catch swallows an exception.
        ' Only the early returns give False.
        Return True    'PB-25

    End Function

    ''' <summary>
    ''' Moves one file, given by full path, into inDestinationFolderToBackup under a time-stamp
    ''' prefix, in the same copy-then-delete way as BackupWorkingFiles.
    ''' </summary>
    Friend Function BackupWorkingFile(ByVal inSourceFileToBackup As String, ByVal inDestinationFolderToBackup As String) As Boolean

        'PB-23
        Dim vTimestamp As String = Format(Now, "yyyyMMddHHmmss")
        Dim vFileInfo As FileInfo

        Try

            errorvalue = 200
            WriteReport("Validating " & inSourceFileToBackup & "... ", enumReportErrorType.Info)

            ' A missing source sets 208 and returns False before anything is copied.
            If Not IO.File.Exists(inSourceFileToBackup) Then
                WriteReport("Validating " & inSourceFileToBackup & "... failed", -1)
                errorvalue = 208
                Return False
            End If

            ' The existence test below looks for the plain name, while the copy writes the stamped
            ' name. The move is skipped only when a file with the plain name already sits in the
            ' destination.
            vFileInfo = New FileInfo(inSourceFileToBackup)

            'if the back up does not exist then we need to backup the pb file
            If Not IO.File.Exists(CheckDirectory(inDestinationFolderToBackup) & vFileInfo.Name) Then

                ' copy the file to the backup location ..
                Try
                    'PB-23 vTimestamp
                    IO.File.Copy(inSourceFileToBackup, CheckDirectory(inDestinationFolderToBackup) & vTimestamp & "." & vFileInfo.Name, True)
                Catch ex As Exception
                    'PB-24
                    Return False
                End Try

                'erase the file from the backup location so that they do not have to mnaual remove the file.
                Try
                    ' The source is deleted only after the copy succeeded. A failure of either
                    ' step returns False with errorvalue still 200.
                    IO.File.Delete(inSourceFileToBackup)

                Catch ex As Exception
                    'PB-24
                    Return False
                End Try


                WriteReport("Backed up file " & inSourceFileToBackup & " to " & CheckDirectory(inDestinationFolderToBackup) & vTimestamp & "." & vFileInfo.Name, enumReportErrorType.Info)
            End If


        Catch ex As Exception
        Finally

            If errorvalue = 208 Then
                WriteReport("BackupWorkingFile SOURCE MISSING error, cannot locate " & inSourceFileToBackup & " from the source location, FILE NOT BACKED UP", -1)
            End If

            If errorvalue = 209 Then
                WriteReport("BackupWorkingFile GENERAL error, cannot backup " & inSourceFileToBackup & " to backup location, FILE NOT BACKED UP", -1)
            End If

        End Try

        ' As in BackupWorkingFiles, an exception swallowed by the outer Catch still ends in True.
        Return True    'PB-25

    End Function

#End Region

End Class
End Namespace
