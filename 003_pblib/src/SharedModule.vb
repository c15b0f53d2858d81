' Holds assembly-wide values: scan-mode and feeder-status enumerations, the configuration file
' name and folder, and the scanner list.
Imports System.Net.Mail

Module SharedModule
    Friend Enum SCANMODE
        SIMPLEX = 1
        DUPLEX = 2
    End Enum

    Friend Enum ADFSTATUS
        STATUSADFNONE = 0
        STATUSADFEMPTY = 1
        STATUSADFREADY = 2
        STATUSJOBSEPARATOR = 3
        STATUSBACKSIDE_READY = 4

        STATUSTRANSPNOTREADY = 5
        STATUSTRANSPREADY = 6
        STATUSNOTCONNECTED = 7
        STATUSCOVEROPEN = 8
        STATUSPAPERJAM = 9
        STATUSDOUBLEFEED = 10
    End Enum

    'Change the config.ini to whatever name you put when running the Setup.exe file
    Friend sConfigIni As String = "machine.ini"
    ''' <summary>
    ''' Ends with a backslash, so a file name such as sConfigIni appends directly to form a full
    ''' path.
    ''' </summary>
    Friend RegIniPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\ELLERA\"

    Friend aScanner As String()

    Friend iDefaultScannerIndex As Integer = 2306

End Module
