using System;
using System.Collections.Generic;
using Zendelor.AddIn.DRID;

namespace Zendelor.AddIn
{
    /// <summary>wrapper class of the FieldDictionary class.
    /// <para>
    /// A FieldDictionary object is returned from some DCore class methods.
    /// This wrapper class handles the specialities of the FieldDictionary's item property: 
    /// It can return objects of type Zendelor.AddIn.DRID.Field or Zendelor.AddIn.DRID.Field[]
    /// </para></summary>
    public class FieldDictionary
    {
        /// <summary>
        /// Values are stored as object because an entry may hold either a single Field or a
        /// Field[]. Use GetEntryType to tell which before calling GetField or GetFieldArray.
        /// </summary>
        private System.Collections.Generic.Dictionary<string, object> m_Dict;

        /// <summary>Class constructor.</summary>
        public FieldDictionary()
        {
            m_Dict = new System.Collections.Generic.Dictionary<string, object>();
        }

        /// <summary>Item property, returns objects in the dictionary.</summary>
        /// <param name="Key">and identifier for the dictionary entry to query. Must be of type string.</param>
        public object this[string Key]
        {
            get
            {
                // A missing key is reported here with a message naming the key, not with the
                // dictionary's own KeyNotFoundException. The other accessors below do not check
                // first, so they throw that KeyNotFoundException instead.
                if (m_Dict.ContainsKey(Key) == false)
                {
                    throw new Exception("Element " + Key + " not found in the FieldDictionary");
                }
                return m_Dict[Key];
            }
            // The setter is internal: add-in code can only insert through Add, which rejects
            // duplicates. The proxy library itself may overwrite an entry.
            internal set
            {
                // Assigning through the indexer replaces an existing entry instead of throwing.
                // This is the one path that tolerates a duplicate key.
                m_Dict[Key] = value;
            }
        }

        ///<summary>returns the type of the items passed by s in specific dictionary entry. </summary>
        ///<param name="Key">the key of the entry, of type string.</param>
        /// <returns>Returns EFieldEntryType.etField for a single field, EFieldEntryType.etFieldArray 
        ///for an array of fields or EFieldEntryType.etUnknown if the entry is not of type Field or Field[].</returns>
        public EFieldEntryType GetEntryType(string Key)
        {
            // The comparison is on the exact runtime type, so a subclass of Field or Field[]
            // yields etUnknown. A null value throws NullReferenceException from GetType, and a
            // missing key throws KeyNotFoundException.
            if (m_Dict[Key].GetType() == typeof(Field))
            {
                return EFieldEntryType.etField;
            }
            if (m_Dict[Key].GetType() == typeof(Field[]))
            {
                return EFieldEntryType.etFieldArray;
            }
            return EFieldEntryType.etUnknown;
        }

        /// <summary>Returns the item of the FieldDictionary as Field.
        /// <para>
        /// Throws an exception if it is not of type Field.</para>
        /// </summary>
        /// <param name="Key">the key of the entry, of type string.</param>
        /// <returns>A Field.</returns>
        public Zendelor.AddIn.DRID.Field GetField(string Key)
        {
            // The exact-type check means a subclass of Field is rejected here, even though the
            // cast below would accept it.
            if (m_Dict[Key].GetType() != typeof(Field))
            {
                throw new Exception("Element " + Key + " in the FieldDictionary is not of type Zendelor.AddIn.DRID.Field");
            }
            return (Field)m_Dict[Key];
        }

        /// <summary>Returns the item of the FieldDictionary as Field array.
        /// <para>
        /// Throws an exception if it is not of type Field[].</para>
        /// </summary>
        /// <param name="Key">the key of the entry, of type string.</param>
        /// <returns>A Field array.</returns>
        public Zendelor.AddIn.DRID.Field[] GetFieldArray(string Key)
        {
            // A Field[] reported as etFieldArray passes this check, while an object[] that happens
            // to hold Field items does not.
            if (m_Dict[Key].GetType() != typeof(Field[]))
            {
                throw new Exception("Element " + Key + " in the FieldDictionary is not of type Zendelor.AddIn.DRID.Field[]");
            }
            return (Field[])m_Dict[Key];
        }

        /// <summary>Adds the specified key and value to the dictionary.</summary>
        /// <param name="Key">The key of the entry to add. Must be of type string</param>
        /// <param name="Value">The value of the entry to add.</param>
        public void Add(string Key, object Value)
        {
            // A duplicate key throws ArgumentException and a null key throws
            // ArgumentNullException, both from Dictionary.Add.
            m_Dict.Add(Key, Value);
        }

        /// <summary>clears the dictionary.</summary>
        internal void Clear()
        {
            m_Dict.Clear();
        }

        /// <summary>Returns true if the FieldDictionary has the specified key.</summary>
        /// <param name="Key">the key to search, of type string.</param>
        public bool ContainsKey(string Key)
        {
            return m_Dict.ContainsKey(Key);
        }

        /// <summary>Returns true if the FieldDictionary has the specified value.</summary>
        /// <param name="Value">The value to search in the dictionary.</param>
        public bool ContainsValue(object Value)
        {
            return m_Dict.ContainsValue(Value);
        }

        /// <summary>Returns the number of elements in the FieldDictionary.</summary>
        public int Count
        {
            get { return m_Dict.Count; }
        }

        /// <summary>Returns the keys of the FieldDictionary in a single array.</summary>
        public string[] Keys
        {
            get
            {
                // The array is sized from the current count and filled in dictionary enumeration
                // order. The order is not guaranteed to match insertion order once entries have
                // been removed.
                string[] returnVal = new string[m_Dict.Keys.Count];
                int i = 0;
                foreach (string o in m_Dict.Keys)
                {
                    returnVal[i] = o;
                    i += 1;
                }

                return returnVal;
            }
        }

        /// <summary>Returns the values of the FieldDictionary in a single array.</summary>
        public object[] Values
        {
            get
            {
                // Values come out in the same enumeration order as Keys, so Keys[i] and Values[i]
                // belong together as long as the dictionary is not changed between the two calls.
                object[] returnVal = new object[m_Dict.Values.Count];
                int i = 0;
                foreach (object o in m_Dict.Values)
                {
                    returnVal[i] = o;
                    i += 1;
                }

                return returnVal;
            }
        }

        /// <summary>Deletes the specified item from the FieldDictionary.</summary>
        /// <param name="Key">The key of the entry to remove, of type string.</param>
        internal bool Remove(string Key)
        {
            return m_Dict.Remove(Key);
        }
    }


}
