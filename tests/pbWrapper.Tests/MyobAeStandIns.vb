' Puts the MYOB AE stand-ins in place for the import and validation tests, as stubs/MYOBAE/setup.sh does
' for a run: the Document Manager folder under ProgramFiles with the stand-in assemblies, the deploy folder
' with lookup.xml naming VPMSER at the SQL Server stand-in (started by the test script; port SQLSERVER_PORT
' or 14330), the registry values, the PBFiles and file store folders and the demo practice's rows.
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports pbWrapper.BPSWRAPPER

Public Class MyobAeStandIns
    Implements IDisposable

    Public Const Product As String = "Tests"
    Public ReadOnly Root, PbFiles, Store, Backup As String
    Public Logs As String
    Private ReadOnly _sConnection As String
    Private Const Central As String = "HKEY_LOCAL_MACHINE\SOFTWARE\MYOB\Central"
    Private ReadOnly _oDeployFolder As Object = Registry.GetValue(Central, "DeployFolder", Nothing)

    Public Sub New()
        Dim oDir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(oDir.FullName, "Solution.slnx"))
            oDir = oDir.Parent
        Loop
        Dim sStubs As String = Path.Combine(oDir.FullName, "stubs")
        Root = Path.Combine(Path.GetTempPath(), "pbw-myobae-" & Guid.NewGuid().ToString("N"))
        PbFiles = Directory.CreateDirectory(Path.Combine(Root, "pbfiles")).FullName
        Store = Directory.CreateDirectory(Path.Combine(Root, "filestore")).FullName
        Backup = Directory.CreateDirectory(Path.Combine(Root, "backup")).FullName
        Dim sDeploy As String = Directory.CreateDirectory(Path.Combine(Root, "deploy")).FullName
        Environment.SetEnvironmentVariable("ProgramFiles", Path.Combine(Root, "ProgramFiles"))
        Dim sDM As String = Directory.CreateDirectory(Path.Combine(Root, "ProgramFiles/MYOB/Knowledge Management/Document Manager")).FullName
        For Each sName As String In {"MYOB.KM.Core", "MYOB.KM.FileStore"}
            File.Copy(Path.Combine(sStubs, "MYOBAE", sName, "bin/Debug", sName & ".dll"), Path.Combine(sDM, sName & ".dll"))
        Next
        Environment.SetEnvironmentVariable("PATH", Path.Combine(sStubs, "notepad") & ":" & Environment.GetEnvironmentVariable("PATH"))
        Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELLERA/ATOJalvoNix"))

        _sConnection = "data source=127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "14330") &
                       ";database=VPMSER;user id=vpmser;password=vpmser"
        File.WriteAllText(Path.Combine(sDeploy, "lookup.xml"), "<Params><ConnectionString String_Value=""" & _sConnection & """>VPMSER</ConnectionString></Params>")
        Registry.SetValue(Central, "DeployFolder", sDeploy)
        Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\ELLERA\JalvoNix\" & Product & "\nik", "PBFilesFolder", PbFiles)

        Dim sDemo As String = String.Join(vbLf, File.ReadAllLines(Path.Combine(sStubs, "MYOBAE/demo.sql")).Where(Function(s) Not s.StartsWith("--")))
        For Each sSql As String In sDemo.Replace("@FILESTORE@", Store).Split(";"c).Where(Function(s) s.Trim <> "")
            Exec(sSql)
        Next
    End Sub

    ' pbWrapper keeps its state in a module, made for one call per host process: each test starts
    ' from an empty PBFiles folder, a new log folder and no author or collected files left over.
    Public Function NewComClass() As ComInterface
        For Each sFile As String In Directory.GetFiles(PbFiles)
            File.Delete(sFile)
        Next
        Dim oModule As Type = GetType(ComClass).Assembly.GetType("pbWrapper.BPSWRAPPER.ComSharedModule")
        Dim iFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        CType(oModule.GetField("_aPBFilesList", iFlags).GetValue(Nothing), ArrayList).Clear()
        oModule.GetField("_DM_AUTHORID", iFlags).SetValue(Nothing, 0)
        Dim oCom As ComInterface = New ComClass
        Logs = Directory.CreateDirectory(Path.Combine(Root, "logs-" & Guid.NewGuid().ToString("N"))).FullName
        oCom.SetLogFolder(Logs)
        oCom.SetPBFilesBackupFolder(Backup)
        Return oCom
    End Function

    ' A document and its .pb file in the PBFiles folder; sBlank names a field left without a value.
    Public Function WritePb(sName As String, Optional sBlank As String = "", Optional sClient As String = "DEMO01",
                            Optional sExtra As String = "Year\2026") As String
        Dim sDoc As String = Path.Combine(PbFiles, sName)
        File.WriteAllText(sDoc, "content of " & sName)
        Dim aFields(,) As String = {{"Docname", Path.GetFileNameWithoutExtension(sName)}, {"filename", sDoc},
                                    {"Custom1", sClient}, {"Custom2", "Tax"}, {"Custom3", sExtra}}
        File.WriteAllLines(sDoc & ".pb", Enumerable.Range(0, 5).Select(
            Function(i) aFields(i, 0).PadRight(15) & ": " & If(aFields(i, 0) = sBlank, "", aFields(i, 1))))
        Return sDoc
    End Function

    Public Function Scalar(sSql As String, ParamArray aArgs() As Object) As Object
        Using oConnection As New SqlConnection(_sConnection), oCommand As New SqlCommand(sSql, oConnection)
            For i As Integer = 0 To aArgs.Length - 1
                oCommand.Parameters.AddWithValue("@p" & i, aArgs(i))
            Next
            oConnection.Open()
            Return oCommand.ExecuteScalar()
        End Using
    End Function

    Public Sub Exec(sSql As String, ParamArray aArgs() As Object)
        Scalar(sSql, aArgs)
    End Sub

    Public Function LastLog() As String
        Return File.ReadAllText(New DirectoryInfo(Logs).GetFiles().OrderBy(Function(f) f.LastWriteTimeUtc).Last().FullName)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
        If _oDeployFolder IsNot Nothing Then Registry.SetValue(Central, "DeployFolder", _oDeployFolder)
    End Sub
End Class
