// Stands for the SharePoint Online sign-in service (WS-Trust Feb 2005 token issue over SOAP 1.2, /extSTS.srf)
// and the site's sign-in page (/_forms/default.aspx), on http://127.0.0.1:<port>/. It issues a token only for
// the account it is started with, turns only its own tokens into FedAuth and rtFa cookies, and answers every
// other request (the SharePoint client's, for any site on this host) 200 when its cookies are its own, else 403.
//   mono SignIn.exe [port] [user] [password]     (defaults: 47080 user@demo.example Passw0rd)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace SignIn
{
    public class SignInServer : IDisposable
    {
        static readonly XNamespace S = "http://www.w3.org/2003/05/soap-envelope", A = "http://www.w3.org/2005/08/addressing",
            T = "http://schemas.xmlsoap.org/ws/2005/02/trust", O = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd";
        readonly HttpListener _listener = new HttpListener();
        readonly string _user, _password;
        readonly HashSet<string> _tokens = new HashSet<string>(), _cookies = new HashSet<string>();

        public SignInServer(int port, string user, string password)
        {
            _user = user;
            _password = password;
            _listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            _listener.Start();
            new System.Threading.Thread(Serve) { IsBackground = true }.Start();
        }

        public static void Main(string[] args)
        {
            using (new SignInServer(args.Length > 0 ? int.Parse(args[0]) : 47080, args.Length > 1 ? args[1] : "user@demo.example", args.Length > 2 ? args[2] : "Passw0rd"))
            {
                Console.WriteLine("sign-in stand-in listening on http://127.0.0.1:" + (args.Length > 0 ? args[0] : "47080") + "/");
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
        }

        void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); } catch { return; }
                try { Answer(context.Request, context.Response); context.Response.Close(); }
                catch (Exception ex) { Console.Error.WriteLine(ex.Message); try { context.Response.StatusCode = 500; context.Response.Close(); } catch { } }
            }
        }

        void Answer(HttpListenerRequest request, HttpListenerResponse response)
        {
            string body = new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd();
            string path = request.Url.AbsolutePath.ToLowerInvariant();
            lock (_tokens)
            {
                if (path == "/extsts.srf")
                    IssueToken(XDocument.Parse(body), response);
                else if (path == "/_forms/default.aspx")
                {
                    if (!_tokens.Contains(body.Trim())) { response.StatusCode = 403; return; }
                    foreach (var name in new[] { "FedAuth", "rtFa" })
                    {
                        string value = Convert.ToBase64String(Guid.NewGuid().ToByteArray());
                        _cookies.Add(name + "=" + value);
                        response.AppendHeader("Set-Cookie", name + "=" + value + "; path=/; HttpOnly");
                    }
                }
                else if (!new[] { "FedAuth", "rtFa" }.All(name => request.Cookies[name] != null && _cookies.Contains(name + "=" + request.Cookies[name].Value)))
                    response.StatusCode = 403;
            }
        }

        void IssueToken(XDocument rst, HttpListenerResponse response)
        {
            string user = rst.Descendants(O + "Username").Select(e => e.Value).FirstOrDefault();
            string password = rst.Descendants(O + "Password").Select(e => e.Value).FirstOrDefault();
            var messageId = rst.Descendants(A + "MessageID").FirstOrDefault();
            XElement body;
            string action;
            if (user == _user && password == _password)
            {
                // The token is a random value that only this process accepts, and it and its
                // cookies stay valid until the process ends; the reply also has no Lifetime
                // element, which the real service sends to state when the token expires.
                string token = "t=" + Convert.ToBase64String(Guid.NewGuid().ToByteArray()) + "&p=";
                _tokens.Add(token);
                action = "http://schemas.xmlsoap.org/ws/2005/02/trust/RSTR/Issue";
                body = new XElement(T + "RequestSecurityTokenResponse",
                    new XElement(T + "TokenType", "urn:passport:compact"),
                    new XElement(T + "RequestedSecurityToken", new XElement(O + "BinarySecurityToken", new XAttribute("Id", "Compact0"), token)));
            }
            else
            {
                response.StatusCode = 500;
                action = "http://www.w3.org/2005/08/addressing/soap/fault";
                body = new XElement(S + "Fault",
                    new XElement(S + "Code", new XElement(S + "Value", "S:Sender"), new XElement(S + "Subcode", new XElement(S + "Value", "wst:FailedAuthentication"))),
                    new XElement(S + "Reason", new XElement(S + "Text", new XAttribute(XNamespace.Xml + "lang", "en-US"), "Authentication Failure")));
            }
            var envelope = new XElement(S + "Envelope", new XAttribute(XNamespace.Xmlns + "S", S), new XAttribute(XNamespace.Xmlns + "wsa", A),
                new XAttribute(XNamespace.Xmlns + "wst", T), new XAttribute(XNamespace.Xmlns + "wsse", O),
                new XElement(S + "Header", new XElement(A + "Action", action), messageId == null ? null : new XElement(A + "RelatesTo", messageId.Value)),
                new XElement(S + "Body", body));
            byte[] bytes = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting));
            response.ContentType = "application/soap+xml; charset=utf-8";
            response.OutputStream.Write(bytes, 0, bytes.Length);
        }

        public void Dispose() { _listener.Close(); }
    }
}
