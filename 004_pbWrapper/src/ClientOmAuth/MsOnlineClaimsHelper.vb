Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Xml
Imports Microsoft.SharePoint.Client

Namespace ClientOmAuth

    ''' <summary>
    ''' Claims sign-in to SharePoint Online: a token from the sign-in service (WS-Trust Feb 2005,
    ''' address in My.Settings.SignInService), turned into the site's FedAuth and rtFa cookies at
    ''' the site's sign-in page; the cookies go on every request of a ClientContext whose
    ''' ExecutingWebRequest is handled by clientContext_ExecutingWebRequest. A refused sign-in throws.
    ''' </summary>
    Public Class MsOnlineClaimsHelper
        ''' <summary>
        ''' One container is shared by the sign-in POST and by every ClientContext request. The
        ''' FedAuth and rtFa cookies that the site sets during construction stay in it and are sent
        ''' again on each query.
        ''' </summary>
        Private ReadOnly _oCookies As New CookieContainer

        Public Sub New(ByVal inSiteUrl As String, ByVal inUsername As String, ByVal inPassword As String)
            Dim oSite As New Uri(inSiteUrl)
            Dim sToken As String = RequestToken(New Uri(oSite, "/").ToString, inUsername, inPassword)
            Dim oRequest As HttpWebRequest = WebRequest.Create(New Uri(oSite, "/_forms/default.aspx?wa=wsignin1.0"))
            oRequest.Method = "POST"
            oRequest.ContentType = "application/x-www-form-urlencoded"
            oRequest.CookieContainer = _oCookies
            ' The response is only closed and never followed, so only the cookies set by the
            ' sign-in page's own reply reach the container.
            oRequest.AllowAutoRedirect = False
            Using oWriter As New StreamWriter(oRequest.GetRequestStream())
                oWriter.Write(sToken)
            End Using
            ' An error status makes GetResponse throw a WebException. Because the constructor runs
            ' inside InitializedSPLogin's inner Try, any exception from here or from RequestToken
            ' becomes SP401.
            oRequest.GetResponse().Close()
            Dim oCookies As CookieCollection = _oCookies.GetCookies(oSite)
            ' Both cookies are needed. Without either one the site would refuse the ClientContext
            ' requests, so the constructor fails here rather than at the first query.
            If oCookies("FedAuth") Is Nothing OrElse oCookies("rtFa") Is Nothing Then
                Throw New UnauthorizedAccessException("The site gave no FedAuth and rtFa cookies for the token")
            End If
        End Sub

        ''' <summary>
        ''' Must be attached before ExecuteQuery. It swaps each outgoing request's cookie container
        ''' for the shared one, and this is how the claims cookies reach SharePoint.
        ''' </summary>
        Public Sub clientContext_ExecutingWebRequest(ByVal sender As Object, ByVal e As WebRequestEventArgs)
            e.WebRequestExecutor.WebRequest.CookieContainer = _oCookies
        End Sub

        ' Asks the sign-in service for the token that applies to the site, over SOAP 1.2 and plain HTTP.
        Private Function RequestToken(ByVal inAppliesTo As String, ByVal inUsername As String, ByVal inPassword As String) As String
            ' Values in the embedded expressions of an XML literal are escaped as text, so a
            ' password holding & or < is encoded rather than breaking the envelope.
            Dim oEnvelope As XElement =
                <s:Envelope xmlns:s="http://www.w3.org/2003/05/soap-envelope" xmlns:a="http://www.w3.org/2005/08/addressing"
                    xmlns:o="http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
                    xmlns:t="http://schemas.xmlsoap.org/ws/2005/02/trust" xmlns:wsp="http://schemas.xmlsoap.org/ws/2004/09/policy">
                    <s:Header>
                        <a:Action s:mustUnderstand="1">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>
                        <o:Security>
                            <o:UsernameToken><o:Username><%= inUsername %></o:Username><o:Password><%= inPassword %></o:Password></o:UsernameToken>
                        </o:Security>
                    </s:Header>
                    <s:Body>
                        <t:RequestSecurityToken>
                            <wsp:AppliesTo><a:EndpointReference><a:Address><%= inAppliesTo %></a:Address></a:EndpointReference></wsp:AppliesTo>
                            <t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>
                            <t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>
                            <t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>
                        </t:RequestSecurityToken>
                    </s:Body>
                </s:Envelope>
            ' SOAP 1.2 with WS-Addressing 1.0 over plain HTTP. This must match the version given
            ' to CreateMessage and the s: and a: namespaces of the envelope.
            Dim oBinding As New CustomBinding(New TextMessageEncodingBindingElement(MessageVersion.Soap12WSAddressing10, System.Text.Encoding.UTF8), New HttpTransportBindingElement)
            Dim oFactory As New ChannelFactory(Of IWSTrustFeb2005Contract)(oBinding, New EndpointAddress(My.MySettings.Default.SignInService))
            Try
                Dim oChannel As IWSTrustFeb2005Contract = oFactory.CreateChannel()
                Dim oRequest As Message = Message.CreateMessage(XmlReader.Create(New StringReader(oEnvelope.ToString)), Integer.MaxValue, MessageVersion.Soap12WSAddressing10)
                ' BeginIssue is followed at once by EndIssue, which blocks until the reply
                ' arrives, so the call is in effect synchronous.
                Dim oReply As Message = oChannel.EndIssue(oChannel.BeginIssue(oRequest, Nothing, Nothing))
                ' A SOAP fault, such as a wrong password, becomes a FaultException.
                ' InitializedSPLogin reports it as SP401.
                If oReply.IsFault Then Throw New FaultException(MessageFault.CreateFault(oReply, Integer.MaxValue))
                Dim oBody As XElement = CType(XNode.ReadFrom(oReply.GetReaderAtBodyContents()), XElement)
                ' The token is found by local name anywhere in the body, so the prefix and nesting
                ' the service uses don't matter. The first match wins.
                Dim oToken As XElement = oBody.Descendants().FirstOrDefault(Function(x) x.Name.LocalName = "BinarySecurityToken")
                If oToken Is Nothing Then Throw New UnauthorizedAccessException("The sign-in service gave no token")
                Return oToken.Value
            Finally
                ' Abort runs on success and on failure alike. It tears the factory down without
                ' the graceful close that could itself throw after a failed call.
                oFactory.Abort()
            End Try
        End Function

    End Class

End Namespace
