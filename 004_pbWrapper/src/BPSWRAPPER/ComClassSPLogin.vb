Imports System.Net
Imports Microsoft.SharePoint.Client

Namespace BPSWRAPPER
Partial Public Class ComClass

    ''' <summary>
    ''' Procedure    : InitializedSPLogin
    ''' Description  : Signs in to the SharePoint Online site and keeps its client context for the uploads
    ''' Input        : inSiteId As String - full URL of the site, inUname/inPass - the account
    ''' Returns      : SP200, or the SPnnn code of the failure (SP401 when the sign-in is refused)
    ''' </summary>
    Public Function InitializedSPLogin(inSiteId As String, inUname As String, inPass As String) As String Implements ComInterface.InitializedSPLogin
        ClientContxt = Nothing
        Try
            PrepareLogFile(ELLERA_SHAREPOINTLOGFOLDER)
            WriteLogFiles("Signing in to Sharepoint site " & inSiteId & " ...", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            sSiteId = inSiteId
            sSPSiteId = New Uri(inSiteId).AbsolutePath.TrimEnd("/"c)
            Try
                oClientHelper = New MsOnlineClaimsHelper(inSiteId, inUname, inPass)
            Catch ex As Exception
                WriteLogFiles("Signing in to Sharepoint site ... refused: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
                Return "SP401"
            End Try
            Dim oContext As New ClientContext(inSiteId)
            AddHandler oContext.ExecutingWebRequest, AddressOf oClientHelper.clientContext_ExecutingWebRequest
            oContext.Load(oContext.Web)
            oContext.ExecuteQuery()
            ClientContxt = oContext
            WriteLogFiles("Signing in to Sharepoint site ... success", ERRORTYPE.LOG, LOGFILETYPES.IMPORTER)
            Return "SP200"
        Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
            WriteLogFiles("Signing in to Sharepoint site ... failed: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
            Return "SP" & CInt(CType(ex.Response, HttpWebResponse).StatusCode)
        Catch ex As ServerException
            WriteLogFiles("Signing in to Sharepoint site ... failed: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
            Return "SP404"
        Catch ex As Exception
            WriteLogFiles("Signing in to Sharepoint site ... failed: " & ex.Message, ERRORTYPE.ERRORS, LOGFILETYPES.IMPORTER)
            Return "SP503"
        End Try
    End Function

End Class
End Namespace
