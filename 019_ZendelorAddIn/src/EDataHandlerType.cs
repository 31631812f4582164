namespace Zendelor.AddIn
{
    /// <summary>
    /// Enumeration for types of DataHandler-Events
    /// </summary>
    public enum EDataHandlerType
    {
        /// <summary>
        /// Field Add-In
        /// </summary>
        Field = 1,

        /// <summary>
        /// Document template Add-In
        /// </summary>
        DocumentTemplate = 2,

        /// <summary>
        /// Document Add-In
        /// </summary>
        Document = 3,

        /// <summary>
        /// Page Add-In
        /// </summary>
        Page = 4,

        /// <summary>
        /// Superdoc Add-In
        /// </summary>
        SuperDoc = 5,

        // Spellings of the data-script runtime (014); the page handler takes the page recognition events.
        HT_DOCUMENTTEMPLATE = DocumentTemplate,
        HT_DOCUMENT = Document,
        HT_ADDINMANAGER = Page,
        // spellings of the IDE plug-in (004)
        e_Document = Document,
        e_DocumentTemplate = DocumentTemplate,
        DocumentTemplateHandler = DocumentTemplate,
        e_PageGlobal = Page,
        e_RegionTemplate = Field,
        e_SuperDoc = SuperDoc
    }
}
