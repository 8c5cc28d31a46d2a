using System;
using GarroTix.Utility.Management;

namespace GarroTix.Utility.Documents
{
    /// <summary>
    /// A document window that can be saved or exported (CommandSave, DocumentManager), with the
    /// query and connection it shows.
    /// </summary>
    public interface ISavableDocument
    {
        bool Save(DocumentType type);
        void OnSave(object sender, EventArgs e);
        string MultidimensionalExpression { get; set; }
        string ServerName { get; }
        string DatabaseName { get; }
        string CubeName { get; }
        string LastTab { get; set; }
    }
}
