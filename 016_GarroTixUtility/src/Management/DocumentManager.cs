using System.Windows.Forms;
using GarroTix.Utility.Documents;

namespace GarroTix.Utility.Management
{
    /// <summary>
    /// Saves documents on behalf of the main window.
    /// </summary>
    public class DocumentManager
    {
        private Form parentWindow;

        public Form ParentWindow
        {
            get { return parentWindow; }
            set { parentWindow = value; }
        }

        public bool Save(ISavableDocument document, DocumentType type)
        {
            return document.Save(type);
        }
    }
}
