// The missing part of IPSxServiceApi that the project designer (026) names, written from its callers.
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class OutputType : HierarchicalData { }
    public partial class OutputTypeCollection : HierarchicalDataCollection<OutputType> { }
    public partial class DataSourceType : HierarchicalData
    {
        /// <summary>
        /// The only member this part adds to DataSourceType: its settings, read and replaced as a
        /// whole. The other types here add no members and only fix their base classes, so each is a
        /// HierarchicalData or a collection of one.
        /// </summary>
        public Settings Settings { get; set; }
    }
    public partial class DataSourceTypeCollection : HierarchicalDataCollection<DataSourceType> { }
    public partial class ScriptTypeCollection : HierarchicalDataCollection<ScriptType> { }
    public partial class FunctionType : HierarchicalData { }
    public partial class ProjectParameter : HierarchicalData { }
    public partial class ProjectParametersCollection : HierarchicalDataCollection<ProjectParameter> { }
    public partial class WizardDialog : System.Windows.Window { }
}
