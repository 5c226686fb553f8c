// Stand-in for the CRM web service (not the real server): it answers the SOAP calls the project's
// CRM proxy makes - logon, logoff, query, queryrecord, nextqueryrecord and queryentity - from the
// tables of a small data file. A where clause is one or more "field=value" terms joined by AND
// (values are numbers or 'quoted text'); names compare without regard to case.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using Newtonsoft.Json.Linq;
using Prilelia.Sage200.CrmService;

namespace Prilelia.CrmService.StandIn
{
    public sealed class CrmServiceStandIn : IDisposable
    {
        public const string ServicePath = "/crm/eware.dll/webservice/webservice";
        private const string TypeNamespace = "http://tempuri.org/type";
        private const string SoapNamespace = "http://schemas.xmlsoap.org/soap/envelope/";

        private readonly HttpListener _listener = new HttpListener();
        private readonly Dictionary<string, Table> _tables;
        private readonly ConcurrentDictionary<string, string> _sessions = new ConcurrentDictionary<string, string>();
        private readonly Thread _thread;

        /// <summary>Loads the data file and listens on localhost; port 0 takes a free port.</summary>
        public CrmServiceStandIn(string dataFile, int port = 0)
        {
            _tables = ((JObject)JObject.Parse(File.ReadAllText(dataFile)))
                .Properties()
                .ToDictionary(p => p.Name, p => new Table((JObject)p.Value), StringComparer.OrdinalIgnoreCase);
            Port = port == 0 ? FreePort() : port;
            _listener.Prefixes.Add($"http://localhost:{Port}/");
            _listener.Start();
            _thread = new Thread(Serve) { IsBackground = true, Name = "CRM service stand-in" };
            _thread.Start();
        }

        public int Port { get; }

        /// <summary>The address to put in the CRM settings.</summary>
        public string ServiceUrl => $"http://localhost:{Port}{ServicePath}";

        public TextWriter Log { get; set; }

        public void Dispose()
        {
            _listener.Close();
        }

