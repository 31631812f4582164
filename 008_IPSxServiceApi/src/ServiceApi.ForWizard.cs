// The designer-side members of the project model that the wizard of the project designer (026) calls, written from its calls (members hold values).
using System;
using System.Collections.Generic;
using System.Linq;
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
        /// <summary>The document type's samples.</summary>
        public ImageDefinitionCollection CurrentImages { get { return Images as ImageDefinitionCollection; } }
    }
    public partial class InputType
    {
    }
    public partial class OutputType
    {
        public OutputType() { }
        public dynamic Condition { get; set; }
        /// <summary>The expression that names the files written (a new output type's is empty).</summary>
        public IPSxCore.Expression.StringExpression Filename { get; set; } = new IPSxCore.Expression.StringExpression();
        public dynamic Format { get; set; }
    }
    public partial class PageDefinition
    {
        public PageDefinition() : this(null, null) { }
        public PageDefinition(IHierarchicalData parent) : this(null, parent) { }
        /// <summary>The page type's samples.</summary>
        public ImageDefinitionCollection CurrentImages { get { return Images as ImageDefinitionCollection; } }
        public dynamic EnableFingerPrint { get; set; }
    }
    public partial class Project
    {
        public void GetPages(ref List<PageDefinition> pages)
        {
            if (pages == null) pages = new List<PageDefinition>();
            if (Pages != null) foreach (PageDefinition page in Pages) pages.Add(page);
        }

        /// <summary>The variables the project's enabled operations set: Page.IsBlank (ExtractBlank), Image.Fingerprint
        /// (ExtractFingerprint) and Image.&lt;zone&gt; for each zone an operation reads.</summary>
        public List<Variable> GetVariablesFromOperations()
        {
            var variables = new List<Variable>();
            foreach (Settings operation in Operations)
            {
                if (Equals(operation.IsEnabled, false)) continue;
                if (operation.Name == "ExtractBlank") variables.Add(NewVariable("Page.IsBlank", null));
                if (operation.Name == "ExtractFingerprint") variables.Add(NewVariable("Image.Fingerprint", null));
            }
            foreach (var zone in GetZones()) variables.Add(NewVariable("Image." + zone.DisplayName, null));
            return variables;
        }

        /// <summary>After the types, their fields or the data sources changed: the batch and document types the field-entry
        /// panel and the naming dialogs list are made anew, and the views are told the data sources changed.</summary>
        public void UpdateDataContext()
        {
            SetIndexingTypes();
            OnPropertyChanged("DataSourceTypes");
        }

        /// <summary>
        /// The connector destinations (ConnectorDrareNo) of the output types are also the project's data sources: each gets a
        /// data-source type with the destination's settings, and one whose destination is gone is removed; with
        /// updateContext, the data context is made anew.
        /// </summary>
        public void UpdateDataSources(bool updateContext)
        {
            var connectors = OutputTypes.SelectMany(o => o.Destinations).Where(d => d.Name == "ConnectorDrareNo").ToList();
            foreach (DataSourceType type in ((IEnumerable<DataSourceType>)DataSourceTypes).ToList())
                if (type.Settings != null && type.Settings.Factory != null && type.Settings.Factory.Name == "ConnectorDrareNo"
                    && !connectors.Any(d => ReferenceEquals(d.Settings, type.Settings)))
                    DataSourceTypes.Remove(type);
            foreach (var destination in connectors)
                if (!((IEnumerable<DataSourceType>)DataSourceTypes).Any(t => ReferenceEquals(t.Settings, destination.Settings)))
                    ((IHierarchicalData)new DataSourceType { DisplayName = destination.DisplayName, Settings = destination.Settings }).Parent = DataSourceTypes;
            if (updateContext) UpdateDataContext();
        }
    }
    public partial class ProjectParameter
    {
    }
    public partial class WizardDialog
    {
        public WizardDialog() { }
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
