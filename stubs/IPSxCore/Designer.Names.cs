// Stands in for the product core IPSxCore: the name checks and look-ups of the designer's fields, types, nodes and zones.
using System;
using System.Linq;
using WPFLocalizeExtension.Engine;

namespace IPSxCore
{
    public partial class FieldDescriptorCollection
    {
        public FieldDescriptor Find(string name, StringComparison comparison)
        {
            return this.FirstOrDefault(d => string.Equals(d.Name, name, comparison));
        }
    }

    public partial class FieldCollection
    {
        /// <summary>Whether any field is shown (its descriptor not hidden).</summary>
        public bool HasVisible()
        {
            return this.Any(f => f.Descriptor != null && !Equals(f.Descriptor.IsHidden, true));
        }

        /// <summary>Whether any field's value failed its validation.</summary>
        public bool IsInvalid()
        {
            return this.Any(f => Equals(f.IsValid, false));
        }
    }

    public partial class IndexingType
    {
        public bool HasName(string name, StringComparison comparison) { return string.Equals(Name as string, name, comparison); }
    }

    public partial class Node
    {
        public bool HasName(string name, StringComparison comparison) { return string.Equals(Name, name, comparison); }
    }

    public partial class Zone
    {
        /// <summary>Names the zone "stem N" (the string table's "Zone" without a stem), unique among the zones of the parent.</summary>
        public void GenerateName(string stem, IHierarchicalData parent = null)
        {
            parent = parent ?? Parent;
            DisplayName = Helper.GetUniqueName(stem ?? Babl.GetString("Zone"), parent == null ? null : (System.Collections.IEnumerable)parent.Children, this);
        }
    }

    public partial class ZoneCollection
    {
        public void AddRange(System.Collections.Generic.IEnumerable<Zone> zones)
        {
            foreach (var zone in zones.ToList()) Add(zone);
        }

        public void RemoveRange(System.Collections.Generic.IEnumerable<Zone> zones)
        {
            foreach (var zone in zones.ToList()) Remove(zone);
        }
    }
}