        private static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }

                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        private void Answer(HttpListenerContext context)
        {
            string body;
            int status = 200;
            try
            {
                var request = XDocument.Load(context.Request.InputStream);
                var call = request.Root.Element(XName.Get("Body", SoapNamespace)).Elements().First();
                var session = request.Root.Element(XName.Get("Header", SoapNamespace))?
                    .Descendants().FirstOrDefault(e => e.Name.LocalName == "sessionId")?.Value;
                Log?.WriteLine($"CRM {call.Name.LocalName}");
                body = Envelope(call.Name.LocalName, Call(call, session));
            }
            catch (Exception ex)
            {
                status = 500;
                body = "<soap:Envelope xmlns:soap=\"" + SoapNamespace + "\"><soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>"
                       + SecurityElementEscape(ex.Message) + "</faultstring></soap:Fault></soap:Body></soap:Envelope>";
            }

            var bytes = Encoding.UTF8.GetBytes(body);
            context.Response.StatusCode = status;
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private static string SecurityElementEscape(string text) => System.Security.SecurityElement.Escape(text);

        private object Call(XElement call, string session)
        {
            string Arg(string name) => call.Elements().FirstOrDefault(e => e.Name.LocalName == name)?.Value ?? string.Empty;

            var operation = call.Name.LocalName;
            if (operation == "logon")
            {
                return Logon(Arg("username"), Arg("password"));
            }

            if (session == null || !_sessions.ContainsKey(session))
            {
                throw new Exception("Invalid session: log on first.");
            }

            switch (operation)
            {
                case "logoff":
                    return new logoffresult { success = _sessions.TryRemove(Arg("sessionId"), out _) };
                case "query":
                    return new queryresult { records = Select(Arg("entityname"), Arg("queryString")).Select(r => ToEntity(Arg("entityname"), r)).ToArray(), more = false };
                case "queryrecord":
                    var rows = Select(Arg("entityname"), Arg("queryString")).ToArray();
                    var fields = Arg("fieldlist").Split(',').Select(f => f.Trim()).Where(f => f.Length > 0).ToArray();
                    return new queryrecordresult
                    {
                        records = rows.Select(r => new crmrecord
                        {
                            entityname = Arg("entityname"),
                            records = fields.Select(f => new recordfield { name = f, value = Value(r, f) }).ToArray()
                        }).ToArray(),
                        size = rows.Length,
                        more = false
                    };
                case "nextqueryrecord":
                    // Every query answers with all its rows, so there is never a next page.
                    return new queryrecordresult { records = new crmrecord[0], more = false };
                case "queryentity":
                    var table = TableOf(Arg("entityname"));
                    var row = table.Rows.FirstOrDefault(r => Equal(Value(r, table.IdField), Arg("id")));
                    return new queryentityresult { records = row == null ? null : ToEntity(Arg("entityname"), row), size = row == null ? 0 : 1 };
                default:
                    throw new Exception($"The CRM stand-in does not answer '{operation}'.");
            }
        }

        private logonresult Logon(string userName, string password)
        {
            var users = TableOf("Users");
            var user = users.Rows.FirstOrDefault(r => string.Equals(Value(r, "User_Logon"), userName, StringComparison.OrdinalIgnoreCase)
                                                     && Value(r, "User_Password") == password);
            if (user == null)
            {
                throw new Exception("Logon failed: invalid user name or password.");
            }

            var session = Guid.NewGuid().ToString("N");
            _sessions[session] = userName;
            return new logonresult { sessionid = session };
        }

        private Table TableOf(string entity)
        {
            if (!_tables.TryGetValue(entity, out var table))
            {
                throw new Exception($"Unknown entity '{entity}'.");
            }

            return table;
        }

        private static readonly Regex Term = new Regex(@"^\s*(\w+)\s*=\s*('(?:[^']|'')*'|[^\s']+)\s*$");

        /// <summary>
        /// A where clause with OR, LIKE, a comparison other than =, or parentheses gets a SOAP
        /// fault here that names the term it cannot read, although the real service's SQL-style
        /// where clauses allow all of these.
        /// </summary>
        private IEnumerable<JObject> Select(string entity, string where)
        {
            var terms = string.IsNullOrWhiteSpace(where)
                ? new (string Field, string Value)[0]
                : Regex.Split(where.Trim(), @"\s+AND\s+", RegexOptions.IgnoreCase).Select(t =>
                {
                    var match = Term.Match(t);
                    if (!match.Success)
                    {
                        throw new Exception($"Cannot read the condition '{t}'.");
                    }

                    var value = match.Groups[2].Value;
                    if (value.StartsWith("'"))
                    {
                        value = value.Substring(1, value.Length - 2).Replace("''", "'");
                    }

                    return (Field: match.Groups[1].Value, Value: value);
                }).ToArray();
            return TableOf(entity).Rows.Where(r => terms.All(t => Equal(Value(r, t.Field), t.Value)));
        }

        private static string Value(JObject row, string field)
        {
            var property = row.Properties().FirstOrDefault(p => string.Equals(p.Name, field, StringComparison.OrdinalIgnoreCase));
            return property == null || property.Value.Type == JTokenType.Null ? null : property.Value.ToString();
        }

        private static bool Equal(string stored, string wanted)
        {
            if (stored == null)
            {
                return false;
            }

            if (decimal.TryParse(stored, NumberStyles.Number, CultureInfo.InvariantCulture, out var left)
                && decimal.TryParse(wanted, NumberStyles.Number, CultureInfo.InvariantCulture, out var right))
            {
                return left == right;
            }

            return string.Equals(stored.Trim(), wanted.Trim(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// The proxy's record type of the entity (users, opportunity, person ...), each column set
        /// on the property named as the column without its prefix (Oppo_Description: description).
        /// </summary>
        private static ewarebase ToEntity(string entity, JObject row)
        {
            var type = typeof(ewarebase).Assembly.GetType(typeof(ewarebase).Namespace + "." + entity.ToLowerInvariant())
                       ?? throw new Exception($"No record type for entity '{entity}'.");
            var record = (ewarebase)Activator.CreateInstance(type);
            foreach (var column in row.Properties())
            {
                var name = column.Name.Substring(column.Name.IndexOf('_') + 1);
                var property = type.GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (property == null || !property.CanWrite || column.Value.Type == JTokenType.Null)
                {
                    continue;
                }

                property.SetValue(record, Convert.ChangeType(column.Value.ToString(), property.PropertyType, CultureInfo.InvariantCulture));
                type.GetProperty(property.Name + "Specified")?.SetValue(record, true);
            }

            return record;
        }

        /// <summary>
        /// The SOAP answer: the operation's response element (as the proxy's method declares it)
        /// holding the result.
        /// </summary>
        private static string Envelope(string operation, object result)
        {
            var method = typeof(WebService).GetMethod(operation);
            var responseName = method.GetCustomAttribute<SoapDocumentMethodAttribute>().ResponseElementName;
            var text = new StringBuilder();
            using (var writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                writer.WriteStartElement("soap", "Envelope", SoapNamespace);
                writer.WriteStartElement("soap", "Body", SoapNamespace);
                writer.WriteStartElement(responseName, TypeNamespace);
                new XmlSerializer(result.GetType(), new XmlRootAttribute("result") { Namespace = TypeNamespace })
                    .Serialize(writer, result);
                writer.WriteEndElement();
                writer.WriteEndElement();
                writer.WriteEndElement();
            }

            return text.ToString();
        }

        private sealed class Table
        {
            public Table(JObject table)
            {
                IdField = (string)table["Id"];
                Rows = ((JArray)table["Rows"]).Cast<JObject>().ToList();
            }

            public string IdField { get; }

            public List<JObject> Rows { get; }
        }
    }
}
