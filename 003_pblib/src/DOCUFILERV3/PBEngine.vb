' Declares the late-bound COM contract for an engine whose members are named for scanning, OCR,
' conversion, PDF security and page or image handling. Only signatures live here, and an
' implementing class supplies the behaviour. Setter calls stage file names and settings on that
' object, and later calls such as Converts or SaveDocument act on it. Because callers resolve each
' member by its DispId, the DispId numbers and the GUID together form the public contract.
Imports System.Drawing.Imaging
Imports System
Imports System.Runtime.InteropServices

Namespace DOCUFILERV3
    ''' <summary>
    ''' The GUID is the interface identifier COM clients register against, so changing it breaks
    ''' every client built against the existing identifier.
    ''' </summary>
    <Guid("F50A2B23-1ED6-41dc-A2D5-10C8DD553396")> _
      <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface PBEngine
        <DispId(1)> Sub Initialiased()
        <DispId(2)> Sub Dispose()

        ''' <summary>
        ''' Optional defaults are written into the type library, so a caller may pass only
        ''' ApplicationName and get bSavePdf False and iPageCount 0.
        ''' </summary>
        <DispId(3)> Function Converts(ByVal ApplicationName As String, Optional ByVal bSavePdf As Boolean = False, Optional ByVal iPageCount As Integer = 0) As String 'DocuFilerDLL function

        ''' <summary>
        ''' The Set and Get members from DispId 4 to 10 hold state on the implementing object
        ''' between calls; this declaration does not fix which later calls read it.
        ''' </summary>
        <DispId(4)> Sub SetSaveDocumentFilename(ByVal doc_name As String) 'DocuFilerDLL function
        <DispId(5)> Sub SetRecSettings(ByVal rec_module As Integer) 'DocuFilerDLL function
        <DispId(6)> Sub SetZoneTemplate(ByVal Template As String) 'DocuFilerDLL function
        <DispId(7)> Sub SetFileToOCR(ByVal Fname As String) 'DocuFilerDLL function
        <DispId(8)> Sub SetConverter(ByVal conv As String) 'DocuFilerDLL function
        <DispId(9)> Function GetSaveDocumentFilename() As String 'DocuFilerDLL function
        <DispId(10)> Function GetTemporaryPathReg(ByVal AppName As String) As String 'DocuFilerDLL function

        <DispId(11)> Function SaveDocument(ByVal AppName As String, ByVal bSavePdf As Boolean, ByVal iPageCount As Integer) As String
        <DispId(12)> Function EngineSerialNumber() As String 'DocuFilerDLL function
        <DispId(13)> Function EngineVersion() As String 'DocuFilerDLL function
        <DispId(14)> Function EngineTimeOut() As Integer 'DocuFilerDLL function
        <DispId(15)> Function EngineModuleCount() As Integer 'DocuFilerDLL function
        <DispId(16)> Function GetPageCount() As String 'DocuFilerDLL function
        <DispId(17)> Sub SetDebug(ByVal debug As Boolean)

        <DispId(18)> Function LoadScanner(ByVal AppName As String, ByVal sFilename As String, ByVal ScanType As Integer) As Boolean 'DocuFilerDLL function
        <DispId(19)> Sub OpenScannerWizard(ByVal AppName As String) 'DocuFilerDLL function

        <DispId(20)> Function GetScannerManufacturer() As String 'DocuFilerDLL function
        <DispId(21)> Function GetScannerModel() As String 'DocuFilerDLL function
        <DispId(22)> Function GetScannerVersion() As String 'DocuFilerDLL function

        'uncategorised in c++
        <DispId(30)> Function CheckScannerReady(ByVal AppName As String) As Boolean 'DocuFilerDLL function
        <DispId(31)> Sub ScanQuit() 'DocuFilerDLL function

        <DispId(32)> Function SavePDFWithText(ByVal AppName As String, ByVal bSavePdf As Boolean, ByVal iPageCount As Integer) As Boolean 'DocuFilerDLL function
        <DispId(33)> Sub ConvertPDF2DTXT(ByVal AppName As String, ByVal bSavePdf As Boolean, ByVal iPageCount As Integer) 'DocuFilerDLL function

        <DispId(34)> Function CreateThumbnail(ByVal sFilePath As String, ByVal sUserTempFolder As String) As String 'DocuFilerDLL function
        <DispId(35)> Function CustomTemporaryOCRPath(ByVal inFullPath As String) As String 'DocuFilerDLL function

        'new function for adding page when scan mode second
        <DispId(36)> Function AddPage(ByVal sSourceFile As String, ByVal sDestFile As String) As String 'DocuFilerDLL function
        ''' <summary>
        ''' A String array crosses IDispatch as a SAFEARRAY of BSTR, so callers must pass a real
        ''' array rather than a collection.
        ''' </summary>
        <DispId(37)> Function AddPages(ByVal sPages() As String, ByVal sSourceFile As String) As String
        <DispId(38)> Function LibraryVersion() As String
        <DispId(40)> Function LibraryDescription() As String
        <DispId(41)> Function LibraryGUID() As String

        'new function added 20100223
        <DispId(60)> Function SaveAndConvertTiffToPDF(ByVal sSourceFolder As String, ByVal sDestFolder As String, ByVal aFilenames() As String) As Object
        <DispId(61)> Function GetPDFNumberOfPage(ByVal sFilename As String, ByVal sSourceFolder As String) As Integer
        <DispId(62)> Function SplitAndSave(ByVal sSourceFolder As String, ByVal sDestFolder As String, ByVal sFilename As String, ByVal sExt As String, Optional ByVal inPageNumber As Integer = 0) As String
        ''' <summary>
        ''' Bitmap is a managed class, so a COM caller receives an object wrapper rather than a raw
        ''' bitmap handle; iPage is 0 when omitted.
        ''' </summary>
        <DispId(63)> Function GetImageHandle(ByVal sSourceFolder As String, ByVal sFilename As String, ByVal ImgX As Integer, ByVal ImgY As Integer, Optional ByVal iPage As Integer = 0) As System.Drawing.Bitmap
        <DispId(64)> Function GetImageThumbnail(ByVal sSourceFolder As String, ByVal sFilename As String) As System.Drawing.Bitmap
        <DispId(66)> Function PutImageArea(ByVal PageNumber As Integer, ByVal sSourceFolder As String, ByVal sFilename As String, ByVal sSourceFilename As String, ByVal sSignFolder As String, ByVal oInImage As System.Drawing.Bitmap) As String

        <DispId(67)> Function SaveAllImage(ByVal sDestinationFolder As String, ByVal sDestinationFilename As String, Optional ByVal sSignFolder As String = "") As String

        ''' <summary>
        ''' By default inPageNumber is 0 and inIsJalvoNix is False.
        ''' </summary>
        <DispId(68)> Function ExtractAndSave(ByVal sSourceFolder As String, ByVal sDestFolder As String, ByVal sFilename As String, ByVal sExt As String, Optional ByVal inPageNumber As Integer = 0, Optional ByVal inIsJalvoNix As Boolean = False) As String

        <DispId(69)> Function DecodePDF(ByVal inFilename As String) As String

        <DispId(70)> Function IsPdfSecured(ByVal inFilename As String) As Boolean
        <DispId(71)> Function GetImageObject(ByVal sSourceFolder As String, ByVal sFilename As String, Optional ByVal iPage As Integer = 0) As System.Drawing.Bitmap

        ''' <summary>
        ''' Defaults pick ENCRYPTLEVEL.HIGH (128) and ENCRYPTPERMISSION.NOALL (0); permission
        ''' members are powers of two, so print plus copy is passed as 4 Or 16 = 20, a valid value
        ''' with no member name of its own.
        ''' </summary>
        <DispId(72)> Function SecurePDFDocument(ByVal sSourceFile As String, Optional ByVal sDestinationFile As String = "", Optional ByVal sOwnerPassword As String = "", Optional ByVal sUserPassword As String = "", Optional ByVal iEncrytLevel As ENCRYPTLEVEL = ENCRYPTLEVEL.HIGH, Optional ByVal iPermission As ENCRYPTPERMISSION = ENCRYPTPERMISSION.NOALL) As String
        ''' <summary>
        ''' Uses the same password, level and permission defaults as SecurePDFDocument, with
        ''' bDeleteMergedFile defaulting to False independently of bSecureDocument.
        ''' </summary>
        <DispId(73)> Function MergeDocument(ByVal sSourceDocument As String, ByVal sDocumentToBeMerge As String, ByVal bSecureDocument As Boolean, Optional ByVal sOwnerPassword As String = "", Optional ByVal sUserPassword As String = "", Optional ByVal iEncrytLevel As ENCRYPTLEVEL = ENCRYPTLEVEL.HIGH, Optional ByVal iPermission As ENCRYPTPERMISSION = ENCRYPTPERMISSION.NOALL, Optional ByVal bDeleteMergedFile As Boolean = False) As String

        <DispId(80)> Function IsPdfLayered(ByVal inFilename As String) As Boolean
        ''' <summary>
        ''' DispId 100 stands apart from the other numbers; keep it unchanged so callers invoking it
        ''' by number keep working.
        ''' </summary>
        <DispId(100)> Sub ExitCSDK()
    End Interface

End Namespace
