' Uses the engine contracts of pblib the way a caller does: an engine behind the
' MELRILIXEngine interface, and the PDF security options of PBEngine.
Class ConsoleEngine
    Implements MELRILIXEngine

    Public Sub Initialised() Implements MELRILIXEngine.Initialised
        Console.WriteLine("engine initialised")
    End Sub

    Public Sub Dispose() Implements MELRILIXEngine.Dispose
        Console.WriteLine("engine disposed")
    End Sub
End Class

Module Program
    Sub Main()
        Dim engine As MELRILIXEngine = New ConsoleEngine()
        engine.Initialised()
        engine.Dispose()

        ' The options a caller passes to PBEngine.SecurePDFDocument / MergeDocument.
        Dim permission As ENCRYPTPERMISSION = ENCRYPTPERMISSION.ALLOWPRINT Or ENCRYPTPERMISSION.ALLOWCOPY
        Console.WriteLine("level {0} ({1} bit), permission {2}", ENCRYPTLEVEL.HIGH, CInt(ENCRYPTLEVEL.HIGH), CInt(permission))
        Console.WriteLine("unset file type means {0}", CType(0, FILEEXT))

        ' A late-bound client binds to PBEngine through its Guid and DispIds.
        Console.WriteLine("PBEngine {0}, {1} members", GetType(PBEngine).GUID, GetType(PBEngine).GetMethods().Length)
    End Sub
End Module
