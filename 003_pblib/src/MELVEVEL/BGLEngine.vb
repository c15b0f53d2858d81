' Declares an IDispatch COM interface whose members are named for database connection, client
' selection and document upload. Several queries return text through a ByRef String paired with a
' buffer length the caller supplies. Most members return an Integer, and the two initialisation
' calls take the same arguments.
Imports System.Runtime.InteropServices

'25 Apr 2010
Namespace MELVEVEL

    ''' <summary>
    ''' The GUID fixes the interface identity for registered COM clients, and DispIds 1 to 12 are
    ''' the numbers late-bound callers bind to.
    ''' </summary>
    <Guid("F0529DC1-9DA1-4f2f-8732-8BBF22ECAFC3")> _
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface BGLEngine
        <DispId(1)> Sub InitialisedTest(ByVal TraceNo As String, ByVal sServer As String, ByVal sFieldName As String, Optional ByVal bDebug As Boolean = False)
        <DispId(2)> Sub Dispose()
        <DispId(3)> Function OpenDatabase(ByVal sServerIp As String) As Integer
        <DispId(4)> Function CloseDatabase() As Integer
        <DispId(5)> Function UploadDocument(ByVal lpDpcumentType As String, ByVal lpDocumentName As String, ByVal lpDescription As String, _
                            ByVal sFilename As String, ByVal iFileOption As Integer) As Integer
        ''' <summary>
        ''' iBufferLength tells the implementation how much sBuffer may hold; text returns in
        ''' sBuffer, separate from the Integer result.
        ''' </summary>
        <DispId(6)> Function GetClientStoragePath(ByVal iBufferLength As Integer, ByRef sBuffer As String) As Integer
        <DispId(7)> Function GetFieldData(ByVal sFieldName As String, ByVal iBufferLength As Integer, ByRef sBuffer As String) As Integer
        <DispId(8)> Function SelectClientByTraceNo(ByVal sTraceNo As String) As Integer
        <DispId(9)> Function GetClientListByProduct(ByVal sProduct As String, ByVal iBufferLength As Integer, ByRef sbuffer As String) As Integer
        <DispId(10)> Function SelectClientByClientCode(ByVal sProduct As String, ByVal sClientCode As String) As Integer
        ''' <summary>
        ''' Takes an Integer state, unlike the Boolean bDebug flag of InitialisedTest and
        ''' InitUpload.
        ''' </summary>
        <DispId(11)> Sub SetDebug(ByVal iState As Integer)
        ''' <summary>
        ''' Takes the same four arguments as InitialisedTest, with bDebug again defaulting to False,
        ''' but returns an Integer.
        ''' </summary>
        <DispId(12)> Function InitUpload(ByVal TraceNo As String, ByVal sServer As String, ByVal sFieldName As String, Optional ByVal bDebug As Boolean = False) As Integer
    End Interface

End Namespace
