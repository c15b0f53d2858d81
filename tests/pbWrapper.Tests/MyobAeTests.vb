Imports pbWrapper.BPSWRAPPER

' The MYOB AE jobs of ComClass, called through its COM interface as the host does, against the MYOB AE
' and SQL Server stand-ins.
Public Class MyobAeTests
    Implements IClassFixture(Of MyobAeStandIns)

    ''' <summary>
    ''' IClassFixture gives every test in this class the same instance, so database rows, registry
    ''' values and the statistics file carry over between tests. The tests below count relative to
    ''' earlier values or restore settings in Finally blocks.
    ''' </summary>
    Private ReadOnly A As MyobAeStandIns
    ''' <summary>
    ''' ImportCount reads the CurrentCount line of this INI file, and the malformed-connection test
    ''' rewrites its CurrentConnections line.
    ''' </summary>
    Private ReadOnly _sWrapStat As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELLERA/ATOJalvoNix/wrapstat.ini")

    Public Sub New(oStandIns As MyobAeStandIns)
        A = oStandIns
    End Sub

    Private Function Documents(sTitle As String) As Integer
        ' Titles come from the Docname field, which WritePb fills with the file name minus its
        ' extension.
        Return CInt(A.Scalar("SELECT COUNT(*) FROM DM_Document WHERE Title=@p0", sTitle))
    End Function

    Private Function ImportCount() As Integer
        ' "CurrentCount=" is 13 characters long, so Substring(13) leaves the value. A missing file
        ' counts as 0.
        Return If(File.Exists(_sWrapStat), CInt(Val(File.ReadAllLines(_sWrapStat).FirstOrDefault(Function(s) s.StartsWith("CurrentCount="))?.Substring(13))), 0)
    End Function

    <Fact>
    Public Sub OpenSesame_ImportsThePbFilesIntoDocumentManager()
        Dim oCom = A.NewComClass()
        A.WritePb("Invoice.pdf")
        ' The count is read first because earlier tests may already have raised it; only the
        ' increase is checked.
        Dim iCount As Integer = ImportCount()
        Assert.Equal(0, oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product))

        ' All the columns are joined into one string so a single assertion covers the row. SubPath
        ' is expected to be the year from Custom3 "Year\2026".
        Assert.Equal("1|1|1|3|1|2|2026", A.Scalar("SELECT CONCAT(ContactId,'|',FilingCabinetId,'|',AuthorId,'|',DocumentTypeId,'|'," &
                                                   "CreatedById,'|',DocumentStatusId,'|',SubPath) FROM DM_Document WHERE Title=@p0", "Invoice"))
        Dim iDoc As Integer = CInt(A.Scalar("SELECT DocumentID FROM DM_Document WHERE Title=@p0", "Invoice"))
        Assert.Equal(2, CInt(A.Scalar("SELECT ExtraValueId FROM DM_DocumentExtraValue WHERE DocumentId=@p0", iDoc)))
        Assert.Equal("Paper Buster Import", A.Scalar("SELECT NewValue FROM DM_DocumentAuditTrail WHERE DocumentId=@p0 AND AuditTypeId=10", iDoc))
        ' The stored copy is expected at the store root, then SubPath, then the FileName column.
        Dim sStored As String = Path.Combine(A.Store, "2026", CStr(A.Scalar("SELECT FileName FROM DM_Document WHERE DocumentID=@p0", iDoc)))
        Assert.Equal("content of Invoice.pdf", File.ReadAllText(sStored))
        Assert.Empty(Directory.GetFiles(A.PbFiles))
        ' Two matches are expected under the MYOBAEBackupImport subfolder: the document and its
        ' .pb file.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(A.Backup, "MYOBAEBackupImport"), "*Invoice.pdf*", SearchOption.AllDirectories).Length)
        Assert.Equal(iCount + 1, ImportCount())
        ' NewComClass created a new log folder, so exactly one log exists here.
        Dim sLog As String = Directory.GetFiles(A.Logs).Single()
        Assert.Contains("Imported: 1" & vbTab & "Failed: 0", File.ReadAllText(sLog))
        Assert.True(File.GetAttributes(sLog).HasFlag(FileAttributes.ReadOnly))
    End Sub

    <Fact>
    Public Sub SetFolders_CreateTheBackupFolderAndMoveTheLog()
        Dim oCom = A.NewComClass()
        ' sBackup is not created beforehand, so the run must create it. Both setters override the
        ' folders NewComClass set.
        Dim sBackup As String = Path.Combine(A.Root, "new-backup")
        Dim sLogs As String = Directory.CreateDirectory(Path.Combine(A.Root, "new-logs")).FullName
        oCom.SetPBFilesBackupFolder(sBackup)
        oCom.SetLogFolder(sLogs)
        A.WritePb("Minutes.txt")
        oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product)

        Assert.Equal(2, Directory.GetFiles(sBackup, "*Minutes.txt*", SearchOption.AllDirectories).Length)
        Assert.Contains("Imported: 1", File.ReadAllText(Directory.GetFiles(sLogs).Single()))
    End Sub

    ' Imports sName, then puts the same file into a client / filing cabinet / extra value folder tree.
    ' The validation follows an import on the same object, as in a host's session: under Mono the INI
    ' write of its configuration check needs the statistics file's path that the import sets.
    Private Function ValidationTree(oCom As ComInterface, sName As String, sCabinet As String) As String
        ' The import runs first on the same object, as the existing comment requires.
        A.WritePb(sName)
        oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product)
        Dim sTree As String = Path.Combine(A.Root, "validate-" & sName)
        ' The tree is laid out as client, then cabinet, then year, then file. The file's content
        ' matches the imported document.
        Dim sFile As String = Path.Combine(sTree, "DEMO01", sCabinet, "2026", sName)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, "content of " & sName)
        Return sTree
    End Function

    <Fact>
    Public Sub RunDMValidation_ArchivesTheFilesDocumentManagerHolds()
        Dim oCom = A.NewComClass()
        Dim sTree As String = ValidationTree(oCom, "Report.txt", "Tax")
        Dim sArchive As String = Directory.CreateDirectory(Path.Combine(A.Root, "archive")).FullName
        ' The third argument is the tree root with a trailing "/". This run returns False even
        ' though the file validates.
        Assert.False(oCom.RunDMValidation(sTree, sArchive, sTree & "/"))

        Assert.Equal(1, oCom.GetNumberOfValidatedFiles())
        Assert.Equal(0, oCom.GetNumberOfFailedValidatedFiles())
        ' Validated files move out, so the client folder is gone from the tree.
        Assert.False(Directory.Exists(Path.Combine(sTree, "DEMO01")))
        Dim sArchived As String = Directory.GetFiles(sArchive, "Report.txt", SearchOption.AllDirectories).Single()
        ' The archive keeps the tree below a folder named after the current user.
        Assert.EndsWith(Path.Combine(Environment.UserName, "DEMO01", "Tax", "2026", "Report.txt"), sArchived)
    End Sub

    <Fact>
    Public Sub AssemblyVersion_IsTheFileVersion()
        Assert.Equal(FileVersionInfo.GetVersionInfo(GetType(ComClass).Assembly.Location).FileVersion, A.NewComClass().AssemblyVersion())
    End Sub

    <Fact>
    Public Sub Dispose_HasNothingToRelease()
        ' Record.Exception returns Nothing when the call does not throw.
        Assert.Null(Record.Exception(Sub() A.NewComClass().Dispose()))
    End Sub

    ''' <summary>
    ''' Each row either blanks one field through sBlank or gives a client or extra value that has no
    ''' row in the database. Every row names the error code the log must show.
    ''' </summary>
    <Theory>
    <InlineData("Docname", "DEMO01", "Year\2026", "ERRDOCNAMEISMISSING")>
    <InlineData("filename", "DEMO01", "Year\2026", "ERRFILENAMEISMISSING")>
    <InlineData("Custom1", "DEMO01", "Year\2026", "ERRCLIENTCODEISMISSING")>
    <InlineData("Custom2", "DEMO01", "Year\2026", "ERRFILINGCABINETISMISSING")>
    <InlineData("", "NOSUCH", "Year\2026", "ERRCLIENTCODEISNOTEXIST")>
    <InlineData("", "DEMO01", "Year\1999", "ERREXTRAFILINGCABINETNOTEXISTS")>
    Public Sub OpenSesame_LeavesAPbFileThatFailsItsChecks(sBlank As String, sClient As String, sExtra As String, sError As String)
        Dim oCom = A.NewComClass()
        Dim sDoc As String = A.WritePb("Checked.txt", sBlank, sClient, sExtra)
        ' OpenSesame still returns 0; the failure appears only in the log and in the .pb file left
        ' behind.
        Assert.Equal(0, oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product))

        Assert.Equal(0, Documents("Checked"))
        Assert.True(File.Exists(sDoc & ".pb"))
        ' LastLog picks the newest log by write time.
        Dim sLog As String = A.LastLog()
        Assert.Contains("Error code: " & sError, sLog)
        Assert.Contains("Imported: 0" & vbTab & "Failed: 1", sLog)
    End Sub

    <Fact>
    Public Sub OpenSesame_RefusesAUserWithoutTheImportPermission()
        ' These rows stay in the shared database for later tests.
        A.Exec("INSERT INTO Employee (UserID, Password) VALUES ('clerk', 'clerk')")
        A.Exec("INSERT INTO EmployeeGroups (EmployeeID, GroupID) SELECT EmployeeId, 2 FROM Employee WHERE UserID='clerk'")
        Dim oCom = A.NewComClass()
        ' The demo user imports first, while the PBFiles folder is still empty. Only the clerk's
        ' call that follows is expected to throw.
        oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product)
        Dim sDoc As String = A.WritePb("Memo.txt")

        Dim oError = Assert.Throws(Of Exception)(Function() oCom.OpenSesame("clerk", "clerk", MyobAeStandIns.Product))
        Assert.Contains("does not have permission", oError.Message)
        Assert.True(File.Exists(sDoc & ".pb"))
    End Sub

    ' The FILESYSTEM mode is refused; a file store server's store that is not there fails the batch, a
    ' local one fails the file: either way the document row and the file count are rolled back and the
    ' files stay.
    <Theory>
    <InlineData("FILESYSTEM", "")>
    <InlineData("FSSERVER", "missing")>
    <InlineData("LOCALFILESTORE", "missing")>
    Public Sub OpenSesame_RollsBackWhenTheFileStoreFails(sMode As String, sStore As String)
        ' The file count is read first, so the rollback can be checked against it.
        Dim sCount As String = CStr(A.Scalar("SELECT KeyValue FROM DM_Configuration WHERE KeyName='DM_CURRENT_FILES_COUNT'"))
        A.Exec("UPDATE Configuration SET KeyValue=@p0 WHERE KeyName='DMFileStoreType'", sMode)
        ' Path.Combine with an empty name gives the store root itself, so only the last two rows
        ' point at a folder that does not exist.
        A.Exec("UPDATE Configuration SET KeyValue=@p0 WHERE KeyName='DMFileStore'", Path.Combine(A.Store, sStore))
        Try
            Dim oCom = A.NewComClass()
            Dim sDoc As String = A.WritePb("Refused.txt")
            ' A local store failure fails only the file and returns 0. The other two modes throw.
            If sMode = "LOCALFILESTORE" Then
                Assert.Equal(0, oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product))
                Assert.Contains("Imported: 0" & vbTab & "Failed: 1", A.LastLog())
            Else
                Assert.Throws(Of Exception)(Function() oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product))
            End If

            Assert.Equal(0, Documents("Refused"))
            Assert.Equal(sCount, A.Scalar("SELECT KeyValue FROM DM_Configuration WHERE KeyName='DM_CURRENT_FILES_COUNT'"))
            ' And evaluates both checks, so both the document and its .pb file must still exist.
            Assert.True(File.Exists(sDoc) And File.Exists(sDoc & ".pb"))
        Finally
            ' The shared fixture's store settings are restored whatever happened above.
            A.Exec("UPDATE Configuration SET KeyValue='FSSERVER' WHERE KeyName='DMFileStoreType'")
            A.Exec("UPDATE Configuration SET KeyValue=@p0 WHERE KeyName='DMFileStore'", A.Store)
        End Try
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub OpenSesame_IgnoreListDeletesOrBacksUpTheFilesItNames(bBackup As Boolean)
        Dim sIgnored As String = Directory.CreateDirectory(Path.Combine(A.Root, "ignored-" & bBackup.ToString)).FullName
        ' The settings file is written next to the pbWrapper assembly and removed in Finally, so
        ' no other test sees the ignore list.
        Dim sSettings As String = Path.Combine(Path.GetDirectoryName(GetType(ComClass).Assembly.Location), "importsettings.xml")
        ' An XML comment sits inside IgnoreList. The extensions are separated by ";".
        File.WriteAllText(sSettings, "<ImportSettings><IgnoreList><!-- scratch files --><backupfile>" & bBackup.ToString & "</backupfile><backupfilepath>" &
                          sIgnored & "</backupfilepath><extensions>.tmp;.bak</extensions></IgnoreList></ImportSettings>")
        Try
            Dim oCom = A.NewComClass()
            A.WritePb("Scratch.tmp")
            oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product)

            Assert.Empty(Directory.GetFiles(A.PbFiles))
            Assert.Equal(0, Documents("Scratch"))
            ' With backup on, two files are expected: the document and its .pb file. Each has a
            ' prefix before a space.
            Assert.Equal(If(bBackup, 2, 0), Directory.GetFiles(sIgnored, "* Scratch.tmp*").Length)
        Finally
            File.Delete(sSettings)
        End Try
    End Sub

    ' A host process that starts on a machine where only the 32-bit VPM key names the deploy folder.
    <Fact>
    Public Sub OpenSesame_FindsTheDeployFolderUnderThe32BitVpmKey()
        Dim oModule As Type = GetType(ComClass).Assembly.GetType("pbWrapper.BPSWRAPPER.ComSharedModule")
        Dim iFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        ' The cached path is set to "" and both cached config values to Nothing so that the
        ' registry lookup runs again.
        For Each sField As String In {"_sMyobAECentralPath", "_sMyobAECentralConfigx64", "_sMyobAECentralConfigx86"}
            oModule.GetField(sField, iFlags).SetValue(Nothing, If(sField = "_sMyobAECentralPath", "", Nothing))
        Next
        Dim oMachine = Microsoft.Win32.Registry.LocalMachine
        ' The DeployFolder value moves from the Central key to the 32-bit VPM key, and Finally
        ' moves it back.
        Dim oDeploy As Object = oMachine.OpenSubKey("SOFTWARE\MYOB\Central").GetValue("DeployFolder")
        oMachine.DeleteSubKeyTree("SOFTWARE\MYOB\Central")
        oMachine.CreateSubKey("SOFTWARE\Wow6432Node\MYOB\VPM").SetValue("DeployFolder", oDeploy)
        Try
            Dim oCom = A.NewComClass()
            A.WritePb("Agenda.txt")
            oCom.OpenSesame("demo", "demo", MyobAeStandIns.Product)
            Assert.Equal(1, Documents("Agenda"))
        Finally
            oMachine.DeleteSubKeyTree("SOFTWARE\Wow6432Node\MYOB\VPM")
            oMachine.CreateSubKey("SOFTWARE\MYOB\Central").SetValue("DeployFolder", oDeploy)
        End Try
    End Sub

    <Fact>
    Public Sub OpenSesame_ReportsAMalformedConnectionString()
        ' The first import makes sure the statistics file exists before it is edited.
        A.NewComClass().OpenSesame("demo", "demo", MyobAeStandIns.Product)
        Dim aStat As String() = File.ReadAllLines(_sWrapStat)
        ' Only the CurrentConnections line changes; the original lines are written back in
        ' Finally.
        File.WriteAllLines(_sWrapStat, aStat.Select(Function(s) If(s.StartsWith("CurrentConnections="), "CurrentConnections=garbage", s)))
        Try
            Dim oError = Assert.Throws(Of Exception)(Function() A.NewComClass().OpenSesame("demo", "demo", MyobAeStandIns.Product))
            ' "initialization string" is part of the message SqlClient gives for a malformed
            ' connection string.
            Assert.Contains("initialization string", oError.Message)
        Finally
            File.WriteAllLines(_sWrapStat, aStat)
        End Try
    End Sub

    <Fact>
    Public Sub RunDMValidation_LeavesAFileWhoseProfileDoesNotMatch()
        Dim oCom = A.NewComClass()
        ' "Payroll" differs from the Custom2 value "Tax" that WritePb gave the imported document.
        Dim sTree As String = ValidationTree(oCom, "Notes.txt", "Payroll")
        oCom.RunDMValidation(sTree, Directory.CreateDirectory(Path.Combine(A.Root, "archive")).FullName, sTree & "/")

        ' The file still counts as validated but stays where it is.
        Assert.Equal(1, oCom.GetNumberOfValidatedFiles())
        Assert.True(File.Exists(Path.Combine(sTree, "DEMO01/Payroll/2026/Notes.txt")))
    End Sub
End Class
