// Stand-in for the online licence service (PrileliaLicenceService.svc) and its OAuth sign-in
// page, which can't be had here. It listens over HTTPS on the loopback address, with a
// certificate of its own made at start, and refuses everything, in the forms the client expects:
// - a register or check-in operation gets an ActivationResponse whose ErrorMessage refuses it
//   (its Task form, as Mono's client sends it, a SOAP fault);
// - any other operation (Unregister, Ping) gets a SOAP fault;
// - the sign-in page sends the browser back to the wizard's address with error=access_denied.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security;
using System.Text;
using System.Threading;
using System.Xml;

namespace Prilelia.LicenceService.StandIn
{
    public sealed class LicenceServiceStandIn : IDisposable
    {
        public const string ServicePath = "/AppService4/PrileliaLicenceService.svc";
        public const string SignInPath = "/oauth/redirectout2.html";

        private readonly TcpListener _listener;
        private readonly X509Certificate2 _certificate;
        private readonly Thread _acceptThread;

        /// <summary>Starts listening on 127.0.0.1; port 0 takes a free port.</summary>
        public LicenceServiceStandIn(int port = 0)
        {
            _certificate = CreateCertificate();
            _listener = new TcpListener(IPAddress.Loopback, port);
            _listener.Start();
            Port = ((IPEndPoint)_listener.LocalEndpoint).Port;
            _acceptThread = new Thread(AcceptLoop) { IsBackground = true, Name = "Licence service stand-in" };
            _acceptThread.Start();
        }

        private static readonly Lazy<LicenceServiceStandIn> ProcessInstance = new Lazy<LicenceServiceStandIn>(() =>
        {
            var service = new LicenceServiceStandIn();
            var thumbprint = service._certificate.GetCertHashString();
            ServicePointManager.ServerCertificateValidationCallback =
                (sender, certificate, chain, errors) => errors == SslPolicyErrors.None || certificate?.GetCertHashString() == thumbprint;
            return service;
        });

        /// <summary>
        /// One stand-in for the whole process, whose certificate this process trusts (as a
        /// machine would that had it installed). Callers point the licence manager at
        /// <see cref="ServiceUrl"/>.
        /// </summary>
        public static LicenceServiceStandIn ForThisProcess() => ProcessInstance.Value;

        public int Port { get; }

        /// <summary>Where each refusal is written, if anywhere.</summary>
        public TextWriter Log { get; set; }

        /// <summary>The address for the LicenceServiceUrl setting.</summary>
        public string ServiceUrl => $"https://127.0.0.1:{Port}{ServicePath}";

        /// <summary>The address for the registration wizard's AuthUrl (the state is appended).</summary>
        public string SignInUrl => $"https://127.0.0.1:{Port}{SignInPath}?state=";

        public void Dispose()
        {
            _listener.Stop();
        }

        /// <summary>
        /// A self-signed certificate for 127.0.0.1, made with Mono's own certificate tools (the
        /// framework's CertificateRequest is not supported under Mono).
        /// </summary>
        private static X509Certificate2 CreateCertificate()
        {
            using (var rsa = RSA.Create())
            {
                rsa.KeySize = 2048;
                var serial = Guid.NewGuid().ToByteArray();
                serial[0] &= 0x7f;
                var builder = new Mono.Security.X509.X509CertificateBuilder(3)
                {
                    SerialNumber = serial,
                    IssuerName = "CN=127.0.0.1",
                    SubjectName = "CN=127.0.0.1",
                    NotBefore = DateTime.Now.AddDays(-1),
                    NotAfter = DateTime.Now.AddYears(1),
                    SubjectPublicKey = rsa,
                    Hash = "SHA256"
                };
                var pkcs12 = new Mono.Security.X509.PKCS12 { Password = "" };
                pkcs12.AddCertificate(new Mono.Security.X509.X509Certificate(builder.Sign(rsa)));
                pkcs12.AddPkcs8ShroudedKeyBag(rsa);
                return new X509Certificate2(pkcs12.GetBytes(), "", X509KeyStorageFlags.Exportable);
            }
        }

