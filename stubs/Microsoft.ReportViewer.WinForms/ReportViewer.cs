// Stand-in for the report viewer control: written from the calls the program makes, not the
// maker's library. A report renderer is not rebuilt: the control shows which report it was given
// and the report definition it read (a local file, or GetReportDefinition asked of the report
// server's SOAP service).
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace Microsoft.Reporting.WinForms
{
    public enum ProcessingMode { Local, Remote }

    public class ServerReport
    {
        public Uri ReportServerUrl { get; set; }
        public string ReportPath { get; set; }
    }

    public class LocalReport
    {
        public string ReportPath { get; set; }
    }

    public class ReportViewer : UserControl
    {
        private const string Ns = "http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices";
        private readonly Label _title = new Label { Dock = DockStyle.Top, Height = 40, AutoEllipsis = true };
        private readonly TextBox _definition = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false };

        public ReportViewer()
        {
            Controls.Add(_definition);
            Controls.Add(_title);
        }

        public ProcessingMode ProcessingMode { get; set; }
        public ServerReport ServerReport { get; private set; } = new ServerReport();
        public LocalReport LocalReport { get; private set; } = new LocalReport();

        /// <summary>
        /// RefreshReport here only shows the report's path and the text of its definition, read
        /// from the file or fetched from the report server. The real ReportViewer processes and
        /// renders the report. Any failure is written into the text box in place of the definition.
        /// </summary>
        public void RefreshReport()
        {
            try
            {
                if (ProcessingMode == ProcessingMode.Local)
                {
                    _title.Text = "Local report: " + LocalReport.ReportPath;
                    _definition.Text = File.ReadAllText(LocalReport.ReportPath);
                }
                else
                {
                    _title.Text = "Server report: " + ServerReport.ReportPath + Environment.NewLine + "Report server: " + ServerReport.ReportServerUrl;
                    _definition.Text = FetchDefinition();
                }
            }
            catch (Exception ex)
            {
                _definition.Text = "The report definition could not be read: " + ex.Message;
            }
        }

        private string FetchDefinition()
        {
            string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                + "<GetReportDefinition xmlns=\"" + Ns + "\"><Report>" + System.Security.SecurityElement.Escape(ServerReport.ReportPath) + "</Report></GetReportDefinition></soap:Body></soap:Envelope>";
            using (var wc = new WebClient())
            {
                wc.UseDefaultCredentials = true;
                wc.Headers[HttpRequestHeader.ContentType] = "text/xml; charset=utf-8";
                wc.Headers["SOAPAction"] = Ns + "/GetReportDefinition";
                string url = ServerReport.ReportServerUrl.ToString().TrimEnd('/') + "/ReportService2005.asmx";
                var doc = new XmlDocument();
                doc.LoadXml(Encoding.UTF8.GetString(wc.UploadData(url, Encoding.UTF8.GetBytes(body))));
                XmlNode def = doc.GetElementsByTagName("Definition", Ns)[0];
                return def == null ? "" : Encoding.UTF8.GetString(Convert.FromBase64String(def.InnerText));
            }
        }
    }
}
