// Stands in for the product's missing core IPSxCore: types and members written from their callers (bodies of members no job here runs throw NotImplementedException).
using System;
using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;

namespace IPSxCore
{
    public partial class AppEvent
    {
        public dynamic Exception { get; set; }
        /// <summary>The application's answer; false until a handler answers (no login given, the other destinations go on).</summary>
        public object Result { get; set; } = false;
        public bool IsHandled { get; set; }
        public object Sender { get; set; }
        public string Name { get; set; }
    }
    public partial class BatchFieldsDefinition
    {
        public BatchFieldsDefinition(params object[] args) { }
        public dynamic Children { get; set; }
        public dynamic IndexingType { get; set; }
        public dynamic Definition { get; set; }
        public dynamic Parent { get; set; }
    }
    public static partial class Converter
    {
        // The office conversion needs the office engine, which is not installed here: the import refuses the file.
        public static string ConvertWords(string path) { throw new UserException("The document '" + path + "' can't be converted: no office converter is installed"); }
        public static string ConvertCells(string path) { throw new UserException("The workbook '" + path + "' can't be converted: no office converter is installed"); }
        public static string ConvertSlides(string path) { throw new UserException("The presentation '" + path + "' can't be converted: no office converter is installed"); }
    }
    public partial class Core
    {
        public static dynamic Context { get; set; }
    }
    public partial class Crypto
    {
    }
    public partial class CsEventHandler
    {
        public dynamic Target { get; set; }
    }
    public partial class Culture
    {
        /// <summary>The culture of the user's settings (the one new projects start with).</summary>
        public static System.Globalization.CultureInfo GetUserDefaultCulture() { return System.Globalization.CultureInfo.CurrentCulture; }
        public dynamic Code { get; set; }
    }
    public partial class DataSourceContext
    {
    }
    public partial class DocFile
    {
    }
    public partial class ExternalFile
    {
    }
    public partial class Feature
    {
        /// <summary>Licence checks (background processing, a licensed feature): no licence is to be had here, so they grant nothing.</summary>
        public static bool HasBackgroundProcessing() { return false; }
        public static bool IsActivated(object feature) { return false; }
    }
    public partial class FeatureType
    {
        public static dynamic ServerAccess { get; set; }
    }
    public partial class Field
    {
    }
    public partial class FieldCollection : List<Field>
    {
    }
    public partial class FieldDescriptor
    {
        /// <summary>The number of columns of a table field.</summary>
        public int Count { get { return Children == null ? 0 : Children.Count; } }
        /// <summary>True when the field's list offers key/value pairs (a stored key shown by its label).</summary>
        public bool HasKeyValuePairs { get { return _values != null && _values.Count > 0 && _values[0] is KeyValuePair<string, string>; } }
        private ObservableCollectionEx<object> _values;
        /// <summary>The values the field's list offers, filled when the field's values are updated.</summary>
        public virtual ObservableCollectionEx<object> GetValues() { return _values ?? (_values = new ObservableCollectionEx<object>()); }
        public bool IsMultiValues { get; set; }
        public bool IsMultiLines { get; set; }
    }
    public partial class FieldType
    {
    }
    public static partial class FileIO
    {
        public static dynamic CopyFile(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Folder : ItemWithFields
    {
        public new Item Parent { get { return base.Parent as Item; } set { base.Parent = value; } }
        public dynamic OutputPath { get; set; }
    }
    public partial class GlobalContext
    {
        public static dynamic IsWatchedFolder { get; set; }
    }
    public partial class HierarchicalData
    {
        public dynamic HasError { get; set; }
        /// <summary>Tells the views bound to the item that it changed after an edit, so that they show all its values again.</summary>
        public virtual void Update() { OnPropertyChanged(string.Empty); }
    }
    public partial class HierarchicalDataCollection<T>
    {
    }
    public partial class HistoryLogEntry
    {
        public dynamic ActivityRef { get; set; }
        public dynamic UserRef { get; set; }
        public dynamic UserName { get; set; }
        public dynamic Start { get; set; }
        public dynamic Status { get; set; }
        public dynamic Comment { get; set; }
    }
    public partial interface IContext
    {
    }
    public partial interface IHierarchicalData
    {
    }
    public partial class IInterprocessCounter
    {
    }
    public partial class IPSxCore
    {
    }
    public partial class IPluginContext
    {
        public StreamContext Stream { get; set; }
        public dynamic ValuesProvider { get; set; }
    }
    public partial class IService
    {
    }
    public partial class IdrsLanguage
    {
    }
    /// <summary>The progress window shown while a long task (e.g. exporting projects) runs: its text, a bar and a Cancel button.</summary>
    public partial class IdrsProgressWindow
    {
        public static dynamic Instance { get; set; }
        private object _window;   // a WPF Window, held untyped so that the class loads where WPF can't run
        public bool IsVisible { get { return ((System.Windows.Window)_window).IsVisible; } }
        public static void Show(string title, string text, Action cancel, object owner, int maximum, bool canCancel, bool isIndeterminate)
        {
            var panel = new System.Windows.Controls.StackPanel { Margin = new System.Windows.Thickness(10) };
            panel.Children.Add(new System.Windows.Controls.TextBlock { Text = text });
            panel.Children.Add(new System.Windows.Controls.ProgressBar { Maximum = maximum, IsIndeterminate = isIndeterminate, Height = 16 });
            var button = new System.Windows.Controls.Button { Content = WPFLocalizeExtension.Engine.Babl.GetString("Cancel"), IsEnabled = canCancel && cancel != null };
            button.Click += (s, e) => cancel();
            panel.Children.Add(button);
            var window = new System.Windows.Window { Title = title, Content = panel, Owner = owner as System.Windows.Window, SizeToContent = System.Windows.SizeToContent.WidthAndHeight };
            Instance = new IdrsProgressWindow { _window = window };
            window.Show();
        }
        /// <summary>The output plug-ins' progress (018): the bar's value and maximum, the text, the caption; callable from any thread.</summary>
        public void Set(double value) { Ui(() => Bar().Value = value); }
        public void Reset(double maximum) { Ui(() => { Bar().Maximum = maximum; Bar().Value = 0; Bar().IsIndeterminate = false; }); }
        public void SetMessage(string text) { Ui(() => ((System.Windows.Controls.TextBlock)((System.Windows.Controls.Panel)((System.Windows.Window)_window).Content).Children[0]).Text = text); }
        public void SetCaption(string caption) { Ui(() => ((System.Windows.Window)_window).Title = caption); }
        private void Ui(Action a) { ((System.Windows.Window)_window).Dispatcher.Invoke(a); }
        private dynamic Bar() { return ((System.Windows.Controls.Panel)((System.Windows.Window)_window).Content).Children[1]; }
        /// <summary>Closes the window shown last; callable from any thread.</summary>
        public static void Close()
        {
            IdrsProgressWindow shown = Instance;
            Instance = null;
            if (shown != null) ((System.Windows.Window)shown._window).Dispatcher.Invoke(() => ((System.Windows.Window)shown._window).Close());
        }
    }
    public partial class IgnoreException : Exception
    {
        public IgnoreException(string message) : base(message) { }
    }
    public partial class Image
    {
        public dynamic IsOriginal { get; set; }
    }
    public partial class ImageDefinition : HierarchicalData
    {
    }
    public partial class ImageDefinitionCollection : HierarchicalDataCollection<ImageDefinition>
    {
    }
    public partial class IndexingDefinition : HierarchicalData
    {
    }
    public partial class IndexingType
    {
        public dynamic Fields { get; set; }
    }
    public partial class IndexingTypeCollection
    {
        public static dynamic DocumentTypes { get; set; }
        public static dynamic DefaultBatchType { get; set; }
        public static dynamic DefaultDocumentType { get; set; }
    }
    public partial class InterprocessCounter : IInterprocessCounter
    {
    }
    public partial class InvalidProjectVersionException : Exception
    {
    }
    public partial class Item : HierarchicalData
    {
        public static dynamic Serialization { get; set; }
        public Node Node { get; set; }
        /// <summary>The item's name is its node's (its own only while it has no node).</summary>
        public override string Name { get { return Node != null ? Node.Name : base.Name; } set { if (Node != null) Node.Name = value; else base.Name = value; } }
    }
    public partial class ItemType
    {
        public const int Document = 12;
        public const int Batch = 11;
    }
    public partial class ItemWithFields : Item
    {
        public dynamic Fields { get; set; }
        public dynamic Kind { get; set; }
    }
    public partial class LockData
    {
        /// <summary>Reads a batch lock file, which holds the id of the user who owns the lock; false if there is none or it can't be read.</summary>
        public virtual bool Read(string lockFile, object context)
        {
            IsOwned = false;
            Owner = Guid.Empty;
            Guid owner;
            try
            {
                if (!System.IO.File.Exists(lockFile) || !Guid.TryParse(System.IO.File.ReadAllText(lockFile).Trim(), out owner))
                    return false;
            }
            catch (System.IO.IOException) { return false; }
            Owner = owner;
            IsOwned = owner != Guid.Empty;
            return true;
        }
        public dynamic IsOwned { get; set; }
        public dynamic Owner { get; set; }
    }
    public static partial class Log
    {
        public static LogLevel LogLevel { get; set; } = LogLevel.Normal;
    }
    public enum LogLevel { Error, High, Normal }
    public partial class Node
    {
        public dynamic Type { get; set; }
        public dynamic Parent { get; set; }
        public dynamic Item { get; set; }
        public static dynamic Pending { get; set; }
        public List<Node> Children { get; set; } = new List<Node>();
        public bool IsDeleted { get; set; }
        public ImageSide Side { get; set; } = ImageSide.None;
        /// <summary>Whether the node's name was given by the user (Rename, not generated), so that an export keeps it whole.</summary>
        public bool HasFixedName() { return _hasFixedName; }
        private bool _hasFixedName;
    }
    public partial class ObservableCollectionEx<T> : System.Collections.ObjectModel.ObservableCollection<T>
    {
    }
    public partial class OcrSettings
    {
        public static dynamic UserLanguage { get; set; }
        public static dynamic ProjectLanguage { get; set; }
    }
    public partial class OutputFormat
    {
        public dynamic Id { get; set; }
    }
    public partial class Page
    {
        public dynamic IsAttached { get; set; }
    }
    public partial class PageCollection : IDRSNET.IPageSet
    {
    }
    public partial class PageFieldsDefinition
    {
        public PageFieldsDefinition(params object[] args) { }
        public dynamic Children { get; set; }
        public dynamic IndexingType { get; set; }
        public dynamic Parent { get; set; }
    }
    public partial class Parameters
    {
        public static dynamic Write(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Read(params object[] args) { throw new NotImplementedException(); }
        public static dynamic FindParameter(params object[] args) { throw new NotImplementedException(); }
        public static dynamic AddParameter(params object[] args) { throw new NotImplementedException(); }
        public static dynamic RemoveParameter(params object[] args) { throw new NotImplementedException(); }
        public static dynamic GetParameter(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Move(params object[] args) { throw new NotImplementedException(); }
        public static dynamic IndexOf(params object[] args) { throw new NotImplementedException(); }
        public static dynamic ContainsParameter(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Plugin
    {
        public virtual dynamic ShowCancel(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SendException(params object[] args) { throw new NotImplementedException(); }
        public static PluginApplication Application { get; set; }
    }
    public partial class PluginApplication
    {
        public event Action<AppEvent> Event;
    }
    public partial class PluginFactory
    {
    }
    public partial class Processes
    {
        public static dynamic Instance { get; set; }
    }
    public partial class Progress
    {
        /// <summary>The file being made or sent (its name) and its page, as the progress display shows them.</summary>
        public static string PageName { get; private set; }
        public static int PageIndex { get; private set; }
        public static void SetPageIndex(string name, int index) { PageName = name; PageIndex = index; }
        /// <summary>The phase the work reported last (Created: a file of the output is made).</summary>
        public static ProgressPhase? Phase { get; private set; }
        public static void Notify(ProgressPhase phase) { Phase = phase; }
    }
    public partial class ProjectClient
    {
        public const int BlockSize = 64 * 1024;
    }
    public partial class ScanningContext
    {
        public dynamic DirectoryName { get; set; }
    }
    public partial class ScriptType
    {
        public dynamic Path { get; set; }
    }
    public partial class ScriptTypes
    {
        public static dynamic Write(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Read(params object[] args) { throw new NotImplementedException(); }
    }
    public static partial class SecurityManager
    {
    }
    public partial class Serialization
    {
        public static dynamic WriteToDisk { get; set; }
    }
    public partial class Settings
    {
    }
    public partial class Statistics
    {
    }
    public partial class Storage
    {
        public static dynamic UpdatePaths(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class StreamContext
    {
        public StreamGlobal Global { get; set; } = new StreamGlobal();
    }
    public partial class StreamGlobal
    {
        public Page Page { get; set; }
    }
    public partial class Summary
    {
        /// <summary>How many files the run's destinations have created, and the addresses of those created (each once).</summary>
        public int CreatedFiles { get; set; }
        public List<string> CreatedUrls { get; } = new List<string>();
        public void AddCreatedUrl(string url) { if (!CreatedUrls.Contains(url)) CreatedUrls.Add(url); }
    }
    public static partial class SystemVariables
    {
        public static dynamic UseJalnevoServer { get; set; }
        public static dynamic ProjectId { get; set; }
        public static dynamic CacheRootDirectory { get; set; }
        public static dynamic CacheDirectory { get; set; }
        public static dynamic ScanAfterValidation { get; set; }
        public static dynamic ShowOperationsInNavigation { get; set; }
        public static dynamic FastMode { get; set; }
        public static dynamic FieldsPanelRefresh { get; set; }
        public static dynamic StreamThumbnails { get; set; }
        public static dynamic ThumbnailsRendering { get; set; }
        public static dynamic NoThumbnails { get; set; }
        public static dynamic DisableRefactorInDesign { get; set; }
        public static dynamic EnableDragAndDropOnFields { get; set; }
        public static dynamic ShowLogs { get; set; }
        public static dynamic SideName { get; set; }
        public static dynamic SideIcon { get; set; }
        public static dynamic ShowRename { get; set; }
        public static dynamic ResetTypeOnSplit { get; set; }
        public static dynamic ResetFieldsOnSplit { get; set; }
        public static dynamic ResetTargetOnMerge { get; set; }
        public static dynamic FingerPrintTimeOut { get; set; }
        public static dynamic FingerPrintConfidence { get; set; }
        public static dynamic CacheDataSource { get; set; }
        public static dynamic SelectText { get; set; }
        public static dynamic DeleteBatchOnExport { get; set; }
        public static dynamic AutoSelect { get; set; }
        public static dynamic RemoveTabs { get; set; }
        public static dynamic AutoRotateAllImages { get; set; }
        public static dynamic ImageSplitMultipageSeparation { get; set; }
        public static dynamic CollisionHandlingAppend { get; set; }
        public static dynamic PdfConverterExe { get; set; }
        public static dynamic InputFileTimeout { get; set; }
        public static dynamic OutputImageResolution { get; set; }
        public static dynamic FindFlow(params object[] args) { throw new NotImplementedException(); }
        public static dynamic FindConfig(params object[] args) { throw new NotImplementedException(); }
        public static dynamic ExportValueNotKey { get; set; }
        public static dynamic DateVariablesAsString { get; set; }
        public static dynamic DisableEnhancedNaming { get; set; }
        public static dynamic UsePhantomJsPdfConverter { get; set; }
        public static dynamic SkipInvalidImages { get; set; }
        public static dynamic DottedLineHighlights { get; set; }
        public static dynamic PhantomJsDir { get; set; }
        public static dynamic UserName { get; set; }
        public static string UserDocuments { get; set; } = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
    }
    public partial class TaskManager
    {
        public static int DefaultTasks { get; set; } = 4;
    }
    public partial class TypesContext
    {
        public static dynamic DefaultBatchType { get; set; }
        public static dynamic DefaultDocumentType { get; set; }
    }
    public partial class UserException : Exception
    {
    }
    public partial class UserSettings
    {
        public static UserSettings Current { get; set; } = new UserSettings();
        public dynamic Strings { get; set; }
        public dynamic LastProject { get; set; }
        public string BinarizationSmoothing { get; set; }
        public string BinarizationThreshold { get; set; }
        public dynamic BinarizationAdvanced { get; set; }
        public dynamic ScanAfterValidation { get; set; }
        public dynamic StrictIndexEvaluation { get; set; }
        public dynamic StrictIndexValidation { get; set; }
        public dynamic AllowSplitMergeInViewer { get; set; }
        public dynamic ShowOperationsInNavigation { get; set; }
        public dynamic FastMode { get; set; }
        public dynamic FieldsPanelRefresh { get; set; }
        public dynamic StreamThumbnails { get; set; }
        public dynamic ThumbnailsRendering { get; set; }
        public dynamic NoThumbnails { get; set; }
        public dynamic DisableRefactorInDesign { get; set; }
        public dynamic EnableDragAndDropOnFields { get; set; }
        public dynamic SideName { get; set; }
        public dynamic SideIcon { get; set; }
        public dynamic RulerUnit { get; set; }
    }
    public partial class Zone
    {
        public Zone(params object[] args) { }
        /// <summary>A zone named name, of the kind type (a ZoneType), drawn at rect; parent, when given, takes it (page: the image's page, the first).</summary>
        public Zone(string name, byte type, IDRSNET.CIDRSRect rect, int page = 0, IHierarchicalData parent = null)
        {
            DisplayName = name;
            Type = type;
            BoundingRect = rect;
            if (parent != null) Parent = parent;
        }
        public static dynamic Temporary { get; set; }
        public bool IsTemporary { get; set; }
    }
    public partial class ZoneCollection
    {
        public static dynamic IsImporting { get; set; }
        public static dynamic Version { get; set; }
    }
}