        private void AcceptLoop()
        {
            while (true)
            {
                TcpClient client;
                try
                {
                    client = _listener.AcceptTcpClient();
                }
                catch (Exception)
                {
                    return; // stopped
                }
                ThreadPool.QueueUserWorkItem(_ => Serve(client));
            }
        }

        private void Serve(TcpClient client)
        {
            using (client)
            {
                try
                {
                    using (var ssl = new SslStream(client.GetStream(), false))
                    {
                        ssl.AuthenticateAsServer(_certificate, false, SslProtocols.Tls12, false);
                        var request = HttpRequest.Read(ssl);
                        if (request == null) return;
                        var response = Answer(request);
                        Log?.WriteLine($"{request.Method} {request.Path} {request.Header("SOAPAction")} -> {response.Substring(9, response.IndexOf('\r') - 9)}");
                        var bytes = Encoding.UTF8.GetBytes(response);
                        ssl.Write(bytes, 0, bytes.Length);
                        ssl.Flush();
                    }
                }
                catch (Exception ex) when (ex is IOException || ex is AuthenticationException || ex is ObjectDisposedException)
                {
                    // The client went away or refused the certificate.
                }
            }
        }

        private static string Answer(HttpRequest request)
        {
            if (request.Method == "POST" && request.Path.Equals(ServicePath, StringComparison.OrdinalIgnoreCase))
            {
                var operation = request.Header("SOAPAction").Trim('"');
                operation = operation.Substring(operation.LastIndexOf('/') + 1);
                // Mono's client names the Task form of an operation after its method (XxxAsync)
                // and never completes that task on a normal reply, only on a fault: the Task
                // forms are refused with a fault.
                var taskForm = request.BodyElement() == operation + "Async";
                return !taskForm && (operation.StartsWith("Register", StringComparison.Ordinal) || operation.StartsWith("CheckIn", StringComparison.Ordinal))
                    ? Http("200 OK", "text/xml; charset=utf-8", RefusedActivation(operation))
                    : Http("500 Internal Server Error", "text/xml; charset=utf-8", Fault(operation));
            }
            if (request.Method == "GET" && request.Path.Equals(SignInPath, StringComparison.OrdinalIgnoreCase))
            {
                // A real OAuth sign-in page authenticates the user before it redirects. This one
                // shows no page and redirects at once with error=access_denied, the OAuth error
                // for a refused request, to the address in the redirect member of the JSON state.
                // A state that is missing, or whose JSON has no such member, gives 400 instead.
                var redirect = RedirectOf(request.Query("state"));
                if (redirect == null) return Http("400 Bad Request", "text/plain", "No return address in the sign-in state.");
                var location = redirect + (redirect.Contains("?") ? "&" : "?") + "error=access_denied";
                return "HTTP/1.1 302 Found\r\nLocation: " + location + "\r\nContent-Length: 0\r\nConnection: close\r\n\r\n";
            }
            return Http("404 Not Found", "text/plain", "Not found.");
        }

        private static string Refusal(string operation) =>
            SecurityElement.Escape($"The licence service refused {operation}: no licence is issued to this computer.");

        /// <summary>
        /// The online service can return activation XML in ActivationXml; here that member is
        /// always nil and ErrorMessage always holds the refusal, so no register or check-in ever
        /// yields a licence. The response and result elements take their names from the operation,
        /// as &lt;operation&gt;Response and &lt;operation&gt;Result.
        /// </summary>
        private static string RefusedActivation(string operation)
        {
            return "<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body>"
                   + $"<{operation}Response xmlns=\"http://tempuri.org/\">"
                   + $"<{operation}Result xmlns:a=\"http://schemas.datacontract.org/2004/07/PrileliaLicenceService.DataContracts\" xmlns:i=\"http://www.w3.org/2001/XMLSchema-instance\">"
                   + "<a:ActivationXml i:nil=\"true\"/>"
                   + $"<a:ErrorMessage>{Refusal(operation)}</a:ErrorMessage>"
                   + $"</{operation}Result></{operation}Response></s:Body></s:Envelope>";
        }

        private static string Fault(string operation)
        {
            return "<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body><s:Fault>"
                   + "<faultcode>s:Client</faultcode>"
                   + $"<faultstring xml:lang=\"en-GB\">{Refusal(operation)}</faultstring>"
                   + "</s:Fault></s:Body></s:Envelope>";
        }

