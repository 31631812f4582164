// The part of OutputType that the project designer (026) calls: its place in the project's output types, its name and its destinations.
using System.Collections;
using System.Collections.ObjectModel;
using IPSxCore;
using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
    public partial class OutputType
    {
        /// <summary>A new output type in the collection (none for one the wizard is still making).</summary>
        public OutputType(IHierarchicalData parent) { Parent = parent; }

        public ObservableCollection<OutputDestination> Destinations { get; set; } = new ObservableCollection<OutputDestination>();

        public void AddDestination(OutputDestination destination) { if (destination != null && !Destinations.Contains(destination)) Destinations.Add(destination); }

        public void ClearDestinations() { Destinations.Clear(); }

        public void RemoveDestination(OutputDestination destination) { Destinations.Remove(destination); }

        /// <summary>Names the output type "OutputType N", unique among the output types of its collection.</summary>
        public void GenerateName()
        {
            DisplayName = Helper.GetUniqueName(Babl.GetString("OutputType"), Parent as IEnumerable ?? (IEnumerable)Project.Current?.OutputTypes, this);
        }

        /// <summary>Tells the views that every shown property may have changed.</summary>
        public void ForceRefresh() { OnPropertyChanged(string.Empty); }
    }

    public partial class OutputTypeCollection
    {
        /// <summary>Tells the views to show the list anew.</summary>
        public void ForceRefresh() { OnCollectionChanged(new System.Collections.Specialized.NotifyCollectionChangedEventArgs(System.Collections.Specialized.NotifyCollectionChangedAction.Reset)); }
    }
}
