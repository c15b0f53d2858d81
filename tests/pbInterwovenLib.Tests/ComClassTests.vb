Imports pbInterwovenLib

' Each test prepares import.ini, a watch folder and a WorkSite stand-in state, then calls ComClass
' through its COM interface as the host does.
Public Class ComClassTests
    ''' <summary>
    ''' ConfigDir is one machine-wide folder that every test shares. The constructor rewrites
    ''' import.ini and clears the Logfile folder each time xUnit builds a new instance for a test,
    ''' so no test may depend on another test's configuration or log.
    ''' </summary>
    Private Shared ReadOnly ConfigDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "MELRILIX", "WorksiteImport")
    ''' <summary>
    ''' A fresh GUID for each instance keeps every test's watch folder, backup folders and store
    ''' file apart from those of other tests.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "iwtest", Guid.NewGuid().ToString("N"))
    Private ReadOnly Watch As String = Path.Combine(Root, "watch")
    ''' <summary>
    ''' The constructor hands this path to ComClass through IMANAGE_STUB_DATA, and Store() reloads
    ''' it after a call so the test can inspect what was saved.
    ''' </summary>
    Private ReadOnly StoreFile As String = Path.Combine(Root, "worksite.xml")

    ''' <summary>
    ''' The directories are created first because Ini writes into ConfigDir and Meta writes into
    ''' Watch. The state document is saved last, once the environment variable points at its path.
    ''' </summary>
    Public Sub New()
        For Each sDir In {Watch, Path.Combine(Root, "pbbackup"), Path.Combine(Root, "docbackup"), ConfigDir}
            Directory.CreateDirectory(sDir)
        Next
        ' The Logfile folder is cleared so that Log(), and the Single() calls on its files, see
        ' only the log written during this test.
        If Directory.Exists(Path.Combine(ConfigDir, "Logfile")) Then Directory.Delete(Path.Combine(ConfigDir, "Logfile"), True)
        ' "secret" matches the password of the importer user in the seeded state.
        ' FailureStopsTheAutomaticImport rewrites the file with a wrong one.
        Ini("secret")
        Environment.SetEnvironmentVariable("IMANAGE_STUB_DATA", StoreFile)
        ' Tests rely on several parts of this seed. C009 is a disabled Custom1 lookup. C004 is
        ' enabled but no workspace carries it. X9 is not a Custom3 lookup at all. The two "Brown v
        ' Green" workspaces share C003 and differ only in Custom2 and Custom3.
        ' WorkspaceSearchLevels picks workspaces by position: 0 Smith v Jones, 1 Jones Appeal, 2
        ' Brown v Green with M01, 3 Brown v Green with M02.
        Dim oState = <worksite>
                 <user id="importer" password="secret"/>
                 <user id="jsmith"/>
                 <database name="ACTIVE">
                     <lookup field="Custom1" id="C001"/><lookup field="Custom1" id="C002"/><lookup field="Custom1" id="C003"/>
                     <lookup field="Custom1" id="C009" enabled="false"/><lookup field="Custom1" id="C004"/>
                     <lookup field="Custom29" id="P29"/><lookup field="Custom30" id="P30"/>
                     <lookup field="Custom2" id="M01"/><lookup field="Custom2" id="M02"/>
                     <lookup field="Custom3" id="X1"/><lookup field="Custom3" id="X2"/>
                     <workspace name="Smith v Jones" Custom1="C001" Custom2="M01" Custom3="X1">
                         <folder name="Letters"><folder name="Outgoing"/><folder name="Incoming"/></folder>
                         <folder name="Pleadings"/>
                     </workspace>
                     <workspace name="Jones Appeal" Custom1="C002" Custom2="M02" Custom3="X2"><folder name="Letters"/></workspace>
                     <workspace name="Brown v Green" Custom1="C003" Custom2="M01" Custom3="X1"><folder name="Letters"/></workspace>
                     <workspace name="Brown v Green" Custom1="C003" Custom2="M02" Custom3="X2"><folder name="Letters"/></workspace>
                 </database>
             </worksite>
        oState.Save(StoreFile)
    End Sub

    Private Sub Ini(sPassword As String)
        ' The lines are joined with LF only. The updatevalue key gets the folder named pbbackup
        ' and the pbbackup key gets docbackup, so any assertion about those folders follows these
        ' keys. The logon values match what CheckIn passes by hand.
        File.WriteAllText(Path.Combine(ConfigDir, "import.ini"), String.Join(vbLf, "[ACP]", "regdir=" & Watch, "extensiontype=.pbd",
            "updatevalue=" & Path.Combine(Root, "pbbackup"), "pbbackup=" & Path.Combine(Root, "docbackup"), "logonname=importer",
            "logonpassword=" & sPassword, "logondms=127.0.0.1", "database=ACTIVE", "defaultname=Imported"))
    End Sub

    ' Writes a document and its metadata lines (a 17-character label, then the value) and returns
    ' the lines as the host passes them, element 0 empty.
    Private Function Meta(sName As String, sWorkspace As String, sFolder As String, Optional sCustom1 As String = "C001", Optional sCustom2 As String = "M01",
                          Optional sCustom3 As String = "X1", Optional sOperator As String = "importer", Optional sCheckinAll As String = "",
                          Optional sCustom29 As String = "", Optional sCustom30 As String = "") As String()
        ' The document's content is its own name, so a test can match a stored copy against the
        ' name it was given.
        Dim sDocument = Path.Combine(Watch, sName & ".pdf")
        File.WriteAllText(sDocument, sName)
        ' There are 41 values in total. Field1 to Field9 are the named values, then 25 blanks,
        ' then Custom29 as Field35, Custom30 as Field36, workspace as Field38, folder as Field39
        ' and the check-in-all flag as Field41.
        Dim aValues = {sName, "jsmith", sOperator, "LETTER", "CORR", sDocument, sCustom1, sCustom2, sCustom3}.Concat(Enumerable.Repeat("", 25)).Concat({sCustom29, sCustom30, "", sWorkspace, sFolder, "", sCheckinAll})
        ' Each label is padded to 17 characters. For example, "Field6" gets 11 spaces, so
        ' Substring(17) returns exactly the value.
        Dim aLines = aValues.Select(Function(v, i) ("Field" & (i + 1)).PadRight(17) & v).ToArray()
        ' The ".pbd" suffix matches extensiontype in the ini. The file is named "<name>.pdf.pbd",
        ' which is the name CheckInErrorKeepsTheMetadataFile expects to remain in the watch
        ' folder.
        File.WriteAllLines(sDocument & ".pbd", aLines)
        ' The empty first element makes the index equal the field number, so element 6 is Field6,
        ' the document path.
        Return {""}.Concat(aLines).ToArray()
    End Function

    ''' <summary>
    ''' Initialised is always called straight after construction. The automatic-import tests pass
    ''' True before calling CheckInFiles.
    ''' </summary>
    Private Function Host(Optional bUsePBFiles As Boolean = False) As InterfaceClass
        Dim oHost As InterfaceClass = New ComClass()
        oHost.Initialised(bUsePBFiles)
        Return oHost
    End Function

    ' Imports one document by hand as the host does and returns the number CheckInFile gives.
    Private Function CheckIn(aLines As String()) As String
        ' The calls must come in this order: login, then ProcessMetaData, then CheckInFile. The
        ' login values match the ini and the seeded importer user.
        Dim oHost = Host()
        Assert.True(oHost.LoginToInterwoven("127.0.0.1", "importer", "secret", "ACTIVE"))
        Assert.True(oHost.ProcessMetaData(aLines))
        ' Element 6 is Field6. Cutting its 17-character label leaves the document path written by
        ' Meta.
        Return oHost.CheckInFile(aLines(6).Substring(17))
    End Function

    Private Function Store() As XElement
        Return XElement.Load(StoreFile)
    End Function

    Private Function Log() As String
        ' All log files are concatenated, which works because the constructor emptied the folder.
        Return String.Concat(Directory.GetFiles(Path.Combine(ConfigDir, "Logfile")).Select(AddressOf File.ReadAllText))
    End Function

    Private Function Refs(oFolder As XElement) As String
        ' Only direct ref children are read, so refs held by a subfolder do not count for its
        ' parent.
        Return String.Join(",", oFolder.Elements("ref").Select(Function(r) r.@number))
    End Function

    <Fact>
    Public Sub NewAndInitialisedCreateTheConfigurationAndLog()
        ' Deleting import.ini shows that Initialised writes a template whose regdir holds a
        ' placeholder text.
        File.Delete(Path.Combine(ConfigDir, "import.ini"))
        Dim oHost = Host()
        Assert.Contains("regdir=<CURRENT USER location of the metadata files>", File.ReadAllText(Path.Combine(ConfigDir, "import.ini")))
        Assert.Contains("Interwoven manual import... ready", Log())
        oHost.Dispose()
    End Sub

    <Fact>
    Public Sub GetVersionAndErrorCodes()
        Dim oHost = Host()
        Assert.Equal("1.0.0.0", oHost.GetVersion())
        Assert.Equal("Can not locate destination folder specified", oHost.GetInterwovenCheckInErrorCode("205"))
        Assert.Equal("No File to be process", oHost.GetInternalErrorCode("9"))
    End Sub

    <Fact>
    Public Sub LoginAndLogout()
        Dim oHost = Host()
        Assert.True(oHost.LoginToInterwoven("127.0.0.1", "importer", "secret", "ACTIVE"))
        oHost.LogoutFrominterwoven()
        Assert.Contains("Log out from interwoven ... successful", Log())
        Assert.False(oHost.LoginToInterwoven("127.0.0.1", "importer", "wrong", "ACTIVE"))
    End Sub

    <Fact>
    Public Sub CheckInFilesImportsEveryMetadataFileAndOpensTheLog()
        ' The first folder path starts with a backslash and names a nested folder; the second is a
        ' plain top-level name.
        Meta("a", "Smith v Jones", "\Letters\Incoming")
        Meta("b", "Smith v Jones", "Pleadings")
        Assert.True(Host(True).CheckInFiles())
        Dim oStore = Store()
        ' Single throws if two documents share a description, which also checks that each file was
        ' imported once.
        Dim NumberOf = Function(sName As String) oStore.Descendants("document").Single(Function(d) d.@Description = sName).@number
        Assert.Equal(NumberOf("a"), Refs(oStore.Descendants("folder").Single(Function(f) f.@name = "Incoming")))
        Assert.Equal(NumberOf("b"), Refs(oStore.Descendants("folder").Single(Function(f) f.@name = "Pleadings")))
        Assert.Empty(Directory.GetFiles(Watch))
        ' With two documents imported, each backup folder should hold exactly two files.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(Root, "pbbackup")).Length)
        Assert.Equal(2, Directory.GetFiles(Path.Combine(Root, "docbackup")).Length)
        Assert.True(File.GetAttributes(Directory.GetFiles(Path.Combine(ConfigDir, "Logfile")).Single()).HasFlag(FileAttributes.ReadOnly))
    End Sub

    <Fact>
    Public Sub ProcessMetaDataThenCheckInFileGivesTheNumber()
        ' The store starts empty, so the first import is expected to get number "1". The stored
        ' file's content equals the name Meta wrote.
        Assert.Equal("1", CheckIn(Meta("a", "Smith v Jones", "Pleadings")))
        Dim oDocument = Store().Descendants("document").Single()
        Assert.Equal("a", oDocument.@Description)
        Assert.Equal("a", File.ReadAllText(oDocument.@file))
    End Sub

    <Fact>
    Public Sub BackupImportedFileMovesTheFileOrFailsWithoutIt()
        Dim sFile = Path.Combine(Root, "e.txt")
        File.WriteAllText(sFile, "e")
        Dim oHost = Host()
        Assert.True(oHost.BackupImportedFile(sFile, Path.Combine(Root, "docbackup")))
        Assert.False(File.Exists(sFile))
        ' The moved file keeps its name behind a prefix ending in a dot, hence the ".e.txt" suffix
        ' check.
        Assert.EndsWith(".e.txt", Directory.GetFiles(Path.Combine(Root, "docbackup")).Single())
        ' The source is gone after the first move, so the second call must return False.
        Assert.False(oHost.BackupImportedFile(sFile, Path.Combine(Root, "docbackup")))
    End Sub

    <Fact>
    Public Sub DisplayLogMakesTheLogReadOnly()
        Dim oHost = Host()
        oHost.DisplayLog()
        Assert.True(File.GetAttributes(Directory.GetFiles(Path.Combine(ConfigDir, "Logfile")).Single()).HasFlag(FileAttributes.ReadOnly))
    End Sub

    ''' <summary>
    ''' Each row gives the index of the workspace that should receive the document, a log phrase
    ''' that must appear and one that must not. "appeal jones" differs from "Jones Appeal" in word
    ''' order and case, yet level 2 finds it. The C002/M01/X1 row has no single match before level
    ''' 4. "Brown v Green" matches two names, so the custom values pick index 3.
    ''' </summary>
    <Theory>
    <InlineData("Smith v Jones", "C001", "M01", "X1", 0, "1 Workspace found", "LEVEL 1 search failed")>
    <InlineData("appeal jones", "C001", "M01", "X1", 1, "Try LEVEL 2", "Try LEVEL 3")>
    <InlineData("No such name", "C002", "M02", "X2", 1, "Try LEVEL 3", "Try LEVEL 4")>
    <InlineData("No such name", "C002", "M01", "X1", 1, "Try LEVEL 4", "More than 1")>
    <InlineData("Brown v Green", "C003", "M02", "X2", 3, "More than 1 workspace found", "LEVEL 1 search failed")>
    Public Sub WorkspaceSearchLevels(sWorkspace As String, sCustom1 As String, sCustom2 As String, sCustom3 As String, iExpected As Integer, sSeen As String, sNotSeen As String)
        Assert.Equal("1", CheckIn(Meta("a", sWorkspace, "Letters", sCustom1, sCustom2, sCustom3)))
        ' Element("folder") is each workspace's first folder, "Letters". A ref numbered "1" shows
        ' the document was filed in the expected workspace.
        Assert.Equal("1", Refs(Store().Elements("database").Elements("workspace")(iExpected).Element("folder")))
        Assert.Contains(sSeen, Log())
        Assert.DoesNotContain(sNotSeen, Log())
    End Sub

    <Fact>
    Public Sub FolderNotFoundFailsUnlessCheckinAll()
        ' A missing folder gives "-1" and no document.
        Assert.Equal("-1", CheckIn(Meta("a", "Smith v Jones", "Missing")))
        Assert.Empty(Store().Descendants("document"))
        ' With the check-in-all flag "Y", the same case imports the document but files it nowhere.
        Assert.Equal("1", CheckIn(Meta("b", "Smith v Jones", "Missing", sCheckinAll:="Y")))
        Assert.Empty(Store().Descendants("ref"))
        ' The number "2" shows the failed attempt used up no number.
        Assert.Equal("2", CheckIn(Meta("c", "Smith v Jones", "Pleadings")))
        Assert.Equal("2", Refs(Store().Descendants("folder").Single(Function(f) f.@name = "Pleadings")))
    End Sub

    <Fact>
    Public Sub NoWorkspaceWithCheckinAllImportsWithoutAFolder()
        ' C004 is an enabled lookup held by no workspace, and the name matches none either. The
        ' flag still lets the file in without a folder.
        Meta("a", "No such name", "Letters", sCustom1:="C004", sCheckinAll:="Y")
        Assert.True(Host(True).CheckInFiles())
        Assert.Equal("a", Store().Descendants("document").Single().@Description)
        Assert.Empty(Store().Descendants("ref"))
        Assert.Empty(Directory.GetFiles(Watch))
    End Sub

    <Fact>
    Public Sub Custom29And30AreCheckedAgainstTheirOwnLookups()
        Meta("a", "Smith v Jones", "Pleadings", sCustom29:="P29", sCustom30:="P30")
        Host(True).CheckInFiles()
        ' The file imported by CheckInFiles took number 1, so the manual import expects "2". Both
        ' documents must carry the values from their own lookups.
        Assert.Equal("2", CheckIn(Meta("b", "Smith v Jones", "Pleadings", sCustom29:="P29", sCustom30:="P30")))
        Assert.All(Store().Descendants("document"), Sub(d) Assert.Equal("P29 P30", d.@Custom29 & " " & d.@Custom30))
        Assert.DoesNotContain("field is invalid", Log())
    End Sub

    <Fact>
    Public Sub CheckInErrorKeepsTheMetadataFile()
        Meta("a", "Smith v Jones", "Pleadings")
        ' The metadata file stays while its document is removed, which makes the check-in itself
        ' fail.
        File.Delete(Path.Combine(Watch, "a.pdf"))
        Host(True).CheckInFiles()
        Assert.Contains("Reason: General checkin file error", Log())
        Assert.Equal("a.pdf.pbd", Path.GetFileName(Directory.GetFiles(Watch).Single()))
        ' Nothing is backed up when the check-in fails.
        Assert.Empty(Directory.GetFiles(Path.Combine(Root, "pbbackup")))
    End Sub

    <Fact>
    Public Sub ProcessingErrorIsLogged()
        ' "Field" plus 12 spaces is a 17-character label. Fifty such lines are more than the 41
        ' that Meta writes.
        File.WriteAllLines(Path.Combine(Watch, "long.pbd"), Enumerable.Repeat("Field            value", 50))
        Host(True).CheckInFiles()
        Assert.Contains("ProcessMETADATAFiles - error", Log())
    End Sub

    <Fact>
    Public Sub LookupValuesRejectCustom1AndDropCustom3()
        Meta("a", "Smith v Jones", "Letters", sCustom1:="C009")
        ' C009 exists but is disabled, so the whole run reports failure and both files stay in the
        ' watch folder.
        Assert.False(Host(True).CheckInFiles())
        Assert.Contains("Custom1 field is invalid", Log())
        Assert.Empty(Store().Descendants("document"))
        Assert.Equal(2, Directory.GetFiles(Watch).Length)
        ' X9 is not a Custom3 lookup. The document is still imported, but the test expects the
        ' attribute to be absent.
        Assert.Equal("1", CheckIn(Meta("b", "Smith v Jones", "Pleadings", sCustom3:="X9")))
        Assert.Null(Store().Descendants("document").Single().@Custom3)
    End Sub

    <Fact>
    Public Sub MissingOperatorIsRejected()
        ' An empty operator gives "-1" and stores nothing.
        Assert.Equal("-1", CheckIn(Meta("a", "Smith v Jones", "Pleadings", sOperator:="")))
        Assert.Contains("Operator field is mantatory", Log())
        Assert.Empty(Store().Descendants("document"))
    End Sub

    <Theory>
    <InlineData("wrong password", "Cannot contact WORKSITE")>
    <InlineData("server down", "Cannot contact WORKSITE")>
    <InlineData("no backup folder", "Cannot validate configuration entry")>
    Public Sub FailureStopsTheAutomaticImport(sCase As String, sLogged As String)
        ' Each case breaks one precondition: the ini password, a store file that is no longer XML,
        ' or the folder named by the pbbackup key.
        Select Case sCase
            Case "wrong password" : Ini("wrong")
            Case "server down" : File.WriteAllText(StoreFile, "unreachable")
            Case "no backup folder" : Directory.Delete(Path.Combine(Root, "docbackup"))
        End Select
        Meta("a", "Smith v Jones", "Pleadings")
        Assert.False(Host(True).CheckInFiles())
        Assert.Contains(sLogged, Log())
        ' Both the document and its metadata file must stay in the watch folder after the failure.
        Assert.Equal(2, Directory.GetFiles(Watch).Length)
    End Sub

    <Fact>
    Public Sub EmptyWatchFolderImportsNothing()
        ' An empty watch folder still counts as success; only the log records that nothing was
        ' found.
        Assert.True(Host(True).CheckInFiles())
        Assert.Contains("No files found - nothing to process", Log())
        Assert.Empty(Store().Descendants("document"))
    End Sub
End Class
