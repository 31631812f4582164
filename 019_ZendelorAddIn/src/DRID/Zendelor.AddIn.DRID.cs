/*
 * Wraps DRID interop COM objects (sheet and value collections, tables, values, string dictionaries
 * and key/value pairs) in managed classes that forward every member to a held COM reference.
 * Interop objects that come back are wrapped in new wrapper instances, and wrapper arguments are
 * unwrapped to their COM objects before the call. A null from COM becomes a null wrapper, and a
 * null wrapper argument is passed on as null. The collections share one shape: an integer indexer,
 * Count, enumeration through an enumerator wrapper, and Clear, Create, Remove and Move.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Drawing;
using Zendelor.AddIn;

namespace Zendelor.AddIn.DRID
{
    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class Sheets : System.Collections.IEnumerable
    {

        /// <exclude />
        internal Zendelor.DRID.Interop.ISheets m_InternalCOMObject;

        /// <exclude />
        [CLSCompliant(false)]
        public Sheets(Zendelor.DRID.Interop.ISheets value)
        {
            // The reference is stored without a null check, so a null value only fails later, with
            // a NullReferenceException on the first member access.
            m_InternalCOMObject = value;
        }



        /// <exclude />
        public Sheet this[int Index]
        {
            get
            {
                // The COM indexer is read twice, once for the null test and once for wrapping, so
                // each access makes two COM calls. The index range and base are not checked here
                // and are left to the COM collection.
                if (m_InternalCOMObject[Index] == null)
                {
                    return null;
                }

                // Every access builds a new Sheet, so two reads of the same index give distinct
                // wrapper instances and reference equality between them does not hold.
                return new Sheet(m_InternalCOMObject[Index]);
            }
        }

        /// <exclude />
        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        /// <exclude />
        public System.Collections.IEnumerator GetEnumerator()
        {
            // Enumeration is non-generic, so a foreach over Sheets sees items typed as object.
            // What each item is depends on SheetsEnumerator.
            return new SheetsEnumerator(m_InternalCOMObject.GetEnumerator());
        }




        /// <exclude />
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <exclude />
        public Sheet Create(
            int IndexBefore = -1
            )
        {
            // IndexBefore goes to COM unchanged. The wrapper gives the default of -1 no meaning of
            // its own.
            Zendelor.DRID.Interop.ISheet result = m_InternalCOMObject.Create(IndexBefore);
            if (result == null)
            {
                return null;
            }
            return new Sheet(result);
        }

        /// <exclude />
        public void Remove(int Index)
        {
            // No bounds check is done here. An out-of-range index is handled by the COM
            // collection.
            m_InternalCOMObject.Remove(Index);
        }

        /// <exclude />
        public void Move(int Index, int NewIndex)
        {
            m_InternalCOMObject.Move(Index, NewIndex);
        }





    }

}
namespace Zendelor.AddIn.DRID
{

    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class Table : Region
    {

        /// <exclude />
        internal Zendelor.DRID.Interop.ITable m_InternalDerivedCOMObject;

        /// <exclude />
        [CLSCompliant(false)]
        public Table(Zendelor.DRID.Interop.ITable value)
            : base(value)
        {
            // The table interface is kept in its own field, next to the reference passed to the
            // Region base constructor. Table-specific members use this field, while ToRegion uses
            // the inherited m_InternalCOMObject.
            m_InternalDerivedCOMObject = value;
        }




        /// <exclude />
        public Region ToRegion()
        {
            try
            {
                // Builds a separate Region wrapper over the inherited COM reference. An
                // InvalidCastException raised here is replaced by a plain System.Exception with a
                // fixed message and no inner exception. Callers must therefore catch Exception,
                // not InvalidCastException.
                return new Region(m_InternalCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new System.Exception("Can't cast Table to DRID.Region");
            }
        }


        /// <exclude />
        public int RowIndex
        {
            get
            {
                return m_InternalDerivedCOMObject.RowIndex;
            }
        }

        /// <exclude />
        public Columns Columns
        {
            get
            {
                // As with the indexers, Columns is read once for the null test and again for
                // wrapping, and each read yields a new wrapper.
                if (m_InternalDerivedCOMObject.Columns == null)
                {
                    return null;
                }

                return new Columns(m_InternalDerivedCOMObject.Columns);
            }
        }

        /// <exclude />
        public Rows Rows
        {
            get
            {
                if (m_InternalDerivedCOMObject.Rows == null)
                {
                    return null;
                }

                return new Rows(m_InternalDerivedCOMObject.Rows);
            }
        }






        /// <exclude />
        public void AssignLayout(Table Table)
        {
            // A null Table is passed to COM as a null interface. Only the ITable reference of the
            // argument is used, not its base Region reference.
            m_InternalDerivedCOMObject.AssignLayout(Table == null ? null : Table.m_InternalDerivedCOMObject);
        }

        /// <exclude />
        public int Assign(Table Table)
        {
            // The integer result comes straight from COM and is not interpreted by the wrapper.
            return m_InternalDerivedCOMObject.Assign(Table == null ? null : Table.m_InternalDerivedCOMObject);
        }

        /// <exclude />
        public void ResetShadowStates(int Cookie)
        {
            m_InternalDerivedCOMObject.ResetShadowStates(Cookie);
        }

        /// <exclude />
        public void SetStates(EState NewState)
        {
            m_InternalDerivedCOMObject.SetStates(NewState);
        }

        /// <exclude />
        public int AssignEx(Table Table)
        {
            // Same unwrapping as Assign, with the result again passed through uninterpreted.
            return m_InternalDerivedCOMObject.AssignEx(Table == null ? null : Table.m_InternalDerivedCOMObject);
        }


    }


}
namespace Zendelor.AddIn.DRID
{

    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class Value
    {

        /// <exclude />
        internal Zendelor.DRID.Interop.IValue m_InternalCOMObject;

        /// <exclude />
        [CLSCompliant(false)]
        public Value(Zendelor.DRID.Interop.IValue value)
        {
            m_InternalCOMObject = value;
        }

        /// <exclude />
        public int Index
        {
            get
            {
                return m_InternalCOMObject.Index;
            }
        }

        /// <exclude />
        public string Text
        {
            get
            {
                return m_InternalCOMObject.Text;
            }
            set
            {
                m_InternalCOMObject.Text = value;
            }
        }

        /// <exclude />
        public Rect BoundingBox
        {
            get
            {
                // A null bounding box from COM gives null, so callers must test before using the
                // Rect.
                if (m_InternalCOMObject.BoundingBox == null)
                {
                    return null;
                }

                return new Rect(m_InternalCOMObject.BoundingBox);
            }
        }

        /// <exclude />
        public int SheetIndex
        {
            get
            {
                return m_InternalCOMObject.SheetIndex;
            }
            set
            {
                m_InternalCOMObject.SheetIndex = value;
            }
        }

        /// <exclude />
        public ESheetSide SheetSide
        {
            get
            {
                // COM holds the side as an int. A C# enum cast does not validate, so an int
                // matching no ESheetSide member still comes back as an ESheetSide value.
                return (ESheetSide)m_InternalCOMObject.SheetSide;
            }
            set
            {
                // The enum is cast back to int for COM. Any ESheetSide value, named or not, is
                // written unchecked.
                m_InternalCOMObject.SheetSide = (int)value;
            }
        }




        /// <exclude />
        public void Assign(Value pVal)
        {
            // Null clears nothing locally; it is handed to COM as a null IValue, and the outcome
            // depends on the COM Assign.
            m_InternalCOMObject.Assign(pVal == null ? null : pVal.m_InternalCOMObject);
        }

        /// <exclude />
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <exclude />
        public void SetSheetRef(int SheetIndex, ESheetSide SheetSide)
        {
            m_InternalCOMObject.SetSheetRef(SheetIndex, SheetSide);
        }

        /// <exclude />
        public void AssignEx(Value Field)
        {
            m_InternalCOMObject.AssignEx(Field == null ? null : Field.m_InternalCOMObject);
        }


    }


}
namespace Zendelor.AddIn.DRID
{

    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class Values : System.Collections.IEnumerable
    {

        /// <exclude />
        internal Zendelor.DRID.Interop.IValues m_InternalCOMObject;

        /// <exclude />
        [CLSCompliant(false)]
        public Values(Zendelor.DRID.Interop.IValues value)
        {
            m_InternalCOMObject = value;
        }



        /// <exclude />
        public Value this[int Index]
        {
            get
            {
                // The same double COM read as the Sheets indexer, once to test for null and once
                // to wrap.
                if (m_InternalCOMObject[Index] == null)
                {
                    return null;
                }

                return new Value(m_InternalCOMObject[Index]);
            }
        }

        /// <exclude />
        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        /// <exclude />
        public System.Collections.IEnumerator GetEnumerator()
        {
            // Enumeration goes through ValuesEnumerator over the COM enumerator and is
            // non-generic.
            return new ValuesEnumerator(m_InternalCOMObject.GetEnumerator());
        }




        /// <exclude />
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <exclude />
        public Value Create(
            int IndexBefore = -1
            )
        {
            // IndexBefore is forwarded as is, like Sheets.Create.
            Zendelor.DRID.Interop.IValue result = m_InternalCOMObject.Create(IndexBefore);
            if (result == null)
            {
                return null;
            }
            return new Value(result);
        }

        /// <exclude />
        public void Remove(int Index)
        {
            m_InternalCOMObject.Remove(Index);
        }

        /// <exclude />
        public void Move(int Index, int NewIndex)
        {
            m_InternalCOMObject.Move(Index, NewIndex);
        }





    }

}
namespace Zendelor.AddIn.DRID
{

    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class StringDictionary : System.Collections.IEnumerable
    {

        /// <exclude />
        internal Zendelor.DRID.Interop.IStringDictionary m_InternalCOMObject;

        /// <exclude />
        internal ItemExistsIndexer m_ItemExistsIndexer;

        /// <exclude />
        [CLSCompliant(false)]
        public StringDictionary(Zendelor.DRID.Interop.IStringDictionary value)
        {
            m_InternalCOMObject = value;
            // The ItemExists helper is created once per dictionary and reused. It keeps a
            // back-reference to this wrapper, so it always queries this wrapper's COM reference.
            m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }

        /// <summary>Gets or sets a string with a given name</summary>
        public string this[string Name]
        {
            get
            {
                // Uses the COM accessor for the named indexed property. How a missing name is
                // handled is decided by COM; ItemExists allows a check before reading.
                return m_InternalCOMObject.get_Item(Name);
            }
            set
            {
                // Writing goes through set_Item, and whether this adds a new name or only replaces
                // an existing one is up to COM.
                m_InternalCOMObject.set_Item(Name, value);
            }
        }

        /// <summary>The number of available strings</summary>
        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }


        /// <exclude />
        public ItemExistsIndexer ItemExists
        {
            get
            {
                return m_ItemExistsIndexer;
            }
        }
        /// <summary>An array of all keys</summary>
        public string[] Keys
        {
            get
            {
                // Each read of Keys makes a new call to COM.
                return m_InternalCOMObject.Keys;
            }
        }
        /// <summary>An array of all values in the same order as the array of keys</summary>
        /// <seealso cref="Keys"/>
        public string[] Values
        {
            get
            {
                return m_InternalCOMObject.Values;
            }
        }

        /// <exclude />
        public System.Collections.IEnumerator GetEnumerator()
        {
            // Enumeration is handed to StringDictionaryEnumerator over the COM enumerator. Items
            // are typed as object.
            return new StringDictionaryEnumerator(m_InternalCOMObject.GetEnumerator());
        }




        /// <exclude />
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <exclude />
        public void Add(string Key, string Value)
        {
            // Duplicate keys are not checked here. Whether Add fails or overwrites is decided by
            // COM.
            m_InternalCOMObject.Add(Key, Value);
        }

        /// <exclude />
        public void Remove(string Key)
        {
            // The key is forwarded unchecked, so removing an absent key behaves as COM defines.
            m_InternalCOMObject.Remove(Key);
        }

        /// <exclude />
        public class ItemExistsIndexer
        {

            /// <exclude />
            private StringDictionary m_Owner;

            /// <exclude />
            public ItemExistsIndexer(StringDictionary Owner)
            {
                m_Owner = Owner;
            }

            /// <exclude />
            public bool this[string Name]
            {
                get
                {
                    // Reads the owner's internal COM field directly, which is allowed because this
                    // class is nested in StringDictionary.
                    return m_Owner.m_InternalCOMObject.get_ItemExists(Name);
                }
            }


        }


    }
}
namespace Zendelor.AddIn.DRID
{

    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class KeyValueStringPair
    {

        /// <exclude />
        internal Zendelor.DRID.Interop.IKeyValueStringPair m_InternalCOMObject;

        /// <exclude />
        [CLSCompliant(false)]
        public KeyValueStringPair(Zendelor.DRID.Interop.IKeyValueStringPair value)
        {
            // The pair is read-only through this wrapper. Key and Value have only getters, each
            // forwarding to COM.
            m_InternalCOMObject = value;
        }



        /// <exclude />
        public string Key
        {
            get
            {
                return m_InternalCOMObject.Key;
            }
        }

        /// <exclude />
        public string Value
        {
            get
            {
                return m_InternalCOMObject.Value;
            }
        }




    }
}