        private static string Http(string status, string contentType, string body)
        {
            // Every response carries Connection: close, so each connection serves exactly one
            // request, whereas an HTTP/1.1 server keeps a connection open by default.
            return $"HTTP/1.1 {status}\r\nContent-Type: {contentType}\r\nContent-Length: {Encoding.UTF8.GetByteCount(body)}\r\nConnection: close\r\n\r\n{body}";
        }

        [DataContract]
        private class UrlState
        {
            [DataMember(Name = "prileliaRedirect")]
            public string Redirect { get; set; }
        }

        private static string RedirectOf(string state)
        {
            if (string.IsNullOrEmpty(state)) return null;
            try
            {
                using (var json = new MemoryStream(Encoding.UTF8.GetBytes(state)))
                {
                    return ((UrlState)new DataContractJsonSerializer(typeof(UrlState)).ReadObject(json)).Redirect;
                }
            }
            catch (SerializationException)
            {
                return null;
            }
        }

        /// <summary>The request line, headers and body of one HTTP/1.1 request.</summary>
        private sealed class HttpRequest
        {
            private readonly Dictionary<string, string> _headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            private string _query = "";
            private byte[] _body = new byte[0];

            public string Method { get; private set; }
            public string Path { get; private set; }

            public string Header(string name) => _headers.TryGetValue(name, out var value) ? value : "";

            /// <summary>The local name of the first element inside the SOAP body.</summary>
            public string BodyElement()
            {
                try
                {
                    using (var reader = XmlReader.Create(new MemoryStream(_body)))
                    {
                        while (reader.Read())
                        {
                            if (reader.NodeType == XmlNodeType.Element && reader.LocalName == "Body")
                            {
                                do reader.Read(); while (reader.NodeType != XmlNodeType.Element && !reader.EOF);
                                return reader.NodeType == XmlNodeType.Element ? reader.LocalName : null;
                            }
                        }
                    }
                }
                catch (XmlException)
                {
                }
                return null;
            }

            public string Query(string name)
            {
                foreach (var pair in _query.Split('&'))
                {
                    var parts = pair.Split(new[] { '=' }, 2);
                    if (parts.Length == 2 && parts[0] == name) return Uri.UnescapeDataString(parts[1].Replace('+', ' '));
                }
                return null;
            }

            public static HttpRequest Read(Stream stream)
            {
                var requestLine = ReadLine(stream);
                if (string.IsNullOrEmpty(requestLine)) return null;
                var parts = requestLine.Split(' ');
                var request = new HttpRequest { Method = parts[0] };
                var target = parts.Length > 1 ? parts[1] : "/";
                var q = target.IndexOf('?');
                request.Path = q < 0 ? target : target.Substring(0, q);
                if (q >= 0) request._query = target.Substring(q + 1);

                string line;
                while (!string.IsNullOrEmpty(line = ReadLine(stream)))
                {
                    var colon = line.IndexOf(':');
                    if (colon > 0) request._headers[line.Substring(0, colon).Trim()] = line.Substring(colon + 1).Trim();
                }

                if (request.Header("Expect").Equals("100-continue", StringComparison.OrdinalIgnoreCase))
                {
                    var go = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue\r\n\r\n");
                    stream.Write(go, 0, go.Length);
                    stream.Flush();
                }
                // Only a Content-Length body is read. A chunked body, which HTTP/1.1 allows and a
                // real HTTP server would accept, has no Content-Length here, so it gives a zero
                // length and an empty body.
                int.TryParse(request.Header("Content-Length"), out var length);
                var body = new byte[length];
                for (var read = 0; read < length;)
                {
                    var n = stream.Read(body, read, length - read);
                    if (n <= 0) break;
                    read += n;
                }
                request._body = body;
                return request;
            }

            private static string ReadLine(Stream stream)
            {
                var line = new StringBuilder();
                int b;
                while ((b = stream.ReadByte()) >= 0 && b != '\n')
                {
                    if (b != '\r') line.Append((char)b);
                }
                return b < 0 && line.Length == 0 ? null : line.ToString();
            }
        }
    }
}
