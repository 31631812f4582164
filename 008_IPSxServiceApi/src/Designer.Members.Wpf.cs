// The missing part of IPSxServiceApi: members the project designer (026) calls, written from its calls.
using System;
using System.Collections.Generic;
using System.Linq;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class PageDefinition
    {
        public dynamic Description { get; set; }
        /// <summary>The page type is identified by its fingerprint (the page panel's check box).</summary>
        public bool HasFingerprint { get { return Equals(EnableFingerPrint, true); } set { EnableFingerPrint = value; } }
    }
    public partial class Project
    {
        /// <summary>The zones the project's enabled operations read (ExtractData and the others with zones), in their order.</summary>
        public virtual List<Zone> GetZones()
        {
            return Operations.Where(o => !Equals(o.IsEnabled, false) && o.Zones != null).SelectMany(o => o.Zones).ToList();
        }

        /// <summary>After the page types identified by fingerprint changed: the fingerprint operation (ExtractFingerprint) runs
        /// while any page type uses fingerprints and is disabled when none does, and the views are told.</summary>
        public virtual void ResetFingerPrint()
        {
            bool enabled = FingerprintIsEnabled(Pages);
            foreach (var operation in Operations.Where(o => o.Name == "ExtractFingerprint")) operation.IsEnabled = enabled;
            OnPropertyChanged("Pages");
        }
        /// <summary>The project's images come from files (its input is no scanner), so names can use the file's and folder's names.</summary>
        public bool ScanFromFiles { get { return InputType != null && !(InputType.Name ?? "").StartsWith("InputScan", StringComparison.InvariantCultureIgnoreCase); } }
    }
}
