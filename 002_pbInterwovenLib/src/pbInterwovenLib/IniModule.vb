Namespace pbInterwovenLib
Module IniModule
    'IniRead():API to read ini file

    'INIPath: Full path of ini file，ex： C:\dir\temp.ini

    'SectionName: section name

    'KeyName:    key

    'DefaultValue:    Default value

    'Return:        string of key value

    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Function INIRead(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String) As String
        Dim sTemp As String
        Dim k As Integer
        sTemp = Space(1024)
        k = GetPrivateProfileString(SectionName, KeyName, DefaultValue, sTemp, sTemp.Length, INIPath)
        If k > 0 Then
            INIRead = sTemp.Substring(0, k)
        Else
            INIRead = ""
        End If

    End Function

    '	INIWrite(): API to write ini file

    '	INIPath: Full path of ini file，ex： C:\dir\temp.ini

    '	SectionName: section name

    '	KeyName:	 key

    '	KeyValue:    	 value need to write

    Public Sub INIWrite(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String)

        WritePrivateProfileString(SectionName, KeyName, KeyValue, INIPath)

    End Sub

    '	INIDelete(): API to delete	

    '	INIPath: Full path of ini file，ex： C:\dir\temp.ini

    '	SectionName: section name

    '	KeyName:	 key

    Public Sub INIDelete(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String)

        WritePrivateProfileString(SectionName, KeyName, vbNullString, INIPath)

    End Sub

End Module
End Namespace
