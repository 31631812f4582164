// The designer-side members of the project model that the wizard of the project designer (026) calls, written from its calls (members hold values; methods no job here runs throw).
using System;
using System.Collections.Generic;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class ProjectParameter
    {
        public ProjectParameter() { }
        public ProjectParameter(string name, string value, List<string> parameterList, bool isDefault, IHierarchicalData parent)
        {
            DisplayName = name; Value = value; ParameterList = parameterList; IsDefault = isDefault; Parent = parent;
        }
        public bool IsDefault { get; set; }
        public List<string> ParameterList { get; set; }
    }
    public partial class ProjectParametersCollection
    {
        public ProjectParametersCollection() { }
        public ProjectParametersCollection(IHierarchicalData parent) { Parent = parent; }
    }
}
namespace IPSxServiceApi
{
    public partial class DataSourceType
    {
        public DataSourceType() { }
        public DataSourceType(params object[] args) { }
    }
    public partial class DocumentDefinition
    {
        public dynamic CurrentImages { get; set; }
        public dynamic Operations { get; set; }
    }
    public partial class InputType
    {
    }
    public partial class OutputType
    {
        public OutputType() { }
        public dynamic Condition { get; set; }
        public dynamic Filename { get; set; }
        public dynamic Format { get; set; }
    }
    public partial class PageDefinition
    {
        public PageDefinition() { }
        public PageDefinition(params object[] args) { }
        public dynamic CurrentImage { get; set; }
        public dynamic CurrentImages { get; set; }
        public dynamic EnableFingerPrint { get; set; }
    }
    public partial class Project
    {
        public void GetPages(ref List<PageDefinition> pages)
        {
            if (pages == null) pages = new List<PageDefinition>();
            if (Pages != null) foreach (PageDefinition page in Pages) pages.Add(page);
        }
        public dynamic GetVariablesFromOperations(params object[] args) { throw new NotImplementedException(); }
        public dynamic UpdateDataContext(params object[] args) { throw new NotImplementedException(); }
        public dynamic UpdateDataSources(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ProjectParameter
    {
    }
    public partial class WizardDialog
    {
        public WizardDialog() { }
        public WizardDialog(params object[] args) { }
    }
}
namespace IPSxServiceApi
{
    /// <summary>The fields of a batch type, shown as their own node: icon, name and indexing type follow the batch type (as DocumentFieldsDefinition does for a document type).</summary>
    public class BatchFieldsDefinition : IndexingDefinition
    {
        public BatchDefinition Definition { get; private set; }
        public override System.Windows.Media.ImageSource Icon { get { return Definition == null ? null : Definition.Icon; } }
        public override string DisplayName { get { return Definition == null ? null : Definition.DisplayName; } }
        public BatchFieldsDefinition(BatchDefinition definition)
        {
            Definition = definition;
            IndexingType = Definition.IndexingType;
        }
    }
    /// <summary>The fields of a page type, shown as their own node (as DocumentFieldsDefinition does for a document type).</summary>
    public class PageFieldsDefinition : IndexingDefinition
    {
        public PageDefinition Definition { get; private set; }
        public override System.Windows.Media.ImageSource Icon { get { return Definition == null ? null : Definition.Icon; } }
        public override string DisplayName { get { return Definition == null ? null : Definition.DisplayName; } }
        public PageFieldsDefinition(PageDefinition definition)
        {
            Definition = definition;
            IndexingType = Definition.IndexingType;
        }
    }
}
