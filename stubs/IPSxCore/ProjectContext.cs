// Stands in for the product's missing core IPSxCore: the global state a project definition fills when it is loaded (global
// variables, indexing types of the loaded project, the culture, the OCR language), the footprint hash and the load errors.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace IPSxCore
{
    /// <summary>The global variables of the running program and its events.</summary>
    public partial class GlobalContext
    {
        public static dynamic Instance { get; set; } = new GlobalContext();
        public static event Action<string, object> Event;

        public Dictionary<string, object> Variables { get; } = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public bool IsScanning { get; set; }
        public bool IsExporting { get; set; }

        /// <summary>Forgets the variables of the project loaded before.</summary>
        public void Initialize() { Variables.Clear(); }

        /// <summary>Puts the system variables a project's expressions read (its name, the user's) into the variables.</summary>
        public void SetSystemVariables()
        {
            Variables["System.ProjectName"] = SystemVariables.ProjectName;
            Variables["System.UserName"] = SystemVariables.UserName;
        }

        /// <summary>Tells the listeners of Event (views, panels) that something happened, e.g. "refresh" with the project.</summary>
        public static void SendEvent(string name, object argument) { Event?.Invoke(name, argument); }
    }

    public partial class Crypto
    {
        /// <summary>SHA-256 of the text's UTF-8 bytes, as hex: the footprint that tells whether a definition changed.</summary>
        public static string Hash(string text)
        {
            using (var sha = SHA256.Create())
            {
                var sb = new StringBuilder();
                foreach (var b in sha.ComputeHash(Encoding.UTF8.GetBytes(text ?? ""))) sb.Append(b.ToString("x2"));
                return sb.ToString();
            }
        }
    }

    public partial class Culture
    {
        public Culture(string code) : this(code, CultureInfo.GetCultureInfo(code)) { }
        public Culture(string code, CultureInfo info) { Code = code; Info = info; }
        /// <summary>The culture of the loaded project, which field values are shown and parsed in.</summary>
        public static Culture Current { get; set; }

        /// <summary>The culture of that code (e.g. "de-DE"); null for a code that names none.</summary>
        public static Culture FindByCode(string code)
        {
            if (string.IsNullOrEmpty(code)) return null;
            try { return new Culture(code); }
            catch (CultureNotFoundException) { return null; }
        }
    }

    public partial class IndexingType
    {
        public IndexingType() { Fields = new FieldDescriptorCollection(); }
        public IndexingType(string name) : this() { Name = name; DisplayName = name; }
    }

    public partial class TypesContext
    {
        /// <summary>The batch, document or page types of the loaded project; the field-entry panel and the naming dialogs list the batch and document ones.</summary>
        public static void SetIndexingTypes(int itemType, List<IndexingType> types)
        {
            if (itemType == ItemType.Batch) BatchTypes = types;
            else if (itemType == ItemType.Document) DocumentTypes = types;
            else if (itemType == ItemType.Page) PageTypes = types;
        }
    }

    public partial class IndexingTypeCollection
    {
        /// <summary>Forgets the default batch and document types of the project unloaded.</summary>
        public static void ClearDefault() { DefaultBatchType = null; DefaultDocumentType = null; }
    }

    public partial class DataSourceContext
    {
        public static dynamic Instance { get; set; } = new DataSourceContext();
        /// <summary>The expression helper the data sources of the loaded project evaluate with.</summary>
        public dynamic ExpressionHelper { get; set; }
        /// <summary>The data-source type of that name of the loaded project, null where it has none.</summary>
        public object GetDataSource(string name)
        {
            if (Core.Context == null) return null;
            foreach (dynamic type in (System.Collections.IEnumerable)Core.Context.DataSourceTypes)
                if (string.Equals((string)type.DisplayName, name, StringComparison.OrdinalIgnoreCase)) return type;
            return null;
        }
    }

    /// <summary>The OCR engine's language settings.</summary>
    public partial class IdrsLanguage
    {
        public static dynamic Language { get; set; } = new IdrsLanguage();
        /// <summary>The language recognition starts with: the user interface's.</summary>
        public string PrimaryLanguage { get; set; } = CultureInfo.CurrentUICulture.TwoLetterISOLanguageName;
    }

    public partial class Feature
    {
        /// <summary>A licence check (advanced invoice features): no licence is to be had here, so it grants nothing.</summary>
        public static bool HasInvoiceAdv() { return false; }
    }

    /// <summary>A project file of a format version this program cannot read.</summary>
    public partial class InvalidProjectVersionException : Exception
    {
        public InvalidProjectVersionException(string message) : base(message) { }
    }

    public static partial class SystemVariables
    {
        // the parts of the project tree shown (an edition may hide some); the definitions' readers read all of them when shown
        public static dynamic ShowPages { get; set; } = true;
        public static dynamic ShowBatches { get; set; } = true;
        public static dynamic ShowDocuments { get; set; } = true;
        public static dynamic StrictIndexEvaluation { get; set; } = false;
        public static dynamic StrictIndexValidation { get; set; } = false;
        public static dynamic AllowSplitMergeInViewer { get; set; } = false;
        public static dynamic UserCulture { get; set; } = CultureInfo.CurrentCulture;

        /// <summary>A project's name: the name of the folder its project.ipsx lies in.</summary>
        public static string GetProjectName(string filePath)
        {
            return string.IsNullOrEmpty(filePath) ? null : Path.GetFileName(Path.GetDirectoryName(Path.GetFullPath(filePath)));
        }

        /// <summary>The folder of the current project.</summary>
        public static string GetProjectDirectory() { return ProjectDirectory; }

        /// <summary>Puts back the variables a project's parameters set, before the next project is loaded.</summary>
        public static void Reset()
        {
            BinarizationSmoothing = BinarizationAdvanced = ScanAfterValidation = FastMode = FieldsPanelRefresh = false;
            StrictIndexEvaluation = StrictIndexValidation = AllowSplitMergeInViewer = ShowOperationsInNavigation = false;
            StreamThumbnails = ThumbnailsRendering = NoThumbnails = DisableRefactorInDesign = EnableDragAndDropOnFields = false;
            ShowLogs = SideName = SideIcon = ShowRename = ResetTypeOnSplit = ResetFieldsOnSplit = ResetTargetOnMerge = false;
            CacheDataSource = SelectText = DeleteBatchOnExport = AutoSelect = RemoveTabs = AlwaysBinarize = false;
            AutoRotateAllImages = ImageSplitMultipageSeparation = CollisionHandlingAppend = false;
            ExportAll = ExportValueNotKey = DateVariablesAsString = DisableEnhancedNaming = UsePhantomJsPdfConverter = false;
            SkipInvalidImages = DottedLineHighlights = false;
            BinarizationThreshold = 0; FingerPrintTimeOut = 0; FingerPrintConfidence = 0; InputFileTimeout = 0;
            PdfConverterExe = null;
        }
    }

    public partial class Node
    {
        /// <summary>The root of the captured tree.</summary>
        public static dynamic Master { get; set; } = new Node("Master");
        public int ChildCount { get { return Children.Count; } }
        public void Clear() { Children.Clear(); }
    }
}
