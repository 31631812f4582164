// Stands in for the product core IPSxCore: members the project designer (026) calls, written from its calls (the designer runs only on Windows).
using System;

namespace IPSxCore
{
    public partial class AdvancedBarcodeTypes
    {
        public static dynamic Find(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Types { get; set; }
    }
    public partial class BatchDefinition
    {
        public BatchDefinition(params object[] args) { }
        public BatchDefinition() { }
        public dynamic Condition { get; set; }
        public dynamic CurrentImages { get; set; }
        public dynamic DeleteFirstPage { get; set; }
    }
    public partial class Core
    {
        public static dynamic Validate(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Wizard { get; set; }
    }
    public partial class CsEventHandler
    {
        public virtual dynamic Configure(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Culture
    {
        public Culture(params object[] args) { }
        public Culture() { }
        public dynamic CurrencyNegativePattern { get; set; }
        public dynamic CurrencyPositivePattern { get; set; }
        public dynamic CurrencySymbol { get; set; }
        public dynamic DateTimePattern { get; set; }
        public dynamic DecimalDigits { get; set; }
        public dynamic Info { get; set; }
        public dynamic NumberNegativePattern { get; set; }
    }
    public partial class DateExtension
    {
    }
    public partial class DragDropHelper
    {
        public static dynamic CancelDrag { get; set; }
        public static dynamic HideAdorner(params object[] args) { throw new NotImplementedException(); }
        public static dynamic IsDragging { get; set; }
        public static dynamic MoveAdorner(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Position { get; set; }
        public static dynamic ShowAdorner(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Engine
    {
        public static dynamic Babl { get; set; }
    }
    public partial class ExtractDataFactory
    {
        public static dynamic MyCreateSettings(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Feature
    {
        public static dynamic HasFingerprint(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class FeatureType
    {
        public static dynamic EditLogical { get; set; }
    }
    public partial class Field
    {
        public virtual dynamic AddFields(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Clear(params object[] args) { throw new NotImplementedException(); }
        public dynamic CurrentFields { get; set; }
        public virtual dynamic DeleteFields(params object[] args) { throw new NotImplementedException(); }
        public dynamic ErrorMessage { get; set; }
        public dynamic FieldCount { get; set; }
        public dynamic FieldIndex { get; set; }
        public dynamic Fields { get; set; }
        public dynamic HasValue { get; set; }
        public dynamic Image { get; set; }
        public dynamic IsDeleted { get; set; }
        public dynamic IsEditable { get; set; }
        public dynamic IsIgnoringValidation { get; set; }
        public dynamic IsNegative { get; set; }
        public dynamic IsSelected { get; set; }
        public dynamic IsValid { get; set; }
        public dynamic Location { get; set; }
        public virtual dynamic OverruleValidation(params object[] args) { throw new NotImplementedException(); }
        public dynamic ParentField { get; set; }
        public virtual dynamic SetDependencies(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SetLocation(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SetUserValue(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic UpdateValues(params object[] args) { throw new NotImplementedException(); }
        public dynamic ValueAsBool { get; set; }
    }
    public partial class FieldCollection
    {
        public virtual dynamic CopyToGlobalVariables(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic HasVisible(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic IsInvalid(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Move(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TryFind(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class FieldDescriptor
    {
        public dynamic Children { get; set; }
        public dynamic Condition { get; set; }
        public dynamic Culture { get; set; }
        public dynamic DataSource { get; set; }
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
        public static dynamic IsReadOnly { get; set; }
        public dynamic IsReadOnlyValues { get; set; }
        public dynamic IsRightAligned { get; set; }
        public dynamic Label { get; set; }
        public static dynamic Overwrite { get; set; }
        public dynamic Parent { get; set; }
        public static dynamic ValuesProviderParameter { get; set; }
        public dynamic Variable { get; set; }
        public dynamic VisibleLines { get; set; }
    }
    public partial class FieldDescriptorCollection
    {
        public virtual dynamic AddAfter(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Find(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetDefaultName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Move(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SetUniqueName(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class FieldDialog
    {
        public static dynamic Edit(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class FieldsetCommands
    {
        public static dynamic CreateField { get; set; }
        public static dynamic DeleteField { get; set; }
        public static dynamic NextLine { get; set; }
        public static dynamic OverruleValidation { get; set; }
        public static dynamic PreviousLine { get; set; }
        public static dynamic TableAddField { get; set; }
        public static dynamic TableDeleteField { get; set; }
        public static dynamic TableInsertAfter { get; set; }
        public static dynamic TableInsertBefore { get; set; }
        public static dynamic TableMoveDown { get; set; }
        public static dynamic TableMoveUp { get; set; }
        public static dynamic UpdateField { get; set; }
    }
    public partial class FileIO
    {
        public static dynamic PrepareCopy(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Folder
    {
        public dynamic Type { get; set; }
        public dynamic TypeName { get; set; }
    }
    public partial class GlobalContext
    {
        public static dynamic NewTemporaryStreamContext(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Register(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Unregister(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Helper
    {
        public static dynamic GetOwner(params object[] args) { throw new NotImplementedException(); }
        public static dynamic GetVisibility(params object[] args) { throw new NotImplementedException(); }
        public static dynamic SetVisibility(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class IdrsRect
    {
        public static dynamic Extensions { get; set; }
    }
    public partial class Image
    {
        public Image(params object[] args) { }
        public virtual dynamic AddOperation(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Adopt(params object[] args) { throw new NotImplementedException(); }
        public static dynamic CheckImage(params object[] args) { throw new NotImplementedException(); }
        public dynamic DisplayFormat { get; set; }
        public dynamic DisplaySize { get; set; }
        public virtual dynamic GetBitmapSource(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetThumbnail(params object[] args) { throw new NotImplementedException(); }
        public dynamic Info { get; set; }
        public dynamic Operations { get; set; }
        public dynamic PixelSize { get; set; }
        public dynamic Resolution { get; set; }
    }
    public partial class ImageDefinition
    {
        public ImageDefinition(params object[] args) { }
        public ImageDefinition() { }
        public dynamic Image { get; set; }
        public dynamic ImageName { get; set; }
    }
    public partial class ImageDefinitionCollection
    {
        public virtual dynamic AddImage(params object[] args) { throw new NotImplementedException(); }
        public dynamic CurrentImage { get; set; }
    }
    public partial class IndexingDefinition
    {
        public dynamic Condition { get; set; }
        public dynamic CurrentImage { get; set; }
        public dynamic Fields { get; set; }
        public dynamic Operations { get; set; }
    }
    public partial class IndexingType
    {
        public dynamic DisplayName { get; set; }
        public dynamic Name { get; set; }
    }
    public partial class IndexingTypeCollection
    {
        public dynamic Count { get; set; }
    }
    public partial class Item
    {
        public virtual dynamic Attach(params object[] args) { throw new NotImplementedException(); }
        public dynamic Bottom { get; set; }
        public virtual dynamic CanDrop(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Compare(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CreateAdorner(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Detach(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic FreeThumbnail(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetBestImage(params object[] args) { throw new NotImplementedException(); }
        public dynamic IsExpanded { get; set; }
        public dynamic IsRenaming { get; set; }
        public dynamic IsSelected { get; set; }
        public dynamic Left { get; set; }
        public dynamic NextIndex { get; set; }
        public dynamic Right { get; set; }
        public dynamic Thumbnail { get; set; }
        public dynamic Top { get; set; }
        public dynamic Type { get; set; }
    }
    public partial class ItemType
    {
        public static dynamic BATCH { get; set; }
        public static dynamic Child { get; set; }
        public static dynamic DocumentDefinition { get; set; }
        public static dynamic Entity { get; set; }
        public static dynamic FOLDER { get; set; }
        public static dynamic Group { get; set; }
        public static dynamic Image { get; set; }
        public static dynamic None { get; set; }
        public static dynamic PAGE { get; set; }
        public static dynamic Page { get; set; }
        public static dynamic Root { get; set; }
        public static dynamic Scan { get; set; }
        public static dynamic Site { get; set; }
        public static dynamic Video { get; set; }
    }
    public partial class ItemWithFields
    {
        public virtual dynamic CreateFields(params object[] args) { throw new NotImplementedException(); }
        public dynamic IndexingType { get; set; }
        public virtual dynamic SetKind(params object[] args) { throw new NotImplementedException(); }
        public dynamic Type { get; set; }
        public dynamic TypeName { get; set; }
    }
    public partial class Log
    {
        public static dynamic Start(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Stop(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Node
    {
        public virtual dynamic BeginEdit(params object[] args) { throw new NotImplementedException(); }
        public static dynamic CurrentScanningContext { get; set; }
        public virtual dynamic EndEdit(params object[] args) { throw new NotImplementedException(); }
        public dynamic External { get; set; }
        public virtual dynamic Find(params object[] args) { throw new NotImplementedException(); }
        public dynamic FrontNode { get; set; }
        public virtual dynamic GetIdentifier(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetImageCount(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetItemWithFields(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetNextVisible(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetPageCount(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetPrevVisible(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic HasName(params object[] args) { throw new NotImplementedException(); }
        public dynamic IsDirtyExternal { get; set; }
        public dynamic IsExpanded { get; set; }
        public dynamic IsExported { get; set; }
        public dynamic IsFront { get; set; }
        public dynamic IsInvalid { get; set; }
        public virtual dynamic IsLast(params object[] args) { throw new NotImplementedException(); }
        public dynamic IsRenaming { get; set; }
        public dynamic LongName { get; set; }
        public dynamic OrientationInDegrees { get; set; }
        public virtual dynamic RaiseNodeEvent(params object[] args) { throw new NotImplementedException(); }
        public dynamic RealParent { get; set; }
        public virtual dynamic Rename(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Renaming { get; set; }
        public dynamic RootNode { get; set; }
        public virtual dynamic StopRenaming(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TryGetChild(params object[] args) { throw new NotImplementedException(); }
        public dynamic TypeName { get; set; }
        public virtual dynamic Validate(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class NodeEvent
    {
        public static dynamic Edit { get; set; }
    }
    public partial class NodeSelection
    {
        public static dynamic Add(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Clear(params object[] args) { throw new NotImplementedException(); }
        public static dynamic GetItems(params object[] args) { throw new NotImplementedException(); }
        public static dynamic GetNodes(params object[] args) { throw new NotImplementedException(); }
        public static dynamic IsFirst(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Nodes { get; set; }
        public static dynamic Preview { get; set; }
        public static dynamic Remove(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class OutputDestination
    {
        public virtual dynamic Clone(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Settings { get; set; }
    }
    public partial class Page
    {
        public static dynamic DefaultDisplayImageType { get; set; }
    }
    public partial class PageReader
    {
        public static dynamic Instance { get; set; }
    }
    public partial class Patch
    {
        public static dynamic PatchCode_1_2mm { get; set; }
        public static dynamic PatchCode_2_4mm { get; set; }
        public static dynamic PatchCode_3_6mm { get; set; }
        public static dynamic PatchCode_3x3 { get; set; }
        public static dynamic PatchCode_4x4 { get; set; }
        public static dynamic PatchCode_5_10mm { get; set; }
        public static dynamic PatchCode_Any { get; set; }
    }
    public partial class ScriptType
    {
        public ScriptType(params object[] args) { }
        public ScriptType() { }
        public dynamic Errors { get; set; }
        public dynamic FullPath { get; set; }
        public dynamic Functions { get; set; }
        public dynamic Parent { get; set; }
        public virtual dynamic SetRelativePath(params object[] args) { throw new NotImplementedException(); }
        public dynamic Warnings { get; set; }
    }
    public partial class Selection
    {
        public static dynamic Instance { get; set; }
    }
    public partial class Settings
    {
        public virtual dynamic Clone(params object[] args) { throw new NotImplementedException(); }
        public dynamic DisplayName { get; set; }
        public virtual dynamic GetAllOperations(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetUserInterface(params object[] args) { throw new NotImplementedException(); }
        public dynamic Guid { get; set; }
        public dynamic Icon { get; set; }
        public dynamic IsSelected { get; set; }
        public dynamic LocalizedName { get; set; }
        public dynamic LocalizedTip { get; set; }
        public dynamic Name { get; set; }
        public dynamic Parent { get; set; }
        public virtual dynamic SetOption(params object[] args) { throw new NotImplementedException(); }
        public dynamic Zones { get; set; }
    }
    public partial class SettingsCollection
    {
        public dynamic IsEnabled { get; set; }
    }
    public partial class SimpleClipBoard
    {
        public static dynamic Instance { get; set; }
    }
    public partial class SimpleDropHelper
    {
        public static dynamic SetCanDropCallback(params object[] args) { throw new NotImplementedException(); }
        public static dynamic SetDropCallback(params object[] args) { throw new NotImplementedException(); }
        public static dynamic SetIsDroppable(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class StreamContext
    {
        public dynamic HasIdrsImage { get; set; }
        public dynamic IdrsImage { get; set; }
        public dynamic IsImporting { get; set; }
    }
    public partial class StringExpression
    {
        public virtual dynamic Evaluate(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Parse(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Summary
    {
        public dynamic Pages { get; set; }
    }
    public partial class SystemVariables
    {
        public static dynamic CanRead(params object[] args) { throw new NotImplementedException(); }
        public static dynamic ColorMatching { get; set; }
        public static dynamic CustomIdentification { get; set; }
        public static dynamic CustomNaming { get; set; }
        public static dynamic CustomSeparation { get; set; }
        public static dynamic EventHandling { get; set; }
        public static dynamic Icon { get; set; }
        public static dynamic IconsDirectory { get; set; }
        public static dynamic Safenet { get; set; }
        public static dynamic ScaleFactorY { get; set; }
        public static dynamic ShowDestinationsInNavigation { get; set; }
        public static dynamic ShowFingerPrint { get; set; }
    }
    public partial class Types
    {
        public static dynamic Boolean { get; set; }
        public static dynamic Currency { get; set; }
        public static dynamic DateTime { get; set; }
        public static dynamic Integer { get; set; }
        public static dynamic Number { get; set; }
    }
    public partial class TypesContext
    {
        public static dynamic BatchTypes { get; set; }
        public static dynamic DocumentTypes { get; set; }
    }
    public partial class UIElementPropertiesExtension
    {
        public static dynamic Host { get; set; }
    }
    public partial class UndoManager
    {
        public static dynamic Add(params object[] args) { throw new NotImplementedException(); }
        public static dynamic AddChange(params object[] args) { throw new NotImplementedException(); }
        public static dynamic CancelLast(params object[] args) { throw new NotImplementedException(); }
        public static dynamic CurrentChange { get; set; }
    }
    public partial class UserSettings
    {
        public virtual dynamic Achieve(params object[] args) { throw new NotImplementedException(); }
        public dynamic EnablePreviewInNavigator { get; set; }
        public dynamic PreferredInputSource { get; set; }
    }
    public partial class Variable
    {
        public dynamic Category { get; set; }
        public dynamic Expressions { get; set; }
        public dynamic FullName { get; set; }
        public dynamic Function { get; set; }
        public dynamic Icon { get; set; }
    }
    public partial class VariableCollection
    {
        public virtual dynamic Add(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ContainsKey(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ViewerCommands
    {
        public static dynamic MoveLeft { get; set; }
        public static dynamic MoveRight { get; set; }
    }
    public partial class Zone
    {
        public static dynamic AreaType { get; set; }
        public dynamic BcrSettings { get; set; }
        public dynamic BoundingRect { get; set; }
        public dynamic Condition { get; set; }
        public dynamic DetectedRect { get; set; }
        public dynamic DisplayName { get; set; }
        public dynamic DocZone { get; set; }
        public virtual dynamic GenerateName(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetValue(params object[] args) { throw new NotImplementedException(); }
        public dynamic HasValue { get; set; }
        public dynamic ImageInfo { get; set; }
        public dynamic IsAnywhere { get; set; }
        public dynamic IsBarcodeOrPatch { get; set; }
        public dynamic IsCheckMark { get; set; }
        public dynamic IsDefined { get; set; }
        public dynamic IsSelected { get; set; }
        public dynamic IsText { get; set; }
        public dynamic Parent { get; set; }
        public dynamic Value { get; set; }
    }
    public partial class ZoneCollection
    {
        public virtual dynamic AddRange(params object[] args) { throw new NotImplementedException(); }
        public dynamic ImageInfo { get; set; }
        public virtual dynamic RemoveRange(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ZoneCommands
    {
        public static dynamic AssignValue { get; set; }
    }
    public partial class ZoneType
    {
        public static dynamic Barcode { get; set; }
    }
}
namespace IPSxCore.Expression
{
    public partial class ExpressionItem
    {
        public ExpressionItem(params object[] args) { }
        public ExpressionItem() { }
        public dynamic Code { get; set; }
        public dynamic Variable { get; set; }
    }
}
