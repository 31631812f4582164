// Stands in for the product's missing core IPSxCore: the field definitions of a type as the field-entry panel and the designer edit them (names made unique, insertion after a field, look-up by name).
using System;
using System.Linq;
using WPFLocalizeExtension.Engine;

namespace IPSxCore
{
    public partial class FieldDescriptorCollection
    {
        /// <summary>The field of that name (case-insensitive), null if there is none.</summary>
        public FieldDescriptor Find(string name)
        {
            return Find(name, StringComparison.InvariantCultureIgnoreCase);
        }

        /// <summary>"Field" (localized) followed by the first number no field of the collection has.</summary>
        public string GetDefaultName()
        {
            string root = Babl.GetString("Field");
            int n = 1;
            while (Find(root + n) != null) n++;
            return root + n;
        }

        /// <summary>Gives the descriptor a name no other field of the collection has, adding a number where needed.</summary>
        public void SetUniqueName(FieldDescriptor descriptor)
        {
            string root = string.IsNullOrEmpty(descriptor.Name) ? Babl.GetString("Field") : descriptor.Name;
            string name = root;
            for (int n = 1; this.Any(f => !ReferenceEquals(f, descriptor) && string.Equals(f.Name, name, StringComparison.InvariantCultureIgnoreCase)); n++)
                name = root + n;
            descriptor.Name = name;
        }

        /// <summary>Inserts the descriptor after the given field, at the end when that is null or not in the collection.</summary>
        public void AddAfter(FieldDescriptor descriptor, FieldDescriptor after)
        {
            int i = after == null ? -1 : IndexOf(after);
            if (i < 0) Add(descriptor);
            else Insert(i + 1, descriptor);
        }
    }
}
