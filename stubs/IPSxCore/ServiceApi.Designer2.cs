// Stands in for the product core IPSxCore: the model classes that the service API and the designer name in namespace IPSxServiceApi (moved here from Members.cs).
using System;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class BatchDefinition : IndexingDefinition
    {
        public virtual dynamic Upgrade(params object[] args) { throw new NotImplementedException(); }
        public dynamic Images { get; set; }
        public dynamic IndexingType { get; set; }
        public dynamic Fields { get; set; }
        public dynamic IsDefault { get; set; }
        public virtual dynamic OnProjectPathChanged(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class BatchDefinitionCollection : HierarchicalDataCollection<BatchDefinition>
    {
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Read(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class OutputDestination
    {
        public OutputDestination(params object[] args) { }
        public dynamic Id { get; set; }
        public dynamic Name { get; set; }
        public dynamic DisplayName { get; set; }
        public static System.Collections.ObjectModel.ObservableCollection<OutputDestination> AllDestinations { get; set; } = new System.Collections.ObjectModel.ObservableCollection<OutputDestination>();
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Variable
    {
        public dynamic ShortName { get; set; }
    }
}
