// The part of Project that the project designer (026) calls to name new definitions and to read a type's counter.
using System.Collections;
using System.Collections.Generic;
using IPSxCore;
using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
    public partial class Project
    {
        /// <summary>"Batch 1", "Batch 2"…: the first name no batch type of the project bears (stem: the string table's "Batch").</summary>
        public string GetUniqueBatchDefinitionName(string stem = null) { return Helper.GetUniqueName(stem ?? Babl.GetString("Batch"), Batches); }

        public string GetUniqueDocumentDefinitionName(string stem = null) { return Helper.GetUniqueName(stem ?? Babl.GetString("Document"), Documents); }

        public string GetUniquePageDefinitionName(string stem = null) { return Helper.GetUniqueName(stem ?? Babl.GetString("Page"), Pages); }

        public string GetUniqueOutputTypeName(string stem = null) { return Helper.GetUniqueName(stem ?? Babl.GetString("OutputType"), (IEnumerable)OutputTypes); }

        public string GetUniqueDataSourceName(string stem = null) { return Helper.GetUniqueName(stem ?? Babl.GetString("DataSource"), (IEnumerable)DataSourceTypes); }

        /// <summary>Adds an operation of the plug-in of that name (e.g. "ExtractBlank") to the project's operations, with its
        /// plug-in's settings; null when no such plug-in is installed.</summary>
        public Settings AddOperation(string pluginName)
        {
            var factory = PluginManager.GetFactory(pluginName);
            var settings = factory == null ? null : factory.CreateSettings();
            if (settings == null) return null;
            settings.Factory = factory;
            if (Operations == null) Operations = new SettingsCollection();
            Operations.Add(settings);
            return settings;
        }

        /// <summary>Sets the project parameter of that name (added when the project has none yet).</summary>
        public void SetParameter(string name, string value)
        {
            if (Parameters == null) Parameters = new ProjectParametersCollection(this);
            Parameters.SetParameter(name, value);
        }

        private dynamic _batchCounterValue, _documentCounterValue;

        /// <summary>The project's batch counter; setting -1 reads the counters anew from the project's counters file.</summary>
        public dynamic BatchCounterValue
        {
            get { return _batchCounterValue; }
            set { if (Equals(value, -1)) ReadSettingsCounter(); else _batchCounterValue = value; }
        }

        /// <summary>The project's document counter; setting -1 reads the counters anew from the project's counters file.</summary>
        public dynamic DocumentCounterValue
        {
            get { return _documentCounterValue; }
            set { if (Equals(value, -1)) ReadSettingsCounter(); else _documentCounterValue = value; }
        }

        /// <summary>The counter of the batch type (ItemType.Batch) or document type of that name; 0 when it has none yet.</summary>
        public int GetCounter(int itemType, string name)
        {
            Dictionary<string, int> counters = itemType == ItemType.Batch ? batchCounters : documentCounters;
            int value;
            return counters != null && name != null && counters.TryGetValue(name, out value) ? value : 0;
        }
    }

    public partial class PageDefinition
    {
        /// <summary>Names the page type "Page N", unique among the page types of its collection (the current project's when it has none).</summary>
        public void GenerateName()
        {
            DisplayName = Helper.GetUniqueName(Babl.GetString("Page"), Parent as IEnumerable ?? Project.Current?.Pages, this);
        }
    }

    public partial class ProjectParameter
    {
        /// <summary>Names the parameter "stem N", unique among the parameters of the collection.</summary>
        public void GenerateName(string stem, IHierarchicalData parent)
        {
            DisplayName = Helper.GetUniqueName(stem, parent as IEnumerable, this);
        }
    }
}
