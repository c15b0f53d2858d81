' Defines the IDispatch contract that COM clients use to log in, check in files, back them up,
' handle metadata and report errors. Late-bound callers reach each member by its DispId.
Namespace pbInterwovenLib

''' <summary>
''' Clients find this dispinterface by its GUID, so the GUID and every DispId must stay unchanged.
''' </summary>
<System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch),
System.Runtime.InteropServices.Guid("BDD6A473-099F-4E72-9017-8BEFE9E9409B")>
Public Interface InterfaceClass

    ''' <summary>
    ''' When the caller omits the argument, inUsePBFiles defaults to False.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(1)>
    Function Initialised(Optional inUsePBFiles As Boolean = False) As String

    <System.Runtime.InteropServices.DispId(2)>
    Sub Dispose()

    <System.Runtime.InteropServices.DispId(3)>
    Function GetVersion() As String

    <System.Runtime.InteropServices.DispId(5)>
    Function LoginToInterwoven(inServerName As String, inUsername As String, inPassword As String, inDMS As String) As Boolean

    <System.Runtime.InteropServices.DispId(6)>
    Sub LogoutFrominterwoven()

    <System.Runtime.InteropServices.DispId(7)>
    Function GetInterwovenCheckInErrorCode(inErrCode As String) As String

    <System.Runtime.InteropServices.DispId(8)>
    Function GetInternalErrorCode(inErrorCode As String) As String

    ''' <summary>
    ''' Dispatch uses the DispId, not the position in the declaration, so DispId 4 still reaches
    ''' CheckInFiles even though it is declared after DispId 8.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(4)>
    Function CheckInFiles() As Boolean

    <System.Runtime.InteropServices.DispId(9)>
    Function CheckInFile(inFileToBeImportFullPath As String) As String

    <System.Runtime.InteropServices.DispId(10)>
    Function BackupImportedFile(inSourceFileToBackup As String, inDestinationFolderToBackup As String) As Boolean

    ''' <summary>
    ''' Because the array is passed ByRef, the callee can replace it, and the caller then sees the
    ''' new array.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(11)>
    Function ProcessMetaData(ByRef inMetaDataArray As String()) As Boolean

    ''' <summary>
    ''' Displays the interface log
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.DispId(12)>
    Sub DisplayLog()

End Interface

End Namespace
