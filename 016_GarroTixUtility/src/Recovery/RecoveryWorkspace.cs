/*
 * Loads a project XML file and reads the name and location of its Project element. It collects the
 * *.dashboard-cfg files under the location's Workspace.Dashboards folder as dashboards to recover.
 * AddRecoveredDashboardNode records each recovered dashboard as a QueryDashBoard element under the
 * named Solution's Dashboards node. When no Solution has that name, it first creates one with its
 * default children. All edits change only the in-memory document, so WriteProject must be called
 * afterwards to save them over the project file.
 */
using System.Xml;
using System.IO;

namespace GarroTix.Utility.Recovery
{
    public class RecoveryWorkspace : IRecoveryItem
    {

        private string rootFolder;

        private string projectFile;
        private XmlDocument doc;
        private string name;
        private string location = null;
        /// <summary>
        /// Stays null when the Project element is absent or the Workspace.Dashboards folder does
        /// not exist.
        /// </summary>
        private RecoveryDashboards dashboards;

        public RecoveryWorkspace(string projectFile)
        {
            Load(projectFile);
        }

        public void Load(string projectFile)
        {
            FileInfo fi = new FileInfo(projectFile);
            this.projectFile = projectFile;
            this.rootFolder = fi.Directory.FullName;

            doc = new XmlDocument();
            // With no resolver, external resources referenced by the project file, such as DTDs,
            // are not fetched while loading.
            doc.XmlResolver = null;
            doc.Load(projectFile);
            XmlNode nodeProject = doc.SelectSingleNode("//Project");
            if (nodeProject != null)
            {
                // Both name and location must be present on the Project element, since the
                // attribute indexer gives null for a missing one.
                name = nodeProject.Attributes["name"].Value;
                location = nodeProject.Attributes["location"].Value;
                // The path is joined with a backslash, so location C:\Proj gives
                // C:\Proj\Workspace.Dashboards.
                if (Directory.Exists(string.Format("{0}\\{1}", location, "Workspace.Dashboards")))
                {
                    dashboards = new RecoveryDashboards(Directory.GetFiles(string.Format("{0}\\{1}\\", location, "Workspace.Dashboards"), "*.dashboard-cfg"));
                }
            }

        }


        public string Name
        {
            get { return name; }
        }

        public string Location
        {
            get { return location; }
        }

        public RecoveryDashboards DashboardsToRecover
        {
            get
            {
                return dashboards;

            }
        }

        public void AddRecoveredDashboardNode(string solutionName, string dashName)
        {
            // ensure Solution existance
            this.EnsureSolutionExistance(solutionName);
            XmlNode nodeDashboards = GetDashboardsNode(solutionName);
            // A Solution that already existed must contain a Dashboards child, because
            // nodeDashboards is the parent used here.
            XmlNode nodeQD = this.AppendChild(nodeDashboards, "QueryDashBoard");
            this.AppendAttribute(nodeQD, "name", dashName);
        }


        private XmlNode EnsureSolutionExistance(string name)
        {
            XmlNode nodeSolution = this.GetSolutionNode(name);
            if (nodeSolution == null)
                nodeSolution = this.CreateSolutionNode(name);
            return nodeSolution;
        }

        private XmlNode GetSolutionNode(string name)
        {
            // A null name matches an empty name attribute, which AppendAttribute writes for a null
            // value.
            string wanted = name ?? "";
            // The first matching Solution in document order is returned, so any later Solution
            // with the same name is never reached.
            foreach (XmlNode node in doc.SelectNodes("//Project/Solutions/Solution"))
            {
                XmlAttribute attr = node.Attributes["name"];
                if (attr != null && attr.Value == wanted)
                    return node;
            }
            return null;
        }

        private XmlNode GetDashboardsNode(string solutionName)
        {
            XmlNode nodeSolution = this.GetSolutionNode(solutionName);
            return nodeSolution == null ? null : nodeSolution.SelectSingleNode("Dashboards");
        }

        private XmlNode CreateSolutionNode(string name)
        {
            // The new Solution is appended as the last child of the Project/Solutions element,
            // which must already exist.
            XmlNode nodeSolutions = this.GetNode("//Project/Solutions");
            XmlNode nodeSolution = this.AppendChild(nodeSolutions, "Solution");
            this.AppendAttribute(nodeSolution, "name", name);
            this.AppendAttribute(nodeSolution, "description", "");

            XmlNode nodeServer = this.AppendChild(nodeSolution, "Server");
            this.AppendAttribute(nodeServer, "name", "DB");

            XmlNode nodeDatabase = this.AppendChild(nodeSolution, "Database");
            this.AppendAttribute(nodeDatabase, "name", "DB");

            XmlNode nodeCube = this.AppendChild(nodeSolution, "Cube");
            this.AppendAttribute(nodeCube, "name", "DB");

            this.AppendChild(nodeSolution, "Designers");
            this.AppendChild(nodeSolution, "Editors");
            this.AppendChild(nodeSolution, "Dashboards");
            // The node is looked up again by name and matches the attribute just written, since a
            // null name was written as an empty value.
            return this.GetSolutionNode(name);
        }

        private XmlNode AppendChild(XmlNode parent, string name)
        {
            XmlNode child = doc.CreateElement(name);
            parent.AppendChild(child);
            return child;
        }

        private void AppendAttribute(XmlNode node, string name, string value)
        {
            XmlAttribute attr = doc.CreateAttribute(name);
            if (value != null)
                attr.Value = value;
            node.Attributes.Append(attr);
        }

        private XmlNode GetNode(string xPath)
        {
            return doc.SelectSingleNode(xPath);
        }

        public void WriteProject()
        {
            // Overwrites the file the workspace was loaded from, including every Solution and
            // QueryDashBoard node added since Load.
            doc.Save(this.projectFile);
        }


    }
}
