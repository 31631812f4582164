/*
 * Wraps a PropertyDescriptorCollection and indexes it once, at construction, into name-keyed
 * tables of chaptered and non-chaptered descriptors, plus a table of each descriptor's name at
 * that moment. Equals and GetHashCode compare the set of names and types regardless of order,
 * which lets PropertyDescriptorManager share one wrapper per distinct schema. The static Find
 * helpers compare two snapshots by case-insensitive name, and BindingInfo uses them to decide
 * which columns to add, refresh or remove.
 */
using System;
using System.Collections;
using System.ComponentModel;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Wrapper around PropertyDescriptorCollection that adds hash-related info/methods.
    /// </summary>
    internal class PropertyDescriptorInfo : DisposableObject
    {
        private PropertyDescriptorCollection props;
        private Hashtable chapteredPropHash;
        private Hashtable nonChapteredPropHash;
        private Hashtable originalPropNames;

        public PropertyDescriptorInfo(PropertyDescriptorCollection props)
        {
            this.props = props;

            this.PopulatePropHashtables();
        }

        public PropertyDescriptorCollection PropertyDescriptorCollection { get { return this.props; } }

        /// <summary>
        /// True once the table exists. PopulatePropHashtables creates a table only for a kind that
        /// has at least one descriptor, but reading ChapteredPropHash or NonChapteredPropHash also
        /// creates an empty one.
        /// </summary>
        public bool HasChapteredColumns { get { return this.chapteredPropHash != null; } }
        public bool HasNonChapteredColumns { get { return this.nonChapteredPropHash != null; } }

        public Hashtable ChapteredPropHash
        {
            get
            {
                if (this.chapteredPropHash == null)
                    this.chapteredPropHash = new Hashtable();

                return this.chapteredPropHash;
            }
        }

        public Hashtable NonChapteredPropHash
        {
            get
            {
                if (this.nonChapteredPropHash == null)
                    this.nonChapteredPropHash = new Hashtable();

                return this.nonChapteredPropHash;
            }
        }

        /// <summary>
        /// Keyed by descriptor object and valued by the name it had when this wrapper was built, so
        /// a later rename of the same descriptor can be detected.
        /// </summary>
        public Hashtable OriginalPropNames
        {
            get
            {
                if (this.originalPropNames == null)
                    this.originalPropNames = new Hashtable();

                return this.originalPropNames;
            }
        }

        /// <summary>
        /// Returns null when no non-chaptered descriptor exists or none has that name; the lookup
        /// uses Hashtable's default key comparison, so it is case-sensitive.
        /// </summary>
        public PropertyDescriptor GetNonChapteredPropertyDescriptor(string Name)
        {
            if (this.nonChapteredPropHash == null)
                return null;

            return this.nonChapteredPropHash[Name] as PropertyDescriptor;
        }

        public PropertyDescriptor GetChapteredPropertyDescriptor(string Name)
        {
            if (this.chapteredPropHash == null)
                return null;

            return this.chapteredPropHash[Name] as PropertyDescriptor;
        }

        /// <summary>
        /// Goes through the property, so with no non-chaptered descriptors it returns an empty
        /// array; the order is Hashtable enumeration order, not collection order.
        /// </summary>
        public string[] GetNonChapteredPropertyDescriptorNames()
        {
            string[] names = new string[this.NonChapteredPropHash.Keys.Count];

            this.NonChapteredPropHash.Keys.CopyTo(names, 0);

            return names;
        }

        public string[] GetChapteredPropertyDescriptorNames()
        {
            return this.GetChapteredPropertyDescriptorNames(null);
        }

        public string[] GetChapteredPropertyDescriptorNames(UltraTreeColumnSet columnSet)
        {
            string[] names;

            // NOTE: If the columnSet is null, all chaptered prop names should be returned.
            //
            if (columnSet == null)
            {
                names = new string[this.ChapteredPropHash.Keys.Count];

                this.ChapteredPropHash.Keys.CopyTo(names, 0);

                return names;
            }

            // Only include names for properties that have a corresponding Chaptered,
            // visible column in the column set.
            //
            System.Collections.ArrayList propDescNames = new ArrayList();
            // Keeps a name only when the set has a column with that key that is both chaptered and
            // visible; names without a column are dropped.
            foreach (String propDescName in this.ChapteredPropHash.Keys)
            {
                int index = columnSet.Columns.IndexOf(propDescName);
                if (index >= 0)
                {
                    UltraTreeNodeColumn column = columnSet.Columns[index];
                    if (column.IsChaptered && column.Visible == true)
                        propDescNames.Add(propDescName);
                }
            }

            names = (string[])propDescNames.ToArray(typeof(string));

            return names;
        }

        /// <summary>
        /// Returns the property name for the first chaptered proprty descriptor for the specified column set.
        /// </summary>
        /// <param name="columnSet">The column set for which the first chaptered property name will be returned.</param>
        /// <returns>The name of the first chaptered property descriptor.</returns>
        public string GetFirstChapteredPropertyDescriptorName(UltraTreeColumnSet columnSet)
        {
            // "First" means first in Hashtable enumeration order, so with several chaptered
            // properties the one returned is not tied to their order in the collection; null when
            // there are none.
            string[] names;

            if (columnSet == null)
                names = this.GetChapteredPropertyDescriptorNames();
            else
                names = this.GetChapteredPropertyDescriptorNames(columnSet);

            if (names.Length > 0)
                return names[0];

            return null;
        }

        /// <summary>
        /// Returns the property name for the first chaptered proprty descriptor.
        /// </summary>
        /// <returns>The name of the first chaptered property descriptor.</returns>		
        public string GetFirstChapteredPropertyDescriptorName()
        {
            return this.GetFirstChapteredPropertyDescriptorName(null);
        }

        /// <summary>
        /// Static helper method that finds the difference between 2 PropertyDescriptorInfo objects.
        /// </summary>
        /// <param name="propertyDescriptorInfo1">The PropertyDescriptorInfo object to diff with the second parameter.</param>
        /// <param name="propertyDescriptorInfo2">The PropertyDescriptorInfo object to diff with the first parameter.</param>
        /// <returns>The PropertyDescriptor objects that are in the first parameter but not the second parameter. Returns null if there is no difference.</returns>
        internal static PropertyDescriptor[] FindDifferentPropertyDescriptors(PropertyDescriptorInfo propertyDescriptorInfo1, PropertyDescriptorInfo propertyDescriptorInfo2)
        {
            // Returns null for a null or empty first argument; a null second argument makes every
            // descriptor of the first count as different.
            if (propertyDescriptorInfo1 == null || propertyDescriptorInfo1.PropertyDescriptorCollection.Count == 0)
                return null;

            System.Collections.ArrayList differentPropertyDescriptors;
            if (propertyDescriptorInfo2 == null)
            {
                differentPropertyDescriptors = new System.Collections.ArrayList(propertyDescriptorInfo1.PropertyDescriptorCollection);
                return (PropertyDescriptor[])differentPropertyDescriptors.ToArray(typeof(PropertyDescriptor));
            }

            differentPropertyDescriptors = new System.Collections.ArrayList();
            foreach (PropertyDescriptor propertyDescriptor1 in propertyDescriptorInfo1.PropertyDescriptorCollection)
            {
                // Find is called with ignoreCase true, so City and city count as the same
                // property. Example: first A, B, C and second a, C gives B alone.
                PropertyDescriptor propertyDescriptor2 = propertyDescriptorInfo2.PropertyDescriptorCollection.Find(propertyDescriptor1.Name, true);
                if (propertyDescriptor2 == null)
                    differentPropertyDescriptors.Add(propertyDescriptor1);
            }

            // An empty result is returned as null rather than an empty array, so callers test for
            // null.
            if (differentPropertyDescriptors.Count == 0) return null;
            return (PropertyDescriptor[])differentPropertyDescriptors.ToArray(typeof(PropertyDescriptor));
        }

        /// <summary>
        /// Mirrors FindDifferentPropertyDescriptors and returns the descriptors of the first
        /// argument whose name, ignoring case, is also in the second. It returns null if either
        /// argument is null or empty or nothing matches. Example: first A, B and second b, C gives
        /// B.
        /// </summary>
        internal static PropertyDescriptor[] FindSamePropertyDescriptors(PropertyDescriptorInfo propertyDescriptorInfo1, PropertyDescriptorInfo propertyDescriptorInfo2)
        {
            if (propertyDescriptorInfo1 == null || propertyDescriptorInfo1.PropertyDescriptorCollection.Count == 0 ||
                    propertyDescriptorInfo2 == null || propertyDescriptorInfo2.PropertyDescriptorCollection.Count == 0)
                return null;

            System.Collections.ArrayList samePropertyDescriptors = new System.Collections.ArrayList();
            foreach (PropertyDescriptor propertyDescriptor1 in propertyDescriptorInfo1.PropertyDescriptorCollection)
            {
                PropertyDescriptor propertyDescriptor2 = propertyDescriptorInfo2.PropertyDescriptorCollection.Find(propertyDescriptor1.Name, true);
                if (propertyDescriptor2 != null)
                    samePropertyDescriptors.Add(propertyDescriptor1);
            }

            if (samePropertyDescriptors.Count == 0) return null;
            return (PropertyDescriptor[])samePropertyDescriptors.ToArray(typeof(PropertyDescriptor));
        }

        /// <summary>
        /// Called once from the constructor. Hashtable.Add throws ArgumentException if two
        /// descriptors of one kind share a name, or if the same descriptor appears twice.
        /// </summary>
        private void PopulatePropHashtables()
        {
            foreach (PropertyDescriptor prop in this.props)
            {
                this.OriginalPropNames.Add(prop, prop.Name);

                if (TreeUtils.IsChaptered(prop))
                    this.ChapteredPropHash.Add(prop.Name, prop);
                else
                    this.NonChapteredPropHash.Add(prop.Name, prop);
            }
        }

        /// <summary>
        /// XOR of the descriptor hashes, so order does not matter and wrappers over the same
        /// descriptors in a different order hash alike; an empty collection gives 0.
        /// </summary>
        public override int GetHashCode()
        {
            if (this.props.Count == 0)
                return 0;

            int hashCode = this.props[0].GetHashCode();
            for (int i = 1; i < this.props.Count; i++)
            {
                PropertyDescriptor prop = this.props[i] as PropertyDescriptor;
                hashCode = hashCode ^ prop.GetHashCode();
            }

            return hashCode;
        }

        /// <summary>
        /// Equal when the counts match and every descriptor here has a match in the other, found by
        /// case-insensitive search, with the same exact name and property type; order is ignored.
        /// Example: Name:string, Age:int equals Age:int, Name:string but not Name:string, Age:long.
        /// </summary>
        public override bool Equals(object obj)
        {
            PropertyDescriptorInfo propInfo = obj as PropertyDescriptorInfo;
            if (propInfo == null)
                return false;
            PropertyDescriptorCollection propCollection = propInfo.PropertyDescriptorCollection;
            if (propCollection == null)
                return false;

            if (this.props.Count != propCollection.Count)
                return false;

            foreach (PropertyDescriptor prop in this.props)
            {
                PropertyDescriptor propCompare = propCollection.Find(prop.Name, true);
                if (propCompare == null || propCompare.Name != prop.Name ||
                    propCompare.PropertyType != prop.PropertyType )
                    return false;
            }

            return true;
        }

        #region Cleanup Code

        /// <summary>
        /// Drops the tables; the wrapped collection itself is kept.
        /// </summary>
        protected override void OnDispose()
        {
            if (this.HasChapteredColumns)
                this.chapteredPropHash = null;

            if (this.HasNonChapteredColumns)
                this.nonChapteredPropHash = null;

            this.originalPropNames = null;
        }

        #endregion Cleanup Code
    }
}
