' Declares managed views of native COM interfaces and enumerations for folders, document
' collections, profile errors and sessions, so .NET code can call the document-management library.
' Each interface is marked IUnknown-based and names its parent interface: folders expose
' sub-folder collections and contents, a session collection creates sessions from a server name,
' and profile-error collections are walked to read attribute, code and description. The
' enumerations supply the numeric codes those members return or take. Option Strict Off allows
' late binding and implicit narrowing throughout the file.
Option Strict Off
Option Explicit On

Namespace IManage
''' <summary>
''' The GUID, not the name, identifies the native interface. IUnknown-based interfaces are called
''' through vtable slots taken from declaration order, so reordering or inserting members here or in
''' the interfaces below changes which native method is called. Name is redeclared with Shadows
''' under the same DispId as IManFolder.Name, hiding the inherited property.
''' </summary>
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("E0A72865-9E79-4AA1-9574-25C6DED1DDC6"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> Public Interface IManDocumentFolder
    Inherits IManFolder

    ' PROPERTY GET DispIDs
    <System.Runtime.InteropServices.DispId(1610743809)> ReadOnly Property Contents() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> IManContents

    ' PROPERTY GET/LET DispIDs
    <System.Runtime.InteropServices.DispId(1610743819)> Shadows Property Name() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> String
End Interface
''' <summary>
''' Document collections reuse the IManContents contract and add a way to place a reference to an
''' existing document.
''' </summary>
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("152F2873-35D3-483B-BF4C-80A5E8AECCEA"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> Public Interface IManDocuments
    Inherits IManContents

    ''' <summary>
    ''' The target document is marshalled in only, and the entry created for it comes back as an
    ''' IManContent wrapper rather than as an IManDocument.
    ''' </summary>
    Function AddDocumentReference(<System.Runtime.InteropServices.[In](), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> ByVal Target As IManDocument) As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> IManContent
End Interface
''' <summary>
''' SubFolders returns IManFolders, whose ItemByIndex returns IManFolder again, so a folder tree is
''' walked by alternating these two interfaces.
''' </summary>
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("18C74385-6359-4E47-9F12-A79454122EF3"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> Public Interface IManFolder
    Inherits IManObject
    ' PROPERTY GET/LET DispIDs
    <System.Runtime.InteropServices.DispId(1610743819)> Property Name() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> String

    ' PROPERTY GET DispIDs
    <System.Runtime.InteropServices.DispId(1610743827)> ReadOnly Property SubFolders() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> IManFolders
End Interface
''' <summary>
''' Callers read Count or Empty before indexing with ItemByIndex; the index base is set by the
''' native side.
''' </summary>
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown), System.Runtime.InteropServices.Guid("199A4B65-9600-49B8-BECB-29AD3CF56F37")> Public Interface IManFolders
    Inherits IManObject
    ' PROPERTY GET DispIDs
    <System.Runtime.InteropServices.DispId(1610743809)> ReadOnly Property Count() As Integer
    <System.Runtime.InteropServices.DispId(1610743810)> ReadOnly Property Empty() As Boolean

    ' METHOD DispIDs
    Function ItemByIndex(<System.Runtime.InteropServices.[In]()> ByVal Index As Integer) As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> IManFolder
End Interface
''' <summary>
''' Each error pairs the attribute that failed (imProfileAttributeID) with a reason
''' (imProfileErrorCode) and text.
''' </summary>
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("CF92316D-5670-4934-9067-767C91214F1A"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> Public Interface IManProfileError
    Inherits IManObject
    ' PROPERTY GET DispIDs
    <System.Runtime.InteropServices.DispId(1610743808)> ReadOnly Property AttribID() As IManage.imProfileAttributeID

    ''' <summary>
    ''' imProfileErrorCode starts at 1, so a returned 0 matches no named member.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(1610743809)> ReadOnly Property ErrorCode() As IManage.imProfileErrorCode

    <System.Runtime.InteropServices.DispId(1610743810)> ReadOnly Property Description() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> String
End Interface
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("2E993315-0F07-45DE-A04F-A01A518197FE"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> Public Interface IManProfileErrors
    Inherits IManObject

    ''' <summary>
    ''' The custom marshaler wraps the native enumerator as an IEnumerator, so For Each works over
    ''' the collection; items arrive typed as Object.
    ''' </summary>
    Function GetEnumerator() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator
End Interface
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("28E58F1A-5936-4178-BA30-FD85571AA739"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> Public Interface IManSessions
    Inherits IManObject

    ''' <summary>
    ''' The server name is passed as a BSTR, and the new session is returned as an interface
    ''' pointer.
    ''' </summary>
    Function Add(<System.Runtime.InteropServices.[In](), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal ServerName As String) As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> IManSession
End Interface
''' <summary>
''' Members take implicit values 0 to 4 in declaration order, from imCheckinNewVersion = 0 to
''' imCheckinReplaceProfileOnly = 4.
''' </summary>
Public Enum imCheckinDisposition
    imCheckinNewVersion
    imCheckinNewDocument
    imCheckinReplaceOriginal
    imCheckinReplaceDocumentOnly
    imCheckinReplaceProfileOnly
End Enum
''' <summary>
''' imDontKeepCheckedOut is 0 and imKeepCheckedOut is 1, so an unset value means not keeping the
''' document checked out.
''' </summary>
Public Enum imCheckinOptions
    imDontKeepCheckedOut
    imKeepCheckedOut
End Enum
''' <summary>
''' Values run implicitly from imProfileDatabase = 0 to imProfileCustom30 = 54; inserting or
''' removing a member shifts every later implicit value.
''' </summary>
Public Enum imProfileAttributeID
    imProfileDatabase
    imProfileDocNum
    imProfileVersion
    imProfileDescription
    imProfileName
    imProfileAuthor
    imProfileOperator
    imProfileType
    imProfileClass
    imProfileSubClass
    imProfileEditDate
    imProfileCreateDate
    imProfileRetainDays
    imProfileSize
    imProfileIndexable
    imProfileIsRelated
    imProfileLocation
    imProfileDefaultSecurity
    imProfileLastUser
    imProfileInUseBy
    imProfileNetNode
    imProfileInUse
    imProfileCheckedOut
    imProfileArchived
    imProfileComment
    imProfileCustom1
    imProfileCustom2
    imProfileCustom3
    imProfileCustom4
    imProfileCustom5
    imProfileCustom6
    imProfileCustom7
    imProfileCustom8
    imProfileCustom9
    imProfileCustom10
    imProfileCustom11
    imProfileCustom12
    imProfileCustom13
    imProfileCustom14
    imProfileCustom15
    imProfileCustom16
    imProfileCustom17
    imProfileCustom18
    imProfileCustom19
    imProfileCustom20
    imProfileCustom21
    imProfileCustom22
    imProfileCustom23
    imProfileCustom24
    imProfileCustom25
    imProfileCustom26
    imProfileCustom27
    imProfileCustom28
    imProfileCustom29
    imProfileCustom30
    ''' <summary>
    ''' The explicit 60 leaves 55 to 59 unused. imProfileCustom12Description is 71, so
    ''' imProfileCustom29Description, which follows it directly, is 72, and counting continues to
    ''' imProfileEditProfileTime at 85.
    ''' </summary>
    imProfileCustom1Description = 60
    imProfileCustom2Description
    imProfileCustom3Description
    imProfileCustom4Description
    imProfileCustom5Description
    imProfileCustom6Description
    imProfileCustom7Description
    imProfileCustom8Description
    imProfileCustom9Description
    imProfileCustom10Description
    imProfileCustom11Description
    imProfileCustom12Description
    imProfileCustom29Description
    imProfileCustom30Description
    imProfileAuthorDescription
    imProfileOperatorDescription
    imProfileTypeDescription
    imProfileClassDescription
    imProfileSubClassDescription
    imProfileLastUserDescription
    imProfileInUseByDescription
    imProfileEditTime
    imProfileExtension
    imProfileFullText
    imProfileSubType
    imProfileEditProfileTime
    ''' <summary>
    ''' Set explicitly to 89, leaving 86 to 88 unused.
    ''' </summary>
    imProfileContainerID = 89
    ''' <summary>
    ''' Set explicitly to 96; the members after it continue implicitly up to imProfileRestorable =
    ''' 117.
    ''' </summary>
    imProfileCustom31 = 96
    imProfileMarkedForArchive
    imProfileEchoEnabled
    imProfileAccessTime
    imProfileMessageUniqueID
    imProfileIsExternal
    imProfileHasAttachment
    imProfileExternalAsNormal
    imProfileProjectItemSID
    imProfileProjectItemParentSID
    imProfileCheckoutPath
    imProfileCheckoutDueDate
    imProfileCheckoutComments
    imProfileCheckoutWhen
    imProfileQuickRetrieve
    imProfileFrozen
    imProfileDeclareDate
    imProfileFileCreateDate
    imProfileFileModifyDate
    imProfileSystemCreateDate
    imProfileSystemModifyDate
    imProfileRestorable
End Enum
''' <summary>
''' Codes run from 1 to 4, with imFieldErrorRelation = 4.
''' </summary>
Public Enum imProfileErrorCode
    imErrorFieldRequired = 1
    imErrorFieldDisabled
    imErrorItemInvalid
    imFieldErrorRelation
End Enum
''' <summary>
''' Starts at 1, giving imSearchID = 1 through imSearchExactMatch = 4.
''' </summary>
Public Enum imSearchAttributeType
    imSearchID = 1
    imSearchFullName
    imSearchBoth
    imSearchExactMatch
End Enum
''' <summary>
''' All values are explicit, so member order does not matter. The two filters use separate bits
''' (1024 and 2048), and 0 applies neither filter.
''' </summary>
Public Enum imSearchEnabledDisabled
    imSearchEnabledOnly = 1024
    imSearchDisabledOnly = 2048
    imSearchEnabledOrDisabled = 0
End Enum
End Namespace
