Imports pbWrapper.BPSWRAPPER

' The SharePoint jobs of ComClass against the sign-in and SharePoint stand-ins.
Public Class SharePointTests
    Implements IClassFixture(Of SharePointStandIns)

    Private ReadOnly _oSites As SharePointStandIns
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own empty work folder, and
    ''' CloudMeWithALot in one test sees only that test's files.
    ''' </summary>
    Private ReadOnly _sWork As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pbw-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub New(oSites As SharePointStandIns)
        _oSites = oSites
    End Sub

    Private Function SignedIn() As ComInterface
        Dim oCom As ComInterface = New ComClass
        Assert.Equal("SP200", oCom.InitializedSPLogin(SharePointStandIns.Site, SharePointStandIns.User, SharePointStandIns.Password))
        Return oCom
    End Function

    ''' <summary>
    ''' The known text "content of &lt;name&gt;" lets a test compare the uploaded copy with the
    ''' local file; writing the same name again overwrites it.
    ''' </summary>
    Private Function Document(sName As String) As String
        Dim sPath As String = Path.Combine(_sWork, sName)
        File.WriteAllText(sPath, "content of " & sName)
        Return sPath
    End Function

    ' A .pb file beside its document: Docname, filename and the Custom values given.
    Private Sub PbFile(sDocument As String, ParamArray aCustoms As String())
        ' The format pads each key on the left to 15 characters, so a line reads "Docname        :
        ' d"; the Custom keys count from 1.
        Dim aLines As New List(Of String) From {String.Format("{0,-15}: {1}", "Docname", Path.GetFileNameWithoutExtension(sDocument)),
                                                String.Format("{0,-15}: {1}", "filename", sDocument)}
        For i As Integer = 0 To aCustoms.Length - 1
            aLines.Add(String.Format("{0,-15}: {1}", "Custom" & (i + 1), aCustoms(i)))
        Next
        ' The .pb name keeps the document's extension, as in d.pdf.pb.
        File.WriteAllLines(sDocument & ".pb", aLines)
    End Sub

    Private Function Fields(sSitePath As String) As String()
        Return File.ReadAllLines(Path.Combine(Path.GetDirectoryName(sSitePath), "." & Path.GetFileName(sSitePath) & ".fields"))
    End Function

    <Fact>
    Public Sub InitializedSPLogin_signs_in_and_a_wrong_password_is_SP401()
        SignedIn()
        ' A separate instance whose sign-in was refused must return SP401 for a batch upload as
        ' well, and must leave the .pb file where it was.
        Dim oRefused As ComInterface = New ComClass()
        Assert.Equal("SP401", oRefused.InitializedSPLogin(SharePointStandIns.Site, SharePointStandIns.User, "wrong"))
        PbFile(Document("f.pdf"), "Client5")
        Assert.Equal("SP401", oRefused.CloudMeWithALot(_sWork))
        Assert.True(File.Exists(Path.Combine(_sWork, "f.pdf.pb")))
    End Sub

    <Fact>
    Public Sub CloudMeWithChesee_creates_the_folders_checks_in_and_approves()
        Assert.Equal("SP200", SignedIn().CloudMeWithChesee(Document("a.pdf"), "/Client1/Tax/2026", False, False))
        Dim sUploaded As String = Path.Combine(_oSites.Library, "Client1/Tax/2026/a.pdf")
        Assert.Equal("content of a.pdf", File.ReadAllText(sUploaded))
        Assert.Equal({"CheckOutType=2", "_ModerationStatus=0"}, Fields(sUploaded))
    End Sub

    ' A file over 3 MB goes up as a stream, into the library's root or into a folder.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CloudMeWithChesee_streams_a_large_file(bToRoot As Boolean)
        Dim sBig As String = Path.Combine(_sWork, "big" & bToRoot.ToString & ".pdf")
        ' In VB the array bound is the highest index, so this writes 3,200,001 zero bytes, the
        ' length checked below.
        File.WriteAllBytes(sBig, New Byte(3200000) {})
        ' The folder exists in both cases; when bToRoot is True, Path.Combine with "" puts the
        ' expected file in the library root.
        Directory.CreateDirectory(Path.Combine(_oSites.Library, "Big"))
        Assert.Equal("SP200", SignedIn().CloudMeWithChesee(sBig, "/Big", bToRoot, False))
        Assert.Equal(3200001, New FileInfo(Path.Combine(_oSites.Library, If(bToRoot, "", "Big"), Path.GetFileName(sBig))).Length)
    End Sub

    ' The name is taken and every other name fails too (here: too long for the site's store).
    <Fact>
    Public Sub CloudMeWithChesee_stops_when_a_second_copy_cannot_be_added()
        ' The name is 251 + 4 = 255 characters, and it is already taken in the library root.
        Dim sName As String = New String("n"c, 251) & ".pdf"
        File.WriteAllText(Path.Combine(_oSites.Library, sName), "taken")
        Dim oCom As ComInterface = SignedIn()
        ' Running the upload on a task with a 60-second wait makes the test fail, not hang, if the
        ' upload never stops looking for a free name.
        Dim oUpload = Task.Run(Function() oCom.CloudMeWithChesee(Document(sName), "/", True, False))
        Assert.True(oUpload.Wait(TimeSpan.FromSeconds(60)))
        Assert.NotEqual("SP200", oUpload.Result)
    End Sub

    <Fact>
    Public Sub CloudMeWithChesee_into_a_missing_folder_with_creation_suppressed_is_SP404()
        ' StartsWith lets the result carry more text after the code; the folder must still not
        ' exist afterwards.
        Assert.StartsWith("SP404", SignedIn().CloudMeWithChesee(Document("b.pdf"), "/Nowhere", False, True))
        Assert.False(Directory.Exists(Path.Combine(_oSites.Library, "Nowhere")))
    End Sub

    <Fact>
    Public Sub CloudMeWithChesee_adds_a_second_copy_when_the_file_exists()
        Dim oCom As ComInterface = SignedIn()
        Directory.CreateDirectory(Path.Combine(_oSites.Library, "Twice"))
        Assert.Equal("SP200", oCom.CloudMeWithChesee(Document("c.pdf"), "/Twice", False, False))
        ' Uploading the same name to the same folder a second time must still succeed, and the
        ' second copy is stored as c(1).pdf.
        Assert.Equal("SP200", oCom.CloudMeWithChesee(Document("c.pdf"), "/Twice", False, False))
        Assert.True(File.Exists(Path.Combine(_oSites.Library, "Twice/c(1).pdf")))
    End Sub

    <Fact>
    Public Sub CloudMeWithALot_uploads_each_pb_file_and_backs_both_up()
        ' The backup folder lies inside the work folder, but the check below lists only the top
        ' level, so files in it do not count.
        Dim sBackup As String = Directory.CreateDirectory(Path.Combine(_sWork, "backup")).FullName
        PbFile(Document("d.pdf"), "Client2", "Letters")
        Dim oCom As ComInterface = SignedIn()
        oCom.SetPBFilesBackupFolder(sBackup)
        Assert.Equal("SP200", oCom.CloudMeWithALot(_sWork))
        Assert.True(File.Exists(Path.Combine(_oSites.Library, "Client2/Letters/d.pdf")))
        ' The pattern *d.pdf* matches both the document and its d.pdf.pb file.
        Assert.Equal(2, Directory.GetFiles(sBackup, "*d.pdf*", SearchOption.AllDirectories).Length)
        Assert.Empty(Directory.GetFiles(_sWork))
    End Sub

    <Fact>
    Public Sub CloudMeWithALot_counts_a_pb_file_without_its_document_as_failed()
        ' Only the .pb file is written here, so the document it names does not exist; the result
        ' is SP600 and the .pb file stays.
        PbFile(Path.Combine(_sWork, "gone.pdf"), "Client3")
        Assert.Equal("SP600", SignedIn().CloudMeWithALot(_sWork))
        Assert.True(File.Exists(Path.Combine(_sWork, "gone.pdf.pb")))
    End Sub

    <Fact>
    Public Sub CloudMeWithALot_sets_the_moderation_status_the_pb_file_asks_for()
        ' Custom1 supplies the folder and Custom30 supplies the status, while Custom2 to Custom29
        ' are written with empty values.
        Dim aCustoms As String() = Enumerable.Repeat("", 30).ToArray()
        aCustoms(0) = "Client4"
        aCustoms(29) = "Pending"
        PbFile(Document("e.pdf"), aCustoms)
        Assert.Equal("SP200", SignedIn().CloudMeWithALot(_sWork))
        Assert.Contains("_ModerationStatus=2", Fields(Path.Combine(_oSites.Library, "Client4/e.pdf")))
    End Sub

    <Fact>
    Public Sub GetSPErrorMessage_names_the_code()
        ' The expected text is spelled exactly as ComClass returns it.
        Assert.Equal("UnAuthorisesd", CType(New ComClass(), ComInterface).GetSPErrorMessage("SP401"))
    End Sub
End Class
