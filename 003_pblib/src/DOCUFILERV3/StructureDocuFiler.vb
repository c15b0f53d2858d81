' Enumerations passed to PBEngine's security calls; permission values are distinct powers of two,
' so they combine with Or.
Namespace DOCUFILERV3
    Public Enum ENCRYPTLEVEL
        LOW = 40
        HIGH = 128
    End Enum

    Public Enum ENCRYPTPERMISSION
        ALLOWPRINT = 4
        ALLOWCHANGE = 8
        ALLOWCOPY = 16
        ALLOWACROFORMFIELD = 32
        NOALL = 0
    End Enum

    Public Enum FILEEXT
        EXT_TIFF = 1
        EXT_PDF = 0
    End Enum
End Namespace
