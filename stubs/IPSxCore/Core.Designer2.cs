// Stands in for the product core IPSxCore: the designer-side members that the project designer (026) calls, written from its calls (the designer runs only on Windows; members hold values, methods no job here runs throw).
using System;
using IPSxCore;

namespace IPSxCore
{
    public partial class ChangeCollection
    {
    }
    public partial class Core
    {
        public static dynamic Validate(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Culture
    {
        public dynamic Info { get; set; }
    }
    public partial class Document
    {
    }
    public partial class FeatureType
    {
        public static dynamic EditLogical { get; set; }
    }
    public partial class Field
    {
        public dynamic AddFields(params object[] args) { throw new NotImplementedException(); }
        public dynamic Clear(params object[] args) { throw new NotImplementedException(); }
        public dynamic CurrentFields { get; set; }
        public dynamic DeleteFields(params object[] args) { throw new NotImplementedException(); }
        public dynamic ErrorMessage { get; set; }
        public dynamic FieldCount { get; set; }
        public dynamic FieldIndex { get; set; }
        public dynamic Fields { get; set; }
        public dynamic HasValue { get; set; }
        public dynamic Image { get; set; }
        public dynamic IsDeleted { get; set; }
        public bool IsEditable { get; set; }
        public dynamic IsIgnoringValidation { get; set; }
        public dynamic IsNegative { get; set; }
        public dynamic IsSelected { get; set; }
        public dynamic IsValid { get; set; }
        public dynamic Location { get; set; }
        public dynamic OverruleValidation(params object[] args) { throw new NotImplementedException(); }
        public dynamic ParentField { get; set; }
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        public dynamic SetDependencies(params object[] args) { throw new NotImplementedException(); }
        public dynamic SetLocation(params object[] args) { throw new NotImplementedException(); }
        public dynamic SetUserValue(params object[] args) { throw new NotImplementedException(); }
        public dynamic UpdateValues(params object[] args) { throw new NotImplementedException(); }
        public dynamic ValueAsBool { get; set; }
    }
    public partial class FieldCollection
    {
        public dynamic CopyToGlobalVariables(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class FieldDescriptor
    {
        public dynamic Description { get; set; }
        public dynamic DisplayName { get; set; }
        public dynamic Formula { get; set; }
        public dynamic HasDataSource { get; set; }
        public dynamic HasDescription { get; set; }
        public dynamic HasHistory { get; set; }
        public dynamic IsEditExternalData { get; set; }
        public dynamic IsFormatted { get; set; }
        public dynamic IsHidden { get; set; }
        public dynamic IsNegativeInRed { get; set; }
        public dynamic IsReadOnly { get; set; }
        public dynamic IsReadOnlyValues { get; set; }
        public dynamic IsRightAligned { get; set; }
        public dynamic Label { get; set; }
        public dynamic Variable { get; set; }
        public dynamic VisibleLines { get; set; }
    }
    public partial class FieldDescriptorCollection
    {
    }
    public partial class FileIO
    {
        public static dynamic PrepareCopy(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Folder
    {
    }
    public partial class GlobalContext
    {
        public static dynamic NewTemporaryStreamContext(params object[] args) { throw new NotImplementedException(); }
    }
    public static partial class Helper
    {
    }
    public partial class Image
    {
        public Image(params object[] args) { }
        public dynamic AddOperation(params object[] args) { throw new NotImplementedException(); }
        public dynamic Adopt(params object[] args) { throw new NotImplementedException(); }
        public dynamic DisplayFormat { get; set; }
        public dynamic DisplaySize { get; set; }
        public dynamic GetBitmapSource(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetThumbnail(params object[] args) { throw new NotImplementedException(); }
        public dynamic Info { get; set; }
        public dynamic Operations { get; set; }
        public dynamic PixelSize { get; set; }
        public dynamic Resolution { get; set; }
    }
    public partial class ImageDefinition
    {
    }
    public partial class ImageInfo
    {
        public ImageInfo(params object[] args) { }
    }
    public partial class ImageSearch
    {
        public ImageSearch(params object[] args) { }
    }
    public partial class IndexingType
    {
        public dynamic DisplayName { get; set; }
        public dynamic Name { get; set; }
    }
    public partial class IndexingTypeCollection
    {
    }
    public partial class Item
    {
        public dynamic Bottom { get; set; }
        public dynamic CanDrop(params object[] args) { throw new NotImplementedException(); }
        public dynamic Compare(params object[] args) { throw new NotImplementedException(); }
        public dynamic CreateAdorner(params object[] args) { throw new NotImplementedException(); }
        public dynamic FreeThumbnail(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetBestImage(params object[] args) { throw new NotImplementedException(); }
        public dynamic IsExpanded { get; set; }
        public dynamic IsRenaming { get; set; }
        public dynamic Left { get; set; }
        public dynamic NextIndex { get; set; }
        public dynamic Right { get; set; }
        public dynamic Thumbnail { get; set; }
        public dynamic Top { get; set; }
        public dynamic Type { get; set; }
    }
    public partial class ItemType
    {
        public const int BATCH = Batch;
        public const int Child = 6;
        public const int DocumentDefinition = 8;
        public const int Entity = 3;
        public const int FOLDER = 7;
        public const int Group = 2;
        public const int PAGE = 10;
        public const int Page = 10;
        public const int Root = 0;
        public const int Scan = 4;
        public const int Site = 1;
        public const int Video = 5;
    }
    public partial class ItemWithFields
    {
        public dynamic CreateFields(params object[] args) { throw new NotImplementedException(); }
        public event Action<object> FieldsChangedEvent;
        public event Action<object> FieldsDefinitionChangedEvent;
        public dynamic IndexingType { get; set; }
        public dynamic SetKind(params object[] args) { throw new NotImplementedException(); }
        public dynamic TypeName { get; set; }
    }
    public partial class Log
    {
    }
    public partial class MoveHierarchicalChange
    {
        public MoveHierarchicalChange(params object[] args) { }
    }
    public partial class Node
    {
        public dynamic BeginEdit(params object[] args) { throw new NotImplementedException(); }
        public static dynamic CurrentScanningContext { get; set; }
        public dynamic EndEdit(params object[] args) { throw new NotImplementedException(); }
        public ExternalFieldset External { get; set; }
        public dynamic Find(params object[] args) { throw new NotImplementedException(); }
        public dynamic FrontNode { get; set; }
        public dynamic GetIdentifier(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetImageCount(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetItemWithFields(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetNextVisible(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetPrevVisible(params object[] args) { throw new NotImplementedException(); }
        public dynamic HasDeletedSide { get; set; }
        public dynamic IsDirtyExternal { get; set; }
        public dynamic IsExpanded { get; set; }
        public dynamic IsExported { get; set; }
        public dynamic IsFront { get; set; }
        public dynamic IsInvalid { get; set; }
        public dynamic IsRenaming { get; set; }
        public dynamic LongName { get; set; }
        public dynamic OrientationInDegrees { get; set; }
        public dynamic RaiseNodeEvent(params object[] args) { throw new NotImplementedException(); }
        public dynamic RealParent { get; set; }
        public dynamic Rename(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Renaming { get; set; }
        public dynamic RootNode { get; set; }
        public dynamic StopRenaming(params object[] args) { throw new NotImplementedException(); }
        public dynamic TypeName { get; set; }
        public dynamic Validate(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class NodeEvent
    {
        public static dynamic Edit { get; set; }
    }
    public partial class NodeEventArgs
    {
        public NodeEventArgs(params object[] args) { }
    }
    public partial class NodePropertyChange
    {
    }
    public static partial class NodeSelection
    {
        public static dynamic Preview { get; set; }
    }
    public partial class Page
    {
        public static dynamic DefaultDisplayImageType { get; set; }
    }
    public partial class PageReader
    {
        public static dynamic Instance { get; set; }
    }
    public partial class PhysicalPath
    {
        public PhysicalPath(params object[] args) { }
        public dynamic Name { get; set; }
    }
    public partial class ScriptType
    {
        public ScriptType(params object[] args) { }
        public dynamic Errors { get; set; }
        public dynamic FullPath { get; set; }
        public dynamic Functions { get; set; }
        public dynamic SetRelativePath(params object[] args) { throw new NotImplementedException(); }
        public dynamic Warnings { get; set; }
    }
    public partial class Settings
    {
        public dynamic GetAllOperations(params object[] args) { throw new NotImplementedException(); }
        public dynamic GetUserInterface(params object[] args) { throw new NotImplementedException(); }
        public dynamic Guid { get; set; }
        public dynamic SetOption(params object[] args) { throw new NotImplementedException(); }
        public ZoneCollection Zones { get; set; }
    }
    public partial class StreamContext
    {
        public dynamic HasIdrsImage { get; set; }
        public dynamic IdrsImage { get; set; }
        public dynamic IsImporting { get; set; }
    }
    public partial class SystemVariables
    {
        public static dynamic EventHandling { get; set; }
        public static dynamic Safenet { get; set; }
        public static dynamic ScaleFactorY { get; set; }
    }
    public partial class TypesContext
    {
        public static dynamic BatchTypes { get; set; }
        public static dynamic DocumentTypes { get; set; }
    }
    public static partial class UndoManager
    {
        public static dynamic CurrentChange { get; set; }
    }
    public partial class UserSettings
    {
        public dynamic EnablePreviewInNavigator { get; set; }
    }
    public partial class Zone
    {
        public static dynamic AreaType { get; set; }
        public dynamic BcrSettings { get; set; }
        public dynamic BoundingRect { get; set; }
        public dynamic DetectedRect { get; set; }
        public dynamic GetValue(params object[] args) { throw new NotImplementedException(); }
        public dynamic HasValue { get; set; }
        public dynamic ImageInfo { get; set; }
        public dynamic IsAnywhere { get; set; }
        public dynamic IsDefined { get; set; }
        public dynamic Value { get; set; }
    }
    public partial class ZoneCollection
    {
        public dynamic ImageInfo { get; set; }
    }
    public enum ZoneType { Barcode, Text, Hand, PatchCode, CheckMark, Anchor, AnchorText, BarCode = Barcode }
}
namespace IPSxCore.Barcodes
{
    public static partial class AdvancedBarcodeTypes
    {
        public static dynamic Find(params object[] args) { throw new NotImplementedException(); }
    }
}
namespace IPSxCore.Expression
{
    public partial class ExpressionBase
    {
    }
}
namespace IPSxCore.Extensions
{
    public static partial class DateExtension
    {
    }
}
namespace IPSxServiceApi
{
    public partial class BatchDefinition
    {
        public dynamic Condition { get; set; }
        public dynamic DeleteFirstPage { get; set; }
    }
}
namespace IdrsPatch
{
    public enum Patch { PatchCode_1_2mm, PatchCode_2_4mm, PatchCode_3_6mm, PatchCode_3x3, PatchCode_4x4, PatchCode_5_10mm, PatchCode_Any }
}
namespace IPSxCore
{
    public partial interface IHierarchicalData : System.ComponentModel.INotifyPropertyChanged
    {
        dynamic Children { get; }
        bool IsSelected { get; set; }
        T FindAncestorOfType<T>() where T : class;
    }
    public partial class HierarchicalData
    {
        public virtual bool IsSelected { get; set; }
    }
    public partial class ZoneCollection : HierarchicalDataCollection<Zone> { }
    public partial class IndexingTypeCollection : HierarchicalDataCollection<IndexingType> { }
    public partial class Zone : HierarchicalData { }
    public partial class Settings : HierarchicalData { }
    public partial class ScriptType : HierarchicalData { }
    public partial class Node : System.ComponentModel.INotifyPropertyChanged
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    }
}
namespace IPSxCore.Expression
{
    public partial class ExpressionBase { }
    public partial class BooleanExpression : ExpressionBase { }
}
namespace IdrsRect
{
    public static class Extensions
    {
        public static dynamic GetScaled(params object[] args) { throw new NotImplementedException(); }
    }
}
namespace IPSxCore
{
    public static partial class Helper
    {
        /// <summary>The first element of type T below the given one in the visual tree.</summary>
        public static T FindChild<T>(System.Windows.DependencyObject parent) where T : System.Windows.DependencyObject
        {
            if (parent == null) return null;
            for (int i = 0; i < System.Windows.Media.VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var child = System.Windows.Media.VisualTreeHelper.GetChild(parent, i);
                var found = child as T ?? FindChild<T>(child);
                if (found != null) return found;
            }
            return null;
        }
        /// <summary>The nearest element of type T above the given one in the visual tree.</summary>
        public static T GetParent<T>(this object child) where T : System.Windows.DependencyObject
        {
            for (var d = (child as System.Windows.DependencyObject) == null ? null : System.Windows.Media.VisualTreeHelper.GetParent((System.Windows.DependencyObject)child); d != null; d = System.Windows.Media.VisualTreeHelper.GetParent(d))
                if (d is T) return (T)d;
            return null;
        }
        /// <summary>The nearest element of type T above the given one in the logical tree.</summary>
        public static T FindLogicalAncestor<T>(System.Windows.DependencyObject child) where T : System.Windows.DependencyObject
        {
            for (var d = child == null ? null : System.Windows.LogicalTreeHelper.GetParent(child); d != null; d = System.Windows.LogicalTreeHelper.GetParent(d))
                if (d is T) return (T)d;
            return null;
        }
    }
    public partial class PluginFactory
    {
        public virtual Plugin CreateInstance() { return CreateInstance(null); }
    }
}
namespace IPSxCore
{
    public partial interface IHierarchicalData
    {
        dynamic Item { get; }
    }
    public partial class HierarchicalData
    {
        dynamic IHierarchicalData.Item { get { return this; } }
        dynamic IHierarchicalData.Children { get { return Children; } }
    }
    public partial class FieldCollection
    {
        /// <summary>The field of that name, if there is one.</summary>
        public bool TryFind(string name, ref Field field, StringComparison comparison)
        {
            foreach (Field f in this)
                if (string.Equals(f.Name, name, comparison)) { field = f; return true; }
            return false;
        }
    }
    public partial class Node
    {
        public FieldCollection GetFields(Node node) { return node.GetFields(); }
        /// <summary>The pages below this node that the filter takes.</summary>
        public int GetPageCount(Func<Node, bool> filter)
        {
            int count = 0;
            foreach (Node child in Children)
                count += (child.Type == ItemType.Page && filter(child) ? 1 : 0) + child.GetPageCount(filter);
            return count;
        }
    }
    /// <summary>The fields of an outside field set shown beside a node.</summary>
    public partial class ExternalFieldset
    {
        public System.Collections.Generic.List<dynamic> Fields { get; } = new System.Collections.Generic.List<dynamic>();
    }
    public partial class Item
    {
        public void Attach(System.ComponentModel.PropertyChangedEventHandler handler) { PropertyChanged += handler; }
        public void Detach(System.ComponentModel.PropertyChangedEventHandler handler) { PropertyChanged -= handler; }
    }
    public partial class ChangeCollection : System.Collections.ObjectModel.Collection<object> { }
    public static partial class NodeSelection
    {
    }
    public partial class Core
    {
        public static dynamic Select(params object[] args) { throw new NotImplementedException(); }
    }
}
namespace IPSxCore.Extensions
{
    public static class StringExtensions
    {
        /// <summary>The text up to its first line break.</summary>
        public static string FirstLine(this string text)
        {
            if (text == null) return null;
            int i = text.IndexOfAny(new[] { '\r', '\n' });
            return i < 0 ? text : text.Substring(0, i);
        }
    }
    public static partial class DateExtension
    {
        /// <summary>A date as text, with or without its time, in the given culture (the current one when null).</summary>
        public static string ToString(object date, bool withTime, IFormatProvider culture)
        {
            if (!(date is DateTime)) return date?.ToString();
            return ((DateTime)date).ToString(withTime ? "g" : "d", culture ?? System.Globalization.CultureInfo.CurrentCulture);
        }
    }
}

