/*
 * Keeps the fields a constraint reads or writes, in insertion order, with lookups by position or
 * by name. Fields can be added until the owning constraint calls Seal, after which Clear and
 * AddField throw. Name lookups scan the list, so their cost grows with the field count.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// List of FieldInfo objects.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComDefaultInterface(typeof(IFieldInfoList))]
    [System.Runtime.InteropServices.Guid("BA5B92EA-0131-49a3-9D5A-B4E2499CBAF5")]
    public class FieldInfoList : IEnumerable<FieldInfo>, System.Collections.IEnumerable, IFieldInfoList, IFieldInfoList2
    {
        private List<FieldInfo> m_Fields;
        private bool m_Sealed;

        public FieldInfoList()
        {
            m_Fields = new List<FieldInfo>();
            m_Sealed = false;
        }

        internal void Seal()
        {
            m_Sealed = true;
            foreach (FieldInfo fInfo in m_Fields)
            {
                fInfo.Seal();
            }
        }

        internal void Clear()
        {
            if (m_Sealed)
            {
                throw new Exception("List can't be modified");
            }
            m_Fields.Clear();
        }

        internal void AddField(FieldInfo fInfo)
        {
            if (m_Sealed)
            {
                throw new Exception("List can't be modified");
            }

            // There is no check for duplicate names; a repeated name is stored again, and name
            // lookups return the first match.
            m_Fields.Add(fInfo);
        }

        internal bool ExistsField(string Name)
        {
            // Gives the same result as Exists: true when any field has exactly this name, using
            // ordinal, case-sensitive string equality.
            return !(m_Fields.Find(delegate(FieldInfo obj) { return (obj.Name == Name); }) == null);
        }

        public FieldInfo this[int index]
        {
            get { return m_Fields[index]; }
        }

        public int Count
        {
            get { return m_Fields.Count; }
        }

        public FieldInfo this[string index]
        {
            get
            {
                foreach (FieldInfo fInfo in m_Fields)
                {
                    // Returns the first field with this name, or null when none matches.
                    if (fInfo.Name == index) return fInfo;
                }
                return null;
            }
        }

        /// <summary>
        /// An iterator over the live list: items are produced lazily, and adding a field during
        /// enumeration makes the underlying List enumerator throw.
        /// </summary>
        public IEnumerator<FieldInfo> GetEnumerator()
        {            
            foreach (FieldInfo fInfo in m_Fields)
            {
                yield return fInfo;
            }
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public bool Exists(string FieldName)
        {
            foreach (FieldInfo fInfo in m_Fields)
            {
                if (fInfo.Name == FieldName) return true;
            }
            return false;
        }

        /// <summary>
        /// The IFieldInfoList2 members forward to the public ones, so both interfaces report the
        /// same data.
        /// </summary>
        bool IFieldInfoList2.Exists(string FieldName)
        {
            return Exists(FieldName);
        }

        FieldInfo IFieldInfoList2.this[int index]
        {
            get { return this[index]; }
        }

        FieldInfo IFieldInfoList2.this[string index]
        {
            get { return this[index]; }
        }

        int IFieldInfoList2.Count
        {
            get { return Count; }
        }
    }
}
