' Starts the stand-ins of the SharePoint jobs: the sign-in server on the port pbWrapper's settings name,
' for one account, and a fresh folder standing for the sites with the demo site's Documents library.
Public Class SharePointStandIns
    Implements IDisposable

    Public Const Site As String = "http://127.0.0.1:47080/sites/demo"
    Public Const User As String = "user@demo.example"
    Public Const Password As String = "Passw0rd"
    Public ReadOnly Library As String
    Private ReadOnly _oServer As SignIn.SignInServer
    Private ReadOnly _sRoot As String

    Public Sub New()
        Dim sRoot As String = Path.Combine(Path.GetTempPath(), "pbw-sites-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("SHAREPOINT_SITES", sRoot)
        _sRoot = sRoot
        Library = Directory.CreateDirectory(Path.Combine(sRoot, "sites/demo/Documents")).FullName
        ' The log is shown with notepad.exe; its stand-in lies in stubs/notepad.
        Dim oDir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(oDir.FullName, "stubs/notepad"))
            oDir = oDir.Parent
        Loop
        Environment.SetEnvironmentVariable("PATH", Path.Combine(oDir.FullName, "stubs/notepad") & ":" & Environment.GetEnvironmentVariable("PATH"))
        _oServer = New SignIn.SignInServer(47080, User, Password)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _oServer.Dispose()
        Directory.Delete(_sRoot, True)
    End Sub
End Class
