Namespace BPSWRAPPER
    Friend Module SQLQueryModule

        ''' <summary>
        ''' The documents of a contact with the given title, one row per extra value linked to each,
        ''' with the filing cabinet's name and the path of the document's copy in the file store.
        ''' Parameters: @DocumentTitle, @contactid.
        ''' </summary>
        Friend ReadOnly Property SQLQueryGetDocumentForValidation As String
            Get
                Return "SELECT DM_Document.DocumentID, DM_FilingCabinet.[Name] AS FilingCabinetName, ExtraValue.[Value] AS [value], " &
                       "DM_Document.DateCreated, DM_Document.DateModified, " &
                       "CONCAT(FileStore.KeyValue, '\', DM_Document.SubPath, '\', DM_Document.FileName) AS FilePath " &
                       "FROM DM_Document " &
                       "INNER JOIN DM_FilingCabinet ON DM_Document.FilingCabinetID = DM_FilingCabinet.FilingCabinetID " &
                       "LEFT JOIN DM_DocumentExtraValue ON DM_Document.DocumentID = DM_DocumentExtraValue.DocumentID " &
                       "LEFT JOIN ExtraValue ON DM_DocumentExtraValue.ExtraValueID = ExtraValue.ExtraValueID " &
                       "LEFT JOIN Configuration FileStore ON FileStore.KeyName = 'DMFileStore' " &
                       "WHERE DM_Document.Title = @DocumentTitle AND DM_Document.ContactID = @contactid"
            End Get
        End Property

    End Module
End Namespace
