// Stand-in for the Dictionary object of the scripting run-time COM interop assembly: an ordered key/item map.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Zendelor.Scripting.Interop
{
    public enum CompareMethod
    {
        BinaryCompare = 0,
        TextCompare = 1,
        DatabaseCompare = 2,
    }

    [ComImport, Guid("42C642C1-97E1-11CF-978F-00A02463E06F")]
    public interface IDictionary : IEnumerable
    {
        [System.Runtime.CompilerServices.IndexerName("Item")]
        object this[object Key] { get; set; }
        int Count { get; }
        CompareMethod CompareMode { get; set; }
        void Add(ref object Key, ref object Item);
        bool Exists(ref object Key);
        object Items();
        object Keys();
        void Remove(ref object Key);
        void RemoveAll();
        object get_Item(ref object Key);
        void set_Item(ref object Key, ref object pRetItem);
    }

    [ComImport, Guid("42C642C1-97E1-11CF-978F-00A02463E06E"), CoClass(typeof(DictionaryClass))]
    public interface Dictionary : IDictionary { }

    [ProgId("Scripting.Dictionary"), ClassInterface(ClassInterfaceType.None)]
    public class DictionaryClass : Dictionary, IDictionary
    {
        private readonly List<object> m_Keys = new List<object>();
        private readonly List<object> m_Items = new List<object>();
        private CompareMethod m_Mode = CompareMethod.BinaryCompare;

        private int IndexOf(object key)
        {
            for (int i = 0; i < m_Keys.Count; i++)
            {
                var k = m_Keys[i];
                // Every mode other than binary compares string keys ordinally, ignoring case, in
                // this stub, and that includes values above 2. The scripting run-time instead
                // compares text by the locale, and there a value above 2 names a locale id.
                // Non-string keys fall through to Equals in every mode.
                if (m_Mode != CompareMethod.BinaryCompare && k is string ks && key is string s)
                {
                    if (string.Equals(ks, s, StringComparison.OrdinalIgnoreCase)) return i;
                }
                else if (Equals(k, key)) return i;
            }
            return -1;
        }

        /// <summary>Reading a missing key adds it with an empty item, as the scripting run-time does.</summary>
        public object get_Item(ref object Key)
        {
            int i = IndexOf(Key);
            if (i >= 0) return m_Items[i];
            m_Keys.Add(Key);
            m_Items.Add(null);
            return null;
        }

        public void set_Item(ref object Key, ref object pRetItem)
        {
            int i = IndexOf(Key);
            if (i >= 0) m_Items[i] = pRetItem;
            else { m_Keys.Add(Key); m_Items.Add(pRetItem); }
        }

        [System.Runtime.CompilerServices.IndexerName("Item")]
        public object this[object Key]
        {
            get { return get_Item(ref Key); }
            set { set_Item(ref Key, ref value); }
        }

        public int Count { get { return m_Keys.Count; } }

        public CompareMethod CompareMode
        {
            get { return m_Mode; }
            set
            {
                if (m_Keys.Count > 0) throw new InvalidOperationException("The compare mode can only be set on an empty dictionary.");
                m_Mode = value;
            }
        }

        public void Add(ref object Key, ref object Item)
        {
            if (IndexOf(Key) >= 0) throw new ArgumentException("This key is already associated with an element of this collection.");
            m_Keys.Add(Key);
            m_Items.Add(Item);
        }

        public bool Exists(ref object Key) { return IndexOf(Key) >= 0; }
        public object Items() { return m_Items.ToArray(); }
        public object Keys() { return m_Keys.ToArray(); }

        public void Remove(ref object Key)
        {
            int i = IndexOf(Key);
            if (i < 0) throw new ArgumentException("Element not found.");
            m_Keys.RemoveAt(i);
            m_Items.RemoveAt(i);
        }

        public void RemoveAll() { m_Keys.Clear(); m_Items.Clear(); }

        public IEnumerator GetEnumerator() { return m_Keys.GetEnumerator(); }
    }
}
