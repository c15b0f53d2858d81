' The rest of the WorkSite (iManage) API interop declarations that pbInterwovenLib calls, beside
' Imanage10.5.VB.vb: only the members its callers use.
Namespace IManage
''' <summary>
''' Marker base with no members; most of the interfaces below inherit it only so they share one
''' type.
''' </summary>
Public Interface IManObject
End Interface
Public Interface IManStrings
    ''' <summary>
    ''' The only way to fill this list. The session's SearchWorkspaces takes it as the names of the
    ''' databases to search.
    ''' </summary>
    Sub Add(ByVal Value As String)
End Interface
Public Interface IManSession
    Inherits IManObject
    ReadOnly Property Connected() As Boolean
    ReadOnly Property Databases() As IManDatabases
    Sub Login(ByVal UserID As String, ByVal Password As String)
    Sub Logout()
    ''' <summary>
    ''' Searches every database named in Databases. The database's own SearchWorkspaces searches
    ''' only that database, and both take the same two parameter sets.
    ''' </summary>
    Function SearchWorkspaces(ByVal Databases As IManStrings, ByVal ProfileParameters As IManProfileSearchParameters, ByVal WorkspaceParameters As IManWorkspaceSearchParameters) As IManFolders
End Interface
Public Interface IManDatabases
    Inherits IManObject
    ''' <summary>
    ''' Looks up one database of the session by its name.
    ''' </summary>
    Function ItemByName(ByVal Name As String) As IManDatabase
End Interface
Public Interface IManDatabase
    Inherits IManObject
    ReadOnly Property Name() As String
    Function CreateDocument() As IManDocument
    Function GetUser(ByVal UserID As String) As IManUser
    ''' <summary>
    ''' Pattern, Field, SearchType, Enabled and ExactMatch narrow the custom-attribute lookups
    ''' returned. Count on the result tells how many matched.
    ''' </summary>
    Function SearchCustomAttributes(ByVal Pattern As String, ByVal Field As imProfileAttributeID, ByVal SearchType As imSearchAttributeType, ByVal Enabled As imSearchEnabledDisabled, ByVal ExactMatch As Boolean) As IManCustomAttributes
    Function SearchWorkspaces(ByVal ProfileParameters As IManProfileSearchParameters, ByVal WorkspaceParameters As IManWorkspaceSearchParameters) As IManFolders
End Interface
Public Interface IManDocument
    Inherits IManObject
    ReadOnly Property Number() As Integer
    ReadOnly Property Version() As Integer
    Sub SetAttributeByID(ByVal AttribID As imProfileAttributeID, ByVal Value As Object)
    ''' <summary>
    ''' One of two ways to check a file in. This one returns the document and passes the result back
    ''' through ByRef Result typed as Object. CheckInExWithResults returns the typed
    ''' IManCheckinResult instead.
    ''' </summary>
    Function CheckInEx(ByVal Path As String, ByVal Disposition As imCheckinDisposition, ByVal Options As imCheckinOptions, ByVal HistEvent As imHistEvent, ByVal Application As String, ByVal Comment As String, ByVal Location As String, ByRef Result As Object) As IManDocument
    Function CheckInExWithResults(ByVal Path As String, ByVal Disposition As imCheckinDisposition, ByVal Options As imCheckinOptions, ByVal HistEvent As imHistEvent, ByVal Application As String, ByVal Comment As String, ByVal Location As String) As IManCheckinResult
End Interface
Public Interface IManCheckinResult
    Inherits IManObject
    ''' <summary>
    ''' Together these members report one check-in: Succeeded gives the outcome, and ErrorList,
    ''' ErrorMessage and ErrorCode give the reasons for a failure.
    ''' </summary>
    ReadOnly Property Succeeded() As Boolean
    ReadOnly Property ErrorList() As IManProfileErrors
    ReadOnly Property ErrorMessage() As String
    ReadOnly Property ErrorCode() As Integer
End Interface
Public Interface IManContents
    Inherits IManObject
End Interface
Public Interface IManContent
    Inherits IManObject
End Interface
Public Interface IManWorkspace
    Inherits IManFolder
End Interface
Public Interface IManUser
    Inherits IManObject
End Interface
Public Interface IManCustomAttribute
    Inherits IManObject
End Interface
Public Interface IManCustomAttributes
    Inherits IManObject
    ReadOnly Property Count() As Integer
End Interface
''' <summary>
''' Takes one condition per call. Clear empties the set, so the same object can be reused for
''' another search.
''' </summary>
Public Interface IManProfileSearchParameters
    Sub Add(ByVal AttribID As imProfileAttributeID, ByVal Value As String)
    Sub Clear()
End Interface
Public Interface IManWorkspaceSearchParameters
    Sub Add(ByVal AttribID As imFolderAttributeID, ByVal Value As String)
    Sub Clear()
End Interface
Public Interface IManFolderSearchParameters
End Interface
''' <summary>
''' The member has no explicit value, so imFolderName is 0.
''' </summary>
Public Enum imFolderAttributeID
    imFolderName
End Enum
''' <summary>
''' The member has no explicit value, so imHistoryNew is 0.
''' </summary>
Public Enum imHistEvent
    imHistoryNew
End Enum
End Namespace
