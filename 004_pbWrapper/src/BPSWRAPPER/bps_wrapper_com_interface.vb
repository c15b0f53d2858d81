' Defines the enums and the IDispatch COM interface that COM clients, such as scripts, call to
' drive the wrapper. Late-bound callers reach each member by its DispId number, so the DispId
' values, the interface GUID and the numeric enum values together form the outward contract.
' Renumbering any of them breaks existing callers without any compile error. Optional parameters
' take their declared defaults whenever a caller leaves them out.
Imports System.Runtime.InteropServices


Namespace BPSWRAPPER

    ''' <summary>
    ''' Values start at 1, so a zero value of this type matches no named status.
    ''' </summary>
    Public Enum DOCUMENTSTATUS
        INPROGRESS = 1
        COMPLETE = 2
        AWAITINGAPPROVAL = 3
        REWORK = 4
        APPROVED = 5
    End Enum

    ''' <summary>
    ''' Declared Friend, so code outside this assembly, including COM clients, cannot see it.
    ''' </summary>
    Friend Enum HKEY
        HKLM = 1
        HKCU = 2
    End Enum

    Public Enum IMPORTSOURCE
        INBOUND = 0
        OUTBOUND = 1
    End Enum

    <Guid("797A441C-B020-4ff6-8DD3-7A7073FA638C")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ComInterface

        <DispId(1)> Function OpenSesame(inUser As String, inPwd As String, inProductName As String, Optional inDocumentStatus As DOCUMENTSTATUS = DOCUMENTSTATUS.COMPLETE, Optional inNumberOfTry As Integer = 1, Optional inSource As IMPORTSOURCE = IMPORTSOURCE.INBOUND) As Integer
        <DispId(2)> Sub Dispose()
        <DispId(3)> Sub SetPBFilesBackupFolder(inPath As String)
        <DispId(4)> Sub SetLogFolder(inPath As String)
        <DispId(5)> Function RunDMValidation(inPathToValidate As String, inBackuppath As String, inRootPath As String) As Boolean
        <DispId(6)> Function GetNumberOfValidatedFiles() As Integer
        <DispId(7)> Function GetNumberOfFailedValidatedFiles() As Integer
        <DispId(8)> Function AssemblyVersion() As String
        <DispId(9)> Function InitializedSPLogin(inSiteId As String, inUname As String, inPass As String) As String
        <DispId(10)> Function CloudMeWithChesee(inDocumentPath As String, inDocumentDestinationPath As String, inFiletoRoot As Boolean, inSuppressFolderCreations As Boolean) As String
        <DispId(11)> Function GetSPErrorMessage(InErrId As String) As String
        <DispId(12)> Function CloudMeWithALot(inPBFilesPath As String, Optional inDocumentStatus As DOCUMENTSTATUS = DOCUMENTSTATUS.COMPLETE, Optional inNumberOfTry As Integer = 1, Optional inSource As IMPORTSOURCE = IMPORTSOURCE.INBOUND) As String
    End Interface
End Namespace
