using System;
using System.Linq;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCore
{
    /// <summary>
    /// This class represents verification elements as they are used using "DCore.CoDOC.Verify.ModifyDocFieldResultsEx".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class RowElements
    {
        /// <summary>
        /// Order is kept throughout: the engine array is built in the same order the items were
        /// added.
        /// </summary>
        private List<RowElement> m_List;

        public RowElement this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        /// <summary>
        /// Each element becomes a two-element pair of column name then value. For example,
        /// {("Amount", 12), ("Date", d)} becomes { {"Amount", 12}, {"Date", d} }. A null list maps
        /// to null.
        /// </summary>
        internal static Object[] GetDCoreRepresentation(RowElements list)
        {
            if (list == null)
                return null;

            Object[] Elements;
            Elements = new Object[(list.m_List.Count)];

            Int32 i = 0;
            foreach (RowElement Elem in list.m_List)
            {
                Elements[i] = new Object[] { Elem.ColumnName, Elem.Value };
                i++;
            }

            return Elements;
        }

        /// <summary>
        /// Pairs names and values by position. Values must have at least as many entries as
        /// ColumnNames, or indexing throws. Extra values are ignored, and a null ColumnNames throws
        /// when the loop starts.
        /// </summary>
        internal static RowElements CreateFromDCoreRepresentation(String[] ColumnNames, Object[] Values)
        {
            RowElements ret = new RowElements();
            int i = 0;

            foreach (string colName in ColumnNames)
            {
                ret.AddNewItem(colName, Values[i]);
                i++;
            }

            return ret;
        }

        /// <summary>
        /// Get the Count of RowElement entries
        /// </summary>
        public int Count { get { return m_List.Count; } }

        public RowElements()
        {
            m_List = new List<RowElement>();
        }

        /// <summary>
        /// Accepts any value and any column name, including null and duplicate names. Nothing here
        /// checks them against the document's columns.
        /// </summary>
        public RowElement AddNewItem(string ColumnName, Object Value)
        {
            RowElement NewItem = new RowElement(ColumnName, Value);
            m_List.Add(NewItem);
            return NewItem;
        }

        public void RemoveAt(Int32 Index)
        {
            m_List.RemoveAt(Index);
        }

        public void Clear()
        {
            m_List.Clear();
        }

        public RowElementsEnumerator GetEnumerator()
        {
            return new RowElementsEnumerator(m_List.GetEnumerator());
        }
    }
    /// <summary>
    /// This class represents a verification element as it is used in list elements of the class "RowElements".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class RowElement
    {
        private string m_ColumnName;
        private Object m_Value;

        public RowElement(string ColumnName, Object Value)
        {
            m_ColumnName = ColumnName;
            m_Value = Value;
        }

        /// <summary>
        /// Gets or sets the name of the column
        /// </summary>
        /// <value>The name of the column</value>
        public string ColumnName
        {
            get
            {
                return m_ColumnName;
            }
            set
            {
                m_ColumnName = value;
            }
        }

        /// <summary>
        /// Gets or sets the value of the column
        /// </summary>
        /// <value>The value of the column</value>
        public Object Value
        {
            get
            {
                return m_Value;
            }
            set
            {
                m_Value = value;
            }
        }
    }
}
