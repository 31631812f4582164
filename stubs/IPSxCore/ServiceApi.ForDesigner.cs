// Stands in for the product core IPSxCore: the model classes that the service API and the designer name in namespace IPSxServiceApi (moved here from Members.cs).
using System;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class BatchDefinition : IndexingDefinition
    {
        public dynamic Images { get; set; }
        private bool _isDefault;
        /// <summary>Whether batches are of this type unless another's condition holds; the default one is the project's default batch type.</summary>
        public bool IsDefault { get { return _isDefault; } set { _isDefault = value; if (value) IndexingTypeCollection.DefaultBatchType = IndexingType; } }
    }
    public partial class BatchDefinitionCollection : HierarchicalDataCollection<BatchDefinition>
    {
    }
    public partial class OutputDestination
    {
        /// <summary>A copy of a destination of the catalogue, with fresh settings of its plug-in, so that editing it leaves the catalogue's entry as it was.</summary>
        public OutputDestination(OutputDestination source)
        {
            Id = source.Id; Name = source.Name; DisplayName = source.DisplayName;
            var factory = PluginManager.GetFactory(source.Name as string);
            Settings = factory == null ? null : factory.CreateSettings();
            if (Settings != null) Settings.Factory = factory;
        }

        /// <summary>A copy with the same plug-in and target, its settings copied by their plug-in.</summary>
        public OutputDestination Clone()
        {
            return new OutputDestination(Name as string, DisplayName as string) { Id = Id, Settings = Settings == null ? null : Settings.Clone() };
        }
        public dynamic Id { get; set; }
        public dynamic Name { get; set; }
        public dynamic DisplayName { get; set; }
        public static System.Collections.ObjectModel.ObservableCollection<OutputDestination> AllDestinations { get; set; } = new System.Collections.ObjectModel.ObservableCollection<OutputDestination>();
    }
    public partial class Variable
    {
        public dynamic ShortName { get; set; }
    }
}
