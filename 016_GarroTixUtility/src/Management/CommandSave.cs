/*
 * Wraps saving a document as an application command: the document and target type are captured at
 * construction, and Execute returns the result of saving with that type.
 */
using GarroTix.Utility.Documents;

namespace GarroTix.Utility.Management
{
    public class CommandSave : IApplicationCommand
    {
        private ISavableDocument document;
        private DocumentType type;

        public CommandSave(ISavableDocument document, DocumentType type)
        {
            this.document = document;
            this.type = type;
        }

        #region IApplicationCommand Members

        public bool Execute()
        {
            return document.Save(type);
        }

        #endregion
    }
}
