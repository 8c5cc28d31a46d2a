/*
 * Holds a recovery entry for one file path. Load keeps the path itself as Location, which ToString
 * also returns. It splits the path into the file name without its extension and the full path of
 * the containing directory.
 */
using System;

namespace GarroTix.Utility.Recovery
{
    public class RecoveryDashboard : IRecoveryItem
    {
        private string location;

        private string name;
        private string folder;

        public RecoveryDashboard()
        { }

        public RecoveryDashboard(string location)
        {
            Load(location);
        }

        public void Load(string location)
        {
            System.IO.FileInfo fi = new System.IO.FileInfo(location);
            if (fi != null)
            {
                this.location = location;
                // Replace removes every occurrence of the extension text, so "a.cfg.cfg" with
                // extension ".cfg" becomes "a", not "a.cfg".
                this.name = string.IsNullOrEmpty(fi.Extension) ? fi.Name : fi.Name.Replace(fi.Extension, "");
                this.folder = fi.Directory.FullName;
            }
        }

        public string Location
        {
            get { return location; }
            set { location = value; }
        }

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public string Folder
        {
            get { return folder; }
            set { folder = value; }
        }

        public override string ToString()
        {
            return location;
        }
    }
}
