' Declares a WCF contract for the WS-Trust February 2005 Issue request in Begin/End form. Each
' BeginIssue is finished by EndIssue on the same IAsyncResult, which returns the raw response
' message.
Imports System
Imports System.ServiceModel

Namespace ClientOmAuth

    <ServiceContract>
    Public Interface IWSTrustFeb2005Contract
        <OperationContract(ProtectionLevel:=System.Net.Security.ProtectionLevel.EncryptAndSign, Action:="http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue", ReplyAction:="http://schemas.xmlsoap.org/ws/2005/02/trust/RSTR/Issue", AsyncPattern:=True)>
        Function BeginIssue(request As System.ServiceModel.Channels.Message, callback As AsyncCallback, state As Object) As IAsyncResult

        Function EndIssue(asyncResult As IAsyncResult) As System.ServiceModel.Channels.Message
    End Interface

End Namespace
