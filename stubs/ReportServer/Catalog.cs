// Stand-in for a report server (not the real one): the in-memory catalog of folders, reports and
// shared data sources behind Program.cs, and the report service calls it answers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace ReportServer
{
    class Item
    {
        public string Path, Type;
        public byte[] Definition;   // a report's RDL as it was given
        public XDocument Rdl;
        public XElement Connection; // a shared data source's ConnectionProperties
    }

    class Catalog
    {
        public static readonly XNamespace Ns = "http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices";
        Dictionary<string, Item> items = new Dictionary<string, Item>(StringComparer.OrdinalIgnoreCase) { { "/", new Item { Path = "/", Type = "Folder" } } };
        readonly Dictionary<string, List<Action>> batches = new Dictionary<string, List<Action>>();

        public XElement Call(string method, XElement call, string batchId)
        {
            string P(string name) => call.Elements().FirstOrDefault(e => e.Name.LocalName == name)?.Value;
            var result = new XElement(Ns + (method + "Response"));
            switch (method)
            {
                case "ListChildren":
                    result.Add(new XElement(Ns + "CatalogItems", ListChildren(P("Item"), P("Recursive") == "true")));
                    break;
                case "GetReportDefinition":
                    result.Add(new XElement(Ns + "Definition", Convert.ToBase64String(Get(P("Report"), "Report").Definition)));
                    break;
                case "GetItemDataSources":
                    result.Add(new XElement(Ns + "DataSources", DataSources(Get(P("Item"), "Report"))));
                    break;
                case "GetDataSourceContents":
                    result.Add(Definition(Get(P("DataSource"), "DataSource").Connection, "Definition"));
                    break;
                // CreateFolder reads only Folder and Parent and ignores any Properties argument
                // the report service accepts.
                case "CreateFolder":
                    string folder = P("Folder"), parent = P("Parent");
                    Run(batchId, () => Add(Child(parent, folder), new Item { Type = "Folder" }, false));
                    break;
                // CreateReport ignores the Properties argument and always answers with an empty
                // response. ReportService2005 returns the warnings found in the definition.
                case "CreateReport":
                    var definition = Convert.FromBase64String(P("Definition") ?? "");
                    XDocument rdl;
                    try { rdl = XDocument.Load(new MemoryStream(definition)); }
                    catch (Exception e) { throw new Exception("The report definition is not valid: " + e.Message); }
                    string report = P("Report"), reportParent = P("Parent");
                    bool overwrite = P("Overwrite") == "true";
                    Run(batchId, () => Add(Child(reportParent, report), new Item { Type = "Report", Definition = definition, Rdl = rdl }, overwrite));
                    break;
                case "DeleteItem":
                    string path = P("Item");
                    Run(batchId, () => Delete(path));
                    break;
                case "CreateBatch":
                    var id = Guid.NewGuid().ToString();
                    batches[id] = new List<Action>();
                    result.Add(new XElement(Ns + "BatchID", id));
                    break;
                case "ExecuteBatch":
                    if (batchId == null || !batches.TryGetValue(batchId, out var actions)) throw new Exception("The batch ID is not valid.");
                    batches.Remove(batchId);
                    // A batch runs whole or not at all.
                    var saved = new Dictionary<string, Item>(items, StringComparer.OrdinalIgnoreCase);
                    try { actions.ForEach(a => a()); }
                    catch { items = saved; throw; }
                    break;
                default:
                    throw new NotSupportedException("The report server stand-in does not answer " + method + ".");
            }
            return result;
        }

        /// <summary>Runs the change now, or queues it under the batch until ExecuteBatch.</summary>
        void Run(string batchId, Action action)
        {
            if (batchId == null) { action(); return; }
            if (!batches.TryGetValue(batchId, out var actions)) throw new Exception("The batch ID is not valid.");
            actions.Add(action);
        }

        Item Get(string path, string type)
        {
            if (path == null || !items.TryGetValue(path.Length > 1 ? path.TrimEnd('/') : path, out var item))
                throw new Exception("The item '" + path + "' cannot be found.");
            if (type != null && item.Type != type) throw new Exception("The item '" + path + "' is not a " + type + ".");
            return item;
        }

        static string ParentOf(string path) { int i = path.LastIndexOf('/'); return i <= 0 ? "/" : path.Substring(0, i); }

        string Child(string parent, string name)
        {
            var folder = Get(parent, "Folder");
            // The only characters rejected in a name are "/" and the empty name. A report server
            // also refuses other reserved characters, such as ?, :, ; and *.
            if (string.IsNullOrEmpty(name) || name.Contains("/")) throw new Exception("The name '" + name + "' is not valid.");
            return (folder.Path == "/" ? "" : folder.Path) + "/" + name;
        }

        void Add(string path, Item item, bool overwrite)
        {
            if (items.TryGetValue(path, out var old) && (!overwrite || old.Type != item.Type))
                throw new Exception("The item '" + path + "' already exists.");
            item.Path = path;
            items[path] = item;
        }

        void Delete(string path)
        {
            var item = Get(path, null);
            if (item.Path == "/") throw new Exception("The root folder cannot be deleted.");
            foreach (var key in items.Keys.Where(k => k.Equals(item.Path, StringComparison.OrdinalIgnoreCase) || k.StartsWith(item.Path + "/", StringComparison.OrdinalIgnoreCase)).ToList())
                items.Remove(key);
        }

        IEnumerable<XElement> ListChildren(string path, bool recursive)
        {
            var folder = Get(path, "Folder");
            string prefix = folder.Path == "/" ? "/" : folder.Path + "/";
            // Each CatalogItem carries only Name, Path and Type. The report service also fills
            // fields such as ID, CreationDate and ModifiedDate.
            return items.Values
                .Where(i => i.Path != "/" && (recursive ? i.Path.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) : ParentOf(i.Path).Equals(folder.Path, StringComparison.OrdinalIgnoreCase)))
                .OrderBy(i => i.Path, StringComparer.OrdinalIgnoreCase)
                .Select(i => new XElement(Ns + "CatalogItem",
                    new XElement(Ns + "Name", i.Path.Substring(i.Path.LastIndexOf('/') + 1)),
                    new XElement(Ns + "Path", i.Path),
                    new XElement(Ns + "Type", i.Type)));
        }

        static string Value(XElement parent, string name) => parent?.Elements().FirstOrDefault(e => e.Name.LocalName == name)?.Value;

        /// <summary>A report's data sources from its RDL: embedded definitions, or references to shared ones.</summary>
        IEnumerable<XElement> DataSources(Item report)
        {
            foreach (var source in report.Rdl.Descendants().Where(e => e.Name.LocalName == "DataSource" && e.Parent?.Name.LocalName == "DataSources"))
            {
                XElement content;
                var reference = Value(source, "DataSourceReference");
                if (reference != null)
                {
                    var target = reference.StartsWith("/") ? reference : (ParentOf(report.Path) == "/" ? "" : ParentOf(report.Path)) + "/" + reference;
                    content = items.TryGetValue(target, out var shared) && shared.Type == "DataSource"
                        ? new XElement(Ns + "DataSourceReference", new XElement(Ns + "Reference", shared.Path))
                        : new XElement(Ns + "InvalidDataSourceReference");
                }
                else content = Definition(source.Elements().FirstOrDefault(e => e.Name.LocalName == "ConnectionProperties"), "DataSourceDefinition");
                yield return new XElement(Ns + "DataSource", new XElement(Ns + "Name", (string)source.Attribute("Name")), content);
            }
        }

        /// <summary>A data source definition from RDL / RDS ConnectionProperties.</summary>
        static XElement Definition(XElement connection, string element)
        {
            string retrieval = Value(connection, "IntegratedSecurity") == "true" ? "Integrated" : Value(connection, "Prompt") != null ? "Prompt" : "None";
            // Only Extension, ConnectString, CredentialRetrieval and WindowsCredentials are
            // filled, and WindowsCredentials is always "false". The report service's definition
            // also carries fields such as Enabled, Prompt and UserName.
            return new XElement(Ns + element,
                new XElement(Ns + "Extension", Value(connection, "DataProvider") ?? Value(connection, "Extension")),
                new XElement(Ns + "ConnectString", Value(connection, "ConnectString")),
                new XElement(Ns + "CredentialRetrieval", retrieval),
                new XElement(Ns + "WindowsCredentials", "false"));
        }

        /// <summary>Loads a folder at start: subfolders, *.rdl reports and *.rds shared data sources.</summary>
        public void Load(string directory, string parent)
        {
            foreach (var sub in Directory.GetDirectories(directory))
            {
                Add(Child(parent, Path.GetFileName(sub)), new Item { Type = "Folder" }, false);
                Load(sub, Child(parent, Path.GetFileName(sub)));
            }
            foreach (var file in Directory.GetFiles(directory, "*.rdl"))
            {
                var definition = File.ReadAllBytes(file);
                Add(Child(parent, Path.GetFileNameWithoutExtension(file)), new Item { Type = "Report", Definition = definition, Rdl = XDocument.Load(new MemoryStream(definition)) }, false);
            }
            foreach (var file in Directory.GetFiles(directory, "*.rds"))
                Add(Child(parent, Path.GetFileNameWithoutExtension(file)),
                    new Item { Type = "DataSource", Connection = XDocument.Load(file).Descendants().FirstOrDefault(e => e.Name.LocalName == "ConnectionProperties") }, false);
        }
    }
}
