using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn
{
    #region Status Events Enumerations

    /// <summary>
    /// Return value of a begin data addin event to handle bank page detection
    /// </summary>
    /// <remarks>Only for Data Component usage</remarks>
    [Guid("B65F9521-1627-4ed6-BB80-448BB8F62E91")]
    [CLSCompliant(true)]
    public enum EBlankPageDetectionResult : int
    {
        /// <summary>
        /// Blank page detection ok, page does not seem to be empty
        /// </summary>
        eNoBlankPage = 0, //< blank page detection ok, page isn't empty
        /// <summary>
        /// Blank page detection ok, page seems to be empty
        /// </summary>
        eBlankPage = 1, //< blank page detection ok, page is empty
        /// <summary>
        /// No configuration for blank page was found in page (not configured)
        /// </summary>
        eNoConfiguration = 2
    }

    /// <summary>
    /// Return value of constraints directly returning a generating result.
    /// </summary>
    /// <remarks>Only for Data Component usage</remarks>
    [Guid("48062345-0AA8-4513-A76E-9DE60E01F944")]
    public enum EGeneratingConstraintReturnValue : int
    {
        /// <summary>
        /// No action to take after execution
        /// </summary>
        DoNothing = 0,
        /// <summary>
        /// Set all fields to extraced after execution of constraint
        /// </summary>
        SetAllFieldsToExtracted = 1,
        /// <summary>
        /// Set all fields to checked after execution of constraint
        /// </summary>
        SetAllFieldsToChecked = 2
    }

    /// <summary>
    /// Return value of constraints directly returning a validation result.
    /// </summary>
    /// <remarks>Only for Data Component usage</remarks>
    [Guid("4B44B4D3-7661-4E1F-8077-B50FED5F0D26")]
    public enum EValidatingConstraintReturnValue : int
    {
        /// <summary>
        /// Validation failed
        /// </summary>
        ValidationFailed = 1,
        /// <summary>
        /// Validation OK
        /// </summary>
        ValidationOK = 2
    }

    #endregion

    #region Type Enumerations
    /// <summary>
    /// Start modes for Processor. Used by AddIn Manager.
    /// </summary>
    [Guid("9DC3A2A0-928B-4b96-A84B-C809C0D2DA67")]
    [CLSCompliant(true)]
    public enum EAddInStartMode : int
    {
        /// <summary>
        /// Used for normal production mode
        /// </summary>
        Default = 1,
        /// <summary>
        /// Used for special debugging. Linked VS.Net IDE is activated when attaching the debugger!
        /// </summary>
        SpecialDebugging = 2,
        // spellings of the add-in manager (054)
        StartupMode_Designer = Default,
        eDebug = SpecialDebugging
    }

    /// <summary>
    /// Type of a constraint
    /// </summary>
    [Guid("D2377B97-B52F-4788-8CD7-A2504AA9D570")]
    public enum EConstraintType : int
    {
        /// <summary>
        /// Constraint validating field contents
        /// </summary>
        ValidatingConstraint = 0,
        /// <summary>
        /// Constraint generating field contents
        /// </summary>
        GeneratingConstraint = 1
    }

    /// <summary>
    /// Type of supported data handlers
    /// </summary>
    [Guid("9BB4E192-451E-4B3A-A45D-FA1B52DA5FAD")]
    public enum EDataHandlerType : int
    {
        /// <summary>
        /// Handler for fields
        /// </summary>
        Field = 1,
        /// <summary>
        /// Handler for document templates
        /// </summary>
        DocumentTemplate = 2,
        /// <summary>
        /// Handler for documents
        /// </summary>
        Document = 3,
        /// <summary>
        /// Handler for pages
        /// </summary>
        Page = 4,
        /// <summary>
        /// Handler for super documents
        /// </summary>
        SuperDoc = 5,
        // spellings of the add-in manager (054) and the IDE plug-in (004)
        etDocument = Document,
        etTemplate = DocumentTemplate,
        e_Document = Document,
        e_DocumentTemplate = DocumentTemplate,
        e_PageGlobal = Page,
        e_RegionTemplate = Field,
        e_SuperDoc = SuperDoc,
        /// <summary>
        /// Documents of the DVCI extraction interface (054): handled by the handler without identifier
        /// </summary>
        etDocumentCIxtractInterface = 6
    }

    #endregion
}

namespace Zendelor.AddIn.AddInManager
{
    #region AddInManager Enumerations

    /// <summary>
    /// Programming language in which an addin was written.
    /// </summary>
    [Guid("459A7800-688C-4c8f-A853-E6B6BD59B422")]
    public enum EAddInLanguage : int
    {
        /// <summary>
        /// Reserved for VB addins
        /// </summary>
        VB = 1,
        /// <summary>
        /// Configured for C# addins
        /// </summary>
        CSharp = 2,
        // spelling of the add-in manager (054)
        VisualBasic = VB
    }


    /// <summary>
    /// Type of addins
    /// </summary>
    [Guid("F44E6541-943E-49FE-9D79-151A72EAC0A8")]
    public enum EAddInType : int
    {
        /// <summary>
        /// DataScript Addin
        /// </summary>
        DataScript = 1,
        /// <summary>
        /// Import Addin
        /// </summary>
        Import = 2,
        /// <summary>
        /// Checking Addin
        /// </summary>
        Verify = 4,
        /// <summary>
        /// Export Addin
        /// </summary> 
        Export = 5,
        // spellings of the add-in manager (054) and the IDE plug-in (004); script: the import worker's script
        // channel, file management: the export, document handling: the verifier
        etDataScript = DataScript,
        aitDataScriptAddIn = DataScript,
        EAddInTypeVALIDATION = DataScript,
        etImport = Import,
        EAddInTypeIMPORT = Import,
        ImportAddIn = Import,
        etVerify = Verify,
        EAddInTypeDOCHANDLING = Verify,
        VerifyAddIn = Verify,
        etExport = Export,
        EAddInTypeFILEMANAGEMENT = Export,
        ExportAddIn = Export
    }

    /// <summary>
    /// Type of supported component handlers
    /// </summary>
    [Guid("08F3D0B3-DB0C-4097-9277-58FE0F696A1D")]
    public enum EComponentHandlerType : int
    {
        /// <summary>
        /// Handler for Import component Addins
        /// </summary>
        Import = 1,
        /// <summary>
        /// Handler for checking component Addins
        /// </summary>
        Verify = 3,
        /// <summary>
        /// Handler for export component Addins
        /// </summary> 
        Export = 4,
        // spellings of the add-in manager (054)
        etImport = Import,
        ECompHandlerSCRIPT = Import,
        etVerify = Verify,
        ECompHandlerDOCHANDLING = Verify,
        etExport = Export,
        ECompHandlerFILEMANAGEMENT = Export
    }

    /// <summary>
    /// Return value of cosntraints returning results directly.
    /// </summary>
    /// <remarks>Only for script Addin usage</remarks>
    [Guid("5BBEF3FF-7926-4366-93CF-F6FC3DBD8B32")]
    public enum EConstraintReturnValue : int
    {
        /// <summary>
        /// No action to take after execution
        /// </summary>
        DoNothing = 0,
        /// <summary>
        /// Validation failed
        /// </summary>
        ValidationFailed = 1,
        /// <summary>
        /// Validation OK
        /// </summary>
        ValidationOK = 2
    }

    #endregion
}
