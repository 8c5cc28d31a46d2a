namespace GarroTix.Utility.Management
{
    /// <summary>
    /// The form a document is saved or exported in (ISavableDocument.Save).
    /// </summary>
    public enum DocumentType
    {
        MiniGraph,
        RDL,
        SaveAsMDX,
        Report,
        ExportExcel,
        XLSX,
        MDox,
        MDynamicDoc,
        RDLX_Table
    }
}
