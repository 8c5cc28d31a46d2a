// Stand-in for a report server (not the real one): answers the SOAP 1.1 calls that the program's
// report service client makes (ListChildren, CreateFolder, CreateReport, GetReportDefinition,
// GetItemDataSources, GetDataSourceContents, DeleteItem, CreateBatch, ExecuteBatch) on 127.0.0.1,
// keeping folders, reports (the RDL it is given) and data sources in memory (Catalog.cs).
// Start: mono ReportServer.exe [port] [folder]   (or the environment variable REPORT_STANDIN_PORT;
// default 8766). The optional folder is loaded into the catalog at start: subfolders become
// folders, *.rdl files reports and *.rds files shared data sources.
// Service URL: http://127.0.0.1:<port>/ReportServer/ReportService2005.asmx
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace ReportServer
{
    static class Program
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly Catalog Catalog = new Catalog();

        static int Main(string[] args)
        {
            string port = args.FirstOrDefault(a => a.All(char.IsDigit)) ?? Environment.GetEnvironmentVariable("REPORT_STANDIN_PORT") ?? "8766";
            string folder = args.FirstOrDefault(a => !a.All(char.IsDigit));
            if (folder != null) Catalog.Load(folder, "/");
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("Report server stand-in listening on http://127.0.0.1:" + port + "/ReportServer/ReportService2005.asmx");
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
                if (ctx.Request.HttpMethod != "POST") { Send(ctx, 200, "text/plain", "Report server stand-in: POST SOAP 1.1 requests here."); return; }
                var envelope = XDocument.Parse(body).Root;
                var call = envelope.Element(Soap + "Body").Elements().First();
                var batch = envelope.Element(Soap + "Header")?.Elements().FirstOrDefault(e => e.Name.LocalName == "BatchHeader");
                XElement result;
                try
                {
                    lock (Catalog) result = Catalog.Call(call.Name.LocalName, call, batch?.Elements().FirstOrDefault(e => e.Name.LocalName == "BatchID")?.Value);
                }
                catch (Exception e)
                {
                    Send(ctx, 500, "text/xml; charset=utf-8", Envelope(new XElement(Soap + "Fault",
                        new XElement("faultcode", "soap:Server"), new XElement("faultstring", e.Message))));
                    return;
                }
                Send(ctx, 200, "text/xml; charset=utf-8", Envelope(result));
            }
            catch (Exception e) { Console.Error.WriteLine(e); try { ctx.Response.Abort(); } catch { } }
        }

        static string Envelope(XElement content) =>
            "<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
            new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", content)).ToString(SaveOptions.DisableFormatting);

        static void Send(HttpListenerContext ctx, int status, string type, string text)
        {
            var bytes = new UTF8Encoding(false).GetBytes(text);
            ctx.Response.StatusCode = status; ctx.Response.ContentType = type; ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }
    }
}
