' Stands for the WorkSite (iManage) DMS server and its COM library: the ManDMS and ManStrings
' coclasses, IMANEXTLib's ContextItems and ImportCmd, and working implementations of the IManage
' interfaces. All state (accounts, databases, lookups, workspaces with folders, checked-in
' documents) lives in one XML file: %IMANAGE_STUB_DATA%, default
' <CommonApplicationData>/IManageStub/worksite.xml. Checked-in files are copied to documents/<database>/
' beside it. Example:
'   <worksite>
'     <user id="importer" password="secret"/>
'     <database name="ACTIVE" required="Operator,Type,Class">
'       <lookup field="Custom1" id="C001"/>  (enabled="false" disables one)
'       <workspace name="Smith v Jones" Custom1="C001" Custom2="M01" Custom3="X1">
'         <folder name="Letters"><folder name="Incoming"/></folder>
'       </workspace>
'     </database>
'   </worksite>
Namespace IManage

Friend Class Store
    Public ReadOnly FilePath As String = If(Environment.GetEnvironmentVariable("IMANAGE_STUB_DATA"),
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IManageStub", "worksite.xml"))
    Public ReadOnly Xml As XDocument = If(File.Exists(FilePath), XDocument.Load(FilePath), New XDocument(New XElement("worksite")))
    Public Sub Save()
        Xml.Save(FilePath)
    End Sub
    Public Shared Function Field(ByVal id As imProfileAttributeID) As String
        Return id.ToString().Substring("imProfile".Length)
    End Function
    Public Shared Function Same(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public Class ManDMS
    Public ReadOnly Property Sessions As IManSessions = New Sessions()
    Public Function CreateFolderSearchParameters() As IManFolderSearchParameters
        Return New SearchParameters()
    End Function
    Public Function CreateProfileSearchParameters() As IManProfileSearchParameters
        Return New SearchParameters()
    End Function
    Public Function CreateWorkspaceSearchParameters() As IManWorkspaceSearchParameters
        Return New SearchParameters()
    End Function
End Class

Public Class ManStrings
    Implements IManStrings
    Public ReadOnly Items As New List(Of String)
    Public Sub Add(ByVal Value As String) Implements IManStrings.Add
        Items.Add(Value)
    End Sub
End Class

Public Class Sessions
    Implements IManSessions
    ''' <summary>
    ''' ServerName is ignored here, and every session works on the one local XML file, unlike
    ''' WorkSite, where the session connects to the named server.
    ''' </summary>
    Public Function Add(ByVal ServerName As String) As IManSession Implements IManSessions.Add
        Return New Session()
    End Function
End Class

Public Class Session
    Implements IManSession
    Private oStore As Store
    Public ReadOnly Property Connected As Boolean Implements IManSession.Connected
    ''' <summary>
    ''' A wrong user or password only leaves Connected False here, and the error comes later when
    ''' Databases is read. WorkSite's Login raises the error itself.
    ''' </summary>
    Public Sub Login(ByVal UserID As String, ByVal Password As String) Implements IManSession.Login
        oStore = New Store()
        _Connected = oStore.Xml.Root.Elements("user").Any(Function(u) Store.Same(u.@id, UserID) AndAlso u.@password IsNot Nothing AndAlso u.@password = Password)
    End Sub
    Public Sub Logout() Implements IManSession.Logout
        _Connected = False
    End Sub
    Public ReadOnly Property Databases As IManDatabases Implements IManSession.Databases
        Get
            If Not Connected Then Throw New InvalidOperationException("The session is not connected.")
            Return New Databases(oStore)
        End Get
    End Property
    Public Function SearchWorkspaces(ByVal Databases As IManStrings, ByVal ProfileParameters As IManProfileSearchParameters, ByVal WorkspaceParameters As IManWorkspaceSearchParameters) As IManFolders Implements IManSession.SearchWorkspaces
        Dim oFound As New Folders()
        For Each sName In DirectCast(Databases, ManStrings).Items
            Dim oDatabase = Me.Databases.ItemByName(sName)
            If oDatabase IsNot Nothing Then oFound.Items.AddRange(DirectCast(oDatabase.SearchWorkspaces(ProfileParameters, WorkspaceParameters), Folders).Items)
        Next
        Return oFound
    End Function
End Class

Public Class Databases
    Implements IManDatabases
    Private ReadOnly oStore As Store
    Friend Sub New(ByVal inStore As Store)
        oStore = inStore
    End Sub
    Public Function ItemByName(ByVal Name As String) As IManDatabase Implements IManDatabases.ItemByName
        Dim oElement = oStore.Xml.Root.Elements("database").FirstOrDefault(Function(d) Store.Same(d.@name, Name))
        Return If(oElement Is Nothing, Nothing, New Database(oStore, oElement))
    End Function
End Class

Public Class Database
    Implements IManDatabase
    Friend ReadOnly oStore As Store
    Friend ReadOnly Element As XElement
    Friend Sub New(ByVal inStore As Store, ByVal inElement As XElement)
        oStore = inStore
        Element = inElement
    End Sub
    Public ReadOnly Property Name As String Implements IManDatabase.Name
        Get
            Return Element.@name
        End Get
    End Property
    Public Function CreateDocument() As IManDocument Implements IManDatabase.CreateDocument
        Return New Document(Me)
    End Function
    Public Function GetUser(ByVal UserID As String) As IManUser Implements IManDatabase.GetUser
        Return If(oStore.Xml.Root.Elements("user").Any(Function(u) Store.Same(u.@id, UserID)), New User(), Nothing)
    End Function
    Public Function SearchCustomAttributes(ByVal Pattern As String, ByVal Field As imProfileAttributeID, ByVal SearchType As imSearchAttributeType, ByVal Enabled As imSearchEnabledDisabled, ByVal ExactMatch As Boolean) As IManCustomAttributes Implements IManDatabase.SearchCustomAttributes
        Return New CustomAttributes With {.Items = Element.Elements("lookup").Where(Function(l) Store.Same(l.@field, Store.Field(Field)) _
            AndAlso If(ExactMatch, Store.Same(l.@id, Pattern), l.@id.StartsWith(Pattern, StringComparison.OrdinalIgnoreCase)) _
            AndAlso (Enabled = imSearchEnabledDisabled.imSearchEnabledOrDisabled OrElse (l.@enabled <> "false") = (Enabled = imSearchEnabledDisabled.imSearchEnabledOnly))).ToList()}
    End Function
    Public Function SearchWorkspaces(ByVal ProfileParameters As IManProfileSearchParameters, ByVal WorkspaceParameters As IManWorkspaceSearchParameters) As IManFolders Implements IManDatabase.SearchWorkspaces
        Dim aConditions = DirectCast(ProfileParameters, SearchParameters).Items.Concat(DirectCast(WorkspaceParameters, SearchParameters).Items)
        Dim oFound As New Folders()
        For Each oWorkspace In Element.Elements("workspace").Where(Function(w) aConditions.All(Function(c) SearchParameters.Matches(w, c.Key, c.Value)))
            oFound.Items.Add(New Folder(Me, oWorkspace))
        Next
        Return oFound
    End Function
End Class

' Profile, workspace and folder search parameters: (field, value) pairs that must all match.
Public Class SearchParameters
    Implements IManProfileSearchParameters, IManWorkspaceSearchParameters, IManFolderSearchParameters
    Public ReadOnly Items As New List(Of KeyValuePair(Of String, String))
    Public Sub AddProfile(ByVal AttribID As imProfileAttributeID, ByVal Value As String) Implements IManProfileSearchParameters.Add
        Items.Add(New KeyValuePair(Of String, String)(Store.Field(AttribID), Value))
    End Sub
    Public Sub AddFolder(ByVal AttribID As imFolderAttributeID, ByVal Value As String) Implements IManWorkspaceSearchParameters.Add
        Items.Add(New KeyValuePair(Of String, String)("FolderName", Value))
    End Sub
    Public Sub Clear() Implements IManProfileSearchParameters.Clear, IManWorkspaceSearchParameters.Clear
        Items.Clear()
    End Sub
    ' A quoted name is one exact phrase; an unquoted one matches a name holding all of its words.
    Public Shared Function Matches(ByVal inWorkspace As XElement, ByVal inField As String, ByVal inValue As String) As Boolean
        If inField <> "FolderName" Then Return Store.Same(CStr(inWorkspace.Attribute(inField)), inValue)
        If inValue.Length > 1 AndAlso inValue.StartsWith("""") AndAlso inValue.EndsWith("""") Then Return Store.Same(inWorkspace.@name, inValue.Trim(""""c))
        Dim aWords = inWorkspace.@name.ToLowerInvariant().Split(" "c)
        Return inValue.ToLowerInvariant().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).All(Function(w) aWords.Contains(w))
    End Function
End Class

Public Class Folders
    Implements IManFolders
    Public ReadOnly Items As New List(Of IManFolder)
    Public ReadOnly Property Count As Integer Implements IManFolders.Count
        Get
            Return Items.Count
        End Get
    End Property
    Public ReadOnly Property Empty As Boolean Implements IManFolders.Empty
        Get
            Return Items.Count = 0
        End Get
    End Property
    Public Function ItemByIndex(ByVal Index As Integer) As IManFolder Implements IManFolders.ItemByIndex
        Return Items(Index - 1)
    End Function
End Class

' A workspace or a document folder; its contents take references to checked-in documents.
Public Class Folder
    Implements IManWorkspace, IManDocumentFolder, IManDocuments
    Private ReadOnly oDatabase As Database
    Private ReadOnly Element As XElement
    Public Sub New(ByVal inDatabase As Database, ByVal inElement As XElement)
        oDatabase = inDatabase
        Element = inElement
    End Sub
    Public Property Name As String Implements IManFolder.Name, IManDocumentFolder.Name
        Get
            Return Element.@name
        End Get
        Set(ByVal value As String)
            Element.@name = value
            oDatabase.oStore.Save()
        End Set
    End Property
    Public ReadOnly Property SubFolders As IManFolders Implements IManFolder.SubFolders
        Get
            ' A folder without subfolders has no collection (Nothing), as the callers expect.
            If Not Element.Elements("folder").Any() Then Return Nothing
            Dim oFolders As New Folders()
            oFolders.Items.AddRange(Element.Elements("folder").Select(Function(f) New Folder(oDatabase, f)))
            Return oFolders
        End Get
    End Property
    Public ReadOnly Property Contents As IManContents Implements IManDocumentFolder.Contents
        Get
            Return Me
        End Get
    End Property
    Public Function AddDocumentReference(ByVal Target As IManDocument) As IManContent Implements IManDocuments.AddDocumentReference
        If Target.Number = 0 Then Throw New InvalidOperationException("The document is not checked in.")
        Element.Add(New XElement("ref", New XAttribute("number", Target.Number)))
        oDatabase.oStore.Save()
        Return DirectCast(Target, IManContent)
    End Function
End Class

Public Class Document
    Implements IManDocument, IManContent
    Private ReadOnly oDatabase As Database
    Private ReadOnly oAttributes As New Dictionary(Of String, String)
    Public Sub New(ByVal inDatabase As Database)
        oDatabase = inDatabase
    End Sub
    Public ReadOnly Property Number As Integer Implements IManDocument.Number
    Public ReadOnly Property Version As Integer Implements IManDocument.Version
    Public Sub SetAttributeByID(ByVal AttribID As imProfileAttributeID, ByVal Value As Object) Implements IManDocument.SetAttributeByID
        oAttributes(Store.Field(AttribID)) = CStr(Value)
    End Sub
    Public Function CheckInExWithResults(ByVal Path As String, ByVal Disposition As imCheckinDisposition, ByVal Options As imCheckinOptions, ByVal HistEvent As imHistEvent, ByVal Application As String, ByVal Comment As String, ByVal Location As String) As IManCheckinResult Implements IManDocument.CheckInExWithResults
        Dim oResult As New CheckinResult()
        For Each sField In If(oDatabase.Element.@required, "Operator,Type,Class").Split(","c).Where(Function(f) f <> "" AndAlso Not oAttributes.ContainsKey(f))
            oResult.Errors.Add(New ProfileError([Enum].Parse(GetType(imProfileAttributeID), "imProfile" & sField), imProfileErrorCode.imErrorFieldRequired, sField & " is required."))
        Next
        If oResult.Errors.Count > 0 Then
            oResult.ErrorCode = 1
            oResult.ErrorMessage = "The document profile has errors."
            Return oResult
        End If
        Dim oDocuments = oDatabase.Element.Elements("document")
        _Number = If(oDocuments.Any(), oDocuments.Max(Function(d) CInt(d.@number)), 0) + 1
        _Version = 1
        Dim sStored = IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(oDatabase.oStore.FilePath)), "documents", oDatabase.Name, Number & IO.Path.GetExtension(Path))
        Directory.CreateDirectory(IO.Path.GetDirectoryName(sStored))
        File.Copy(Path, sStored, True)
        oDatabase.Element.Add(New XElement("document", New XAttribute("number", Number), New XAttribute("version", Version), New XAttribute("file", sStored),
            New XAttribute("Comment", Comment), oAttributes.Select(Function(a) New XAttribute(a.Key, a.Value))))
        oDatabase.oStore.Save()
        oResult.Succeeded = True
        Return oResult
    End Function
    Public Function CheckInEx(ByVal Path As String, ByVal Disposition As imCheckinDisposition, ByVal Options As imCheckinOptions, ByVal HistEvent As imHistEvent, ByVal Application As String, ByVal Comment As String, ByVal Location As String, ByRef Result As Object) As IManDocument Implements IManDocument.CheckInEx
        Result = CheckInExWithResults(Path, Disposition, Options, HistEvent, Application, Comment, Location)
        Return If(Result.Succeeded, Me, Nothing)
    End Function
End Class

Public Class CheckinResult
    Implements IManCheckinResult
    Public ReadOnly Errors As New ProfileErrors()
    Public Property Succeeded As Boolean Implements IManCheckinResult.Succeeded
    Public Property ErrorMessage As String = "" Implements IManCheckinResult.ErrorMessage
    Public Property ErrorCode As Integer Implements IManCheckinResult.ErrorCode
    Public ReadOnly Property ErrorList As IManProfileErrors Implements IManCheckinResult.ErrorList
        Get
            Return Errors
        End Get
    End Property
End Class

Public Class ProfileErrors
    Inherits List(Of IManProfileError)
    Implements IManProfileErrors
    Public Shadows Function GetEnumerator() As Collections.IEnumerator Implements IManProfileErrors.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function
End Class

Public Class ProfileError
    Implements IManProfileError
    Public Sub New(ByVal inAttribID As imProfileAttributeID, ByVal inErrorCode As imProfileErrorCode, ByVal inDescription As String)
        AttribID = inAttribID
        ErrorCode = inErrorCode
        Description = inDescription
    End Sub
    Public ReadOnly Property AttribID As imProfileAttributeID Implements IManProfileError.AttribID
    Public ReadOnly Property ErrorCode As imProfileErrorCode Implements IManProfileError.ErrorCode
    Public ReadOnly Property Description As String Implements IManProfileError.Description
End Class

Public Class CustomAttributes
    Implements IManCustomAttributes
    Public Items As List(Of XElement)
    Public ReadOnly Property Count As Integer Implements IManCustomAttributes.Count
        Get
            Return Items.Count
        End Get
    End Property
End Class

Public Class User
    Implements IManUser
End Class

End Namespace

Namespace IMANEXTLib
' The import command of WorkSite's extension library and its context; declared by the caller, never called.
Public Class ContextItems
End Class
Public Class ImportCmd
End Class
End Namespace
