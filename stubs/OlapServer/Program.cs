// Stand-in for Analysis Services (not the real server): answers XMLA Discover and Execute over HTTP on
// 127.0.0.1 for the sample cube in Cube.cs, so that ADOMD.NET and the program can connect, browse and query.
// Start: mono OlapServer.exe [port]   (or the environment variable OLAP_STANDIN_PORT; default 8765)
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace OlapServer
{
    static class Program
    {
        const string Xa = "urn:schemas-microsoft-com:xml-analysis";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/", XaNs = Xa;
        static readonly Cube Cube = new Cube();
        static readonly ConcurrentDictionary<string, string> Sessions = new ConcurrentDictionary<string, string>();
        static bool log;

        static int Main(string[] args)
        {
            string port = args.FirstOrDefault(a => a.All(char.IsDigit)) ?? Environment.GetEnvironmentVariable("OLAP_STANDIN_PORT") ?? "8765";
            log = args.Contains("--log") || Environment.GetEnvironmentVariable("OLAP_STANDIN_LOG") == "1";
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Prefixes.Add("http://localhost:" + port + "/");
            listener.Start();
            Console.WriteLine("OLAP stand-in listening on http://127.0.0.1:" + port + "/xmla (database Sales, cube Sales)");
            while (true)
            {
                var ctx = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
            }
        }

        static void Handle(HttpListenerContext ctx)
        {
            try
            {
                string body;
                using (var r = new StreamReader(ctx.Request.InputStream, Encoding.UTF8)) body = r.ReadToEnd();
                var auth = ctx.Request.Headers["Authorization"];
                // Any header that starts with "Basic" is accepted, and the user name and password
                // are never checked, unlike Analysis Services over HTTP, which authenticates the
                // caller before it answers.
                if (auth == null || !auth.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
                {
                    ctx.Response.StatusCode = 401;
                    ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=\"OlapServer\"");
                    ctx.Response.Close();
                    return;
                }
                if (ctx.Request.HttpMethod != "POST") { Send(ctx, 200, "text/plain", "OLAP stand-in: POST XMLA requests to /xmla."); return; }
                string answer;
                try { answer = Answer(body); }
                catch (Exception e)
                {
                    if (log) Console.WriteLine("fault: " + e);
                    answer = Fault(e.Message);
                }
                Send(ctx, 200, "text/xml; charset=utf-8", answer);
            }
            catch (Exception e) { Console.Error.WriteLine(e); try { ctx.Response.Abort(); } catch { } }
        }

        static void Send(HttpListenerContext ctx, int status, string type, string text)
        {
            var bytes = new UTF8Encoding(false).GetBytes(text);
            ctx.Response.StatusCode = status; ctx.Response.ContentType = type; ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        /// <summary>
        /// Every error gets the same fault code and error number, whatever went wrong, unlike
        /// Analysis Services, which reports a distinct code for each kind of error.
        /// </summary>
        static string Fault(string message) =>
            "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body><soap:Fault>" +
            "<faultcode>XMLAnalysisError.0xc10a0000</faultcode><faultstring>" + X(message) + "</faultstring><detail><Error ErrorCode=\"3238658048\" Description=\"" +
            X(message) + "\" Source=\"OLAP stand-in server\" HelpFile=\"\"/></detail></soap:Fault></soap:Body></soap:Envelope>";

        static string Answer(string body)
        {
            var doc = XDocument.Parse(body);
            var header = doc.Root.Element(Soap + "Header");
            var request = doc.Root.Element(Soap + "Body")?.Elements().FirstOrDefault() ?? throw new MdxException("The SOAP request has no body.");
            var props = request.Element(XaNs + "Properties")?.Element(XaNs + "PropertyList")?.Elements().GroupBy(e => e.Name.LocalName).ToDictionary(g => g.Key, g => g.Last().Value, StringComparer.OrdinalIgnoreCase)
                        ?? new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            string session = null;
            // Sessions live only in this process's memory until an EndSession arrives and are
            // never timed out, unlike Analysis Services, which ends idle sessions on its own.
            if (header?.Element(XaNs + "BeginSession") != null) Sessions[session = Guid.NewGuid().ToString().ToUpperInvariant()] = props.TryGetValue("Catalog", out var cat0) ? cat0 : Cube.Catalog;
            var sh = header?.Element(XaNs + "Session") ?? header?.Element(XaNs + "EndSession");
            if (sh != null)
            {
                session = (string)sh.Attribute("SessionId");
                if (sh.Name.LocalName == "EndSession") { Sessions.TryRemove(session ?? "", out _); session = null; }
                else if (!Sessions.ContainsKey(session ?? "")) throw new MdxException("The session " + session + " does not exist on this server (it may have ended).");
            }
            if (props.TryGetValue("Catalog", out var cat) && cat != "" && !Cube.Same(cat, Cube.Catalog))
                throw new MdxException("The database '" + cat + "' does not exist; this server holds only '" + Cube.Catalog + "'.");
            string root, kind = request.Name.LocalName;
            if (kind == "Discover")
            {
                string type = request.Element(XaNs + "RequestType")?.Value ?? "";
                var restr = request.Element(XaNs + "Restrictions")?.Element(XaNs + "RestrictionList")?.Elements()
                    .GroupBy(e => e.Name.LocalName).ToDictionary(g => g.Key, g => g.SelectMany(e => e.HasElements ? e.Elements().Select(v => v.Value) : new[] { e.Value }).ToList(), StringComparer.OrdinalIgnoreCase)
                    ?? new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
                if (log) Console.WriteLine("Discover " + type + " " + string.Join(", ", restr.Select(r => r.Key + "=" + string.Join("|", r.Value))));
                root = Schemas.Discover(Cube, type, restr, props);
            }
            else if (kind == "Execute")
            {
                var command = request.Element(XaNs + "Command");
                var statement = command?.Element(XaNs + "Statement");
                // Only an MDX Statement command runs here, and any other XMLA command, such as
                // Create, Alter or Process, gets a fault, unlike Analysis Services, which carries
                // those commands out.
                if (statement == null) throw new MdxException("The stand-in server runs only MDX statements, not the XMLA command " + command?.Elements().FirstOrDefault()?.Name.LocalName + ".");
                var parameters = request.Element(XaNs + "Parameters")?.Elements().ToDictionary(
                    p => p.Elements().First(e => e.Name.LocalName == "Name").Value,
                    p => { var v = p.Elements().First(e => e.Name.LocalName == "Value"); var t = (string)v.Attributes().FirstOrDefault(x => x.Name.LocalName == "type") ?? "";
                        return t.EndsWith("string") || !double.TryParse(v.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? (object)v.Value : d; },
                    StringComparer.OrdinalIgnoreCase);
                if (log) Console.WriteLine("Execute " + statement.Value);
                if (LocalCube.Is(statement.Value)) LocalCube.Create(Cube, statement.Value);
                root = statement.Value.Trim().Length == 0 || LocalCube.Is(statement.Value) ? "<root xmlns=\"urn:schemas-microsoft-com:xml-analysis:empty\"/>"
                    : Results.Execute(Cube, new Parser(statement.Value, parameters).Statement(), props.TryGetValue("Format", out var f) ? f : "Multidimensional");
            }
            else throw new MdxException("Unknown XMLA method " + kind + ".");
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
                   (session != null ? "<soap:Header><Session xmlns=\"" + Xa + "\" SessionId=\"" + session + "\"/></soap:Header>" : "") +
                   "<soap:Body><" + kind + "Response xmlns=\"" + Xa + "\"><return>" + root + "</return></" + kind + "Response></soap:Body></soap:Envelope>";
        }

        public static string X(string s) => System.Security.SecurityElement.Escape(s ?? "");

        public static string Text(object v) =>
            v is bool b ? (b ? "true" : "false") : v is double d ? XmlConvert.ToString(d) : v is DateTime t ? t.ToString("yyyy-MM-ddTHH:mm:ss") : Convert.ToString(v, CultureInfo.InvariantCulture);
    }

    // A tabular rowset: columns "NAME:type" (type defaults to string), rows as name -> value.
    class Rowset
    {
        public List<(string Name, string Type)> Cols = new List<(string, string)>();
        public List<Dictionary<string, object>> Rows = new List<Dictionary<string, object>>();
        static readonly Dictionary<string, string> Types = new Dictionary<string, string> {
            { "", "xsd:string" }, { "b", "xsd:boolean" }, { "i", "xsd:int" }, { "u", "xsd:unsignedInt" }, { "us", "xsd:unsignedShort" }, { "s", "xsd:short" },
            { "d", "xsd:double" }, { "dt", "xsd:dateTime" }, { "g", "uuid" }, { "r", "restrictions" } };

        public Rowset(string cols)
        {
            foreach (var c in cols.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            { var p = c.Split(':'); Cols.Add((p[0], Types[p.Length > 1 ? p[1] : ""])); }
        }
        public Rowset() { }

        public string Xml()
        {
            var sb = new StringBuilder("<root xmlns=\"urn:schemas-microsoft-com:xml-analysis:rowset\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">");
            sb.Append("<xsd:schema targetNamespace=\"urn:schemas-microsoft-com:xml-analysis:rowset\" xmlns:sql=\"urn:schemas-microsoft-com:xml-sql\" elementFormDefault=\"qualified\">")
              .Append("<xsd:element name=\"root\"><xsd:complexType><xsd:sequence minOccurs=\"0\" maxOccurs=\"unbounded\"><xsd:element name=\"row\" type=\"row\"/></xsd:sequence></xsd:complexType></xsd:element>")
              .Append("<xsd:simpleType name=\"uuid\"><xsd:restriction base=\"xsd:string\"><xsd:pattern value=\"[0-9a-zA-Z]{8}-[0-9a-zA-Z]{4}-[0-9a-zA-Z]{4}-[0-9a-zA-Z]{4}-[0-9a-zA-Z]{12}\"/></xsd:restriction></xsd:simpleType>")
              .Append("<xsd:complexType name=\"row\"><xsd:sequence>");
            foreach (var c in Cols)
                if (c.Type == "restrictions")
                    sb.Append("<xsd:element sql:field=\"" + c.Name + "\" name=\"" + c.Name + "\" minOccurs=\"0\" maxOccurs=\"unbounded\"><xsd:complexType><xsd:sequence>" +
                              "<xsd:element name=\"Name\" type=\"xsd:string\" sql:field=\"Name\"/><xsd:element name=\"Type\" type=\"xsd:string\" sql:field=\"Type\"/></xsd:sequence></xsd:complexType></xsd:element>");
                else sb.Append("<xsd:element sql:field=\"" + Program.X(c.Name) + "\" name=\"" + XmlConvert.EncodeLocalName(c.Name) + "\" type=\"" + c.Type + "\" minOccurs=\"0\"/>");
            sb.Append("</xsd:sequence></xsd:complexType></xsd:schema>");
            foreach (var r in Rows)
            {
                sb.Append("<row>");
                foreach (var c in Cols)
                {
                    if (!r.TryGetValue(c.Name, out var v) || v == null) continue;
                    if (v is string[] list) { foreach (var x in list) sb.Append("<" + c.Name + "><Name>" + x + "</Name><Type>" + Schemas.RestrictionType(x) + "</Type></" + c.Name + ">"); continue; }
                    string e = XmlConvert.EncodeLocalName(c.Name);
                    sb.Append("<" + e + ">" + Program.X(Program.Text(v)) + "</" + e + ">");
                }
                sb.Append("</row>");
            }
            return sb.Append("</root>").ToString();
        }
    }
}
