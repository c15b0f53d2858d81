Namespace pbInterwovenLib
''' <summary>
''' The profile of one document, built from a metadata file's lines by CreateFileProfile.
''' "cchnovalue" marks a field left blank.
''' </summary>
Public Class FileProfileClass
    Public DocName, DocAuthor, DocOperator, DocType, DocClass, DocFilename As String
    Public DocCustom1, DocCustom2, DocCustom3, DocCustom4, DocCustom5, DocCustom6, DocCustom7, DocCustom8, DocCustom9, DocCustom10, DocCustom11, DocCustom12, DocCustom13, DocCustom14, DocCustom15 As String
    Public DocCustom16, DocCustom17, DocCustom18, DocCustom19, DocCustom20, DocCustom21, DocCustom22, DocCustom23, DocCustom24, DocCustom25, DocCustom26, DocCustom27, DocCustom28, DocCustom29, DocCustom30 As String
    Public DocDefaultSecurity, DocWorkspace, DocFolder, DocSubClass, DocCheckinAll As String
End Class
End Namespace
