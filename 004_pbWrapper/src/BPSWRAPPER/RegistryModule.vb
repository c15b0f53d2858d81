Imports Microsoft.Win32

Namespace BPSWRAPPER
    ''' <summary>
    ''' Reads the values that the installers leave in the registry, HKLM for the machine and HKCU
    ''' for the user. A key path may end in a backslash.
    ''' </summary>
    Friend Module RegistryModule

        Private Function OpenKey(ByVal inHKey As HKEY, ByVal inKey As String) As RegistryKey
            Dim oRoot As RegistryKey = If(inHKey = HKEY.HKLM, Registry.LocalMachine, Registry.CurrentUser)
            Return oRoot.OpenSubKey(inKey.TrimEnd("\"c))
        End Function

        ' Returns "" when the key or the value is missing.
        Friend Function ReadRegistry(ByVal inHKey As HKEY, ByVal inKey As String, ByVal inValueName As String) As String
            Using oKey As RegistryKey = OpenKey(inHKey, inKey)
                If oKey Is Nothing Then Return ""
                Return CStr(oKey.GetValue(inValueName, ""))
            End Using
        End Function

        Friend Function CheckRegistry(ByVal inHKey As HKEY, ByVal inKey As String, ByVal inValueName As String) As Boolean
            Using oKey As RegistryKey = OpenKey(inHKey, inKey)
                Return oKey IsNot Nothing AndAlso oKey.GetValue(inValueName) IsNot Nothing
            End Using
        End Function

    End Module
End Namespace
