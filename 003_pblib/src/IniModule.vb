''' <summary>
''' Reads, writes and removes single INI keys through the Unicode kernel32 profile-string functions.
''' INIRead fills a fixed 1024-character buffer and trims it to the count returned, while INIWrite
''' and INIDelete both call WritePrivateProfileString. Each call names the file by path, so no state
''' is held between calls.
''' </summary>
Module IniModule

    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, _
                                               ByVal lpString As String, ByVal lpFileName As String) As Integer

    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Public Function INIRead(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String) As String

        Dim Cnt As Integer
        ' The API writes into this preallocated buffer and returns the characters copied without
        ' the terminating null, so longer values come back truncated.
        Dim Temp As String = Space(1024)

        Cnt = GetPrivateProfileString(SectionName, KeyName, DefaultValue, Temp, Temp.Length, INIPath)

        ' A missing key yields DefaultValue, so Cnt is 0 only when both the value and the default
        ' are empty; a stored "abc" gives Cnt 3 and Substring returns "abc".
        If Cnt > 0 Then
            Return Temp.Substring(0, Cnt)
        Else
            Return ""
        End If

    End Function

    Public Sub INIWrite(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String)

        WritePrivateProfileString(SectionName, KeyName, KeyValue, INIPath)

    End Sub

    Public Sub INIDelete(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String)
        Dim sNullString As String = Nothing
        ' A null lpString makes WritePrivateProfileString remove KeyName from the section;
        ' KeyValue is never read.
        WritePrivateProfileString(SectionName, KeyName, sNullString, INIPath)
    End Sub

End Module
