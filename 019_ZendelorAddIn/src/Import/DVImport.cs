using System;
using System.Collections.Generic;
using System.Linq;

using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.Import
{
    /// <summary>
    /// This class represents a list of import batches as it the result of using Tool.Import.GetBatchList.
    /// </summary>
    [CLSCompliant(true)]
    public class BatchList
    {
        /// <summary>
        /// Unlike the filter lists, this list enumerates through the plain List enumerator, and
        /// items can be added empty and filled in later.
        /// </summary>
        private List<BatchListItem> m_List;

        public BatchListItem this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        public Int32 Count { get { return m_List.Count; } }

        public BatchList()
        {
            m_List = new List<BatchListItem>();
        }

        public BatchListItem AddNewItem(string Id, string DisplayName, EState State)
        {
            BatchListItem NewItem = new BatchListItem(Id, DisplayName, State);
            m_List.Add(NewItem);
            return NewItem;
        }

        /// <summary>
        /// Adds an item with empty Id and DisplayName and the eImpNoState state, for the caller to
        /// fill in afterwards.
        /// </summary>
        public BatchListItem AddNewItem()
        {
            BatchListItem NewItem = new BatchListItem();
            m_List.Add(NewItem);
            return NewItem;
        }

        public void RemoveAt(Int32 Index)
        {
            m_List.RemoveAt(Index);
        }

        /// <summary>
        /// Nulls the fields and slots of each item before emptying the list, then forces a
        /// collection. Any item the caller still references keeps only null Id and DisplayName
        /// afterwards.
        /// </summary>
        public void Clear()
        {

            for (int listItem = 0; listItem < m_List.Count; listItem++)
            {
                m_List[listItem].DisplayName = null;
                m_List[listItem].Id = null;
                m_List[listItem] = null;
            }
            m_List.Clear();
            // The collection runs twice with a finalizer wait after each. Objects released only by
            // finalizers in the first pass are reclaimed in the second. This blocks the calling
            // thread, so frequent calls are costly.
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();

        }

        public List<BatchListItem>.Enumerator GetEnumerator()
        {
            return m_List.GetEnumerator();
        }
    }

    /// <summary>
    /// This class represents a batch as are used in the import list.
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class BatchListItem
    {
        private String m_Id;
        private String m_DisplayName;
        private EState m_State;

        public BatchListItem(String Id, String DisplayName, EState State)
        {
            m_Id = Id;
            m_DisplayName = DisplayName;
            m_State = State;
        }
        /// <summary>
        /// Empty strings rather than null, so ToString and callers see "" for a fresh item.
        /// </summary>
        public BatchListItem()
        {
            m_Id = string.Empty;
            m_DisplayName = string.Empty;
            m_State = EState.eImpNoState;
        }

        /// <summary>
        /// Joins Id, DisplayName and the numeric state with the given delimiter. For example, Id
        /// "B1", name "Batch", delimiter ";" and a state whose value is 2 give "B1;Batch;2". A null
        /// delimiter or null fields simply add nothing.
        /// </summary>
        public String ToString(String delimiter)
        {
            // The state is written as its integer value, not its name, so parsing this text back
            // needs the enum's numeric values.
            return m_Id + delimiter + m_DisplayName + delimiter + Convert.ToInt32(m_State);
        }

        /// <summary>
        /// Gets or sets the batch name.
        /// </summary>
        /// <value>The batch name.</value>
        public String Id
        {
            get
            {
                return m_Id;
            }
            set
            {
                m_Id = value;
            }
        }
        /// <summary>
        /// Gets or sets the batch display name.
        /// </summary>
        /// <value>The batch display name.</value>
        public String DisplayName
        {
            get
            {
                return m_DisplayName;
            }
            set
            {
                m_DisplayName = value;
            }
        }
        /// <summary>
        /// Gets or sets the batch state.
        /// </summary>
        /// <value>The batch state.</value>
        public EState State
        {
            get
            {
                return m_State;
            }
            set
            {
                m_State = value;
            }
        }

    }

    /// <summary>
    /// This class represents a list of filters as they are used for selecting documents to import using Tool.Import.Do
    /// (see DCore multi-purpose interface).
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class ImportFilterList
    {
        /// <summary>
        /// Same rules as ExportFilterList: insertion order is kept, and the engine form is an array
        /// of subject, operator text and operand triples.
        /// </summary>
        private List<ImportFilterListItem> m_List;

        public ImportFilterListItem this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        /// <summary>
        /// An empty list gives an empty array, never null. Each triple looks like { Name, "=", "x"
        /// }.
        /// </summary>
        internal object[] GetDCoreRepresentation()
        {
            object[] ret;
            ret = new object[(m_List.Count)];

            Int32 i = 0;
            foreach (ImportFilterListItem filter in m_List)
            {
                ret[i] = new object[] { filter.Operand1, ImportFilterListItem.GetDCoreRepresentationForOp(filter.Operator), filter.Operand2 };
                i++;
            }


            return ret;
        }

        /// <summary>
        /// Rebuilds the list from the engine's triples. Subject and operator are read as strings,
        /// the operand as the engine hands it back. Unknown operator text throws.
        /// </summary>
        internal static ImportFilterList CreateFromDCoreRepresentation(object[] arr)
        {
            ImportFilterList ret = new ImportFilterList();

            foreach (object[] filter in arr)
            {
                String subject = (String)filter[0];
                String op = (String)filter[1];
                object comparubleWithSubject = filter[2];

                ret.AddNewItem(subject, ImportFilterListItem.GetOpEnumFromDCoreRepresentation(op), comparubleWithSubject);
            }

            return ret;
        }
        /// <summary>
        /// Get the Count of ImportFilterListItems
        /// </summary>
        /// <value>The count of ImportFilterListItems</value>
        public Int32 Count { get { return m_List.Count; } }

        public ImportFilterList()
        {
            m_List = new List<ImportFilterListItem>();
        }

        /// <summary>
        /// The operand goes through Converter.EnsureAllowedObjectType before it is stored.
        /// </summary>
        public ImportFilterListItem AddNewItem(EFieldName Operand1, EFilterOperator Operator, object Operand2)
        {
            ImportFilterListItem NewItem = new ImportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
            m_List.Add(NewItem);
            return NewItem;
        }

        /// <summary>
        /// Adds a new item to the current list.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: EFieldName,String</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String</param>
        /// <returns>a new filter criteria in the current filter list</returns>
        public ImportFilterListItem AddNewItem(string Operand1, EFilterOperator Operator, object Operand2)
        {
            ImportFilterListItem NewItem = new ImportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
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

        public ImportFilterListEnumerator GetEnumerator()
        {
            return new ImportFilterListEnumerator(m_List.GetEnumerator());
        }
    }
    /// <summary>
    /// This class represents a filter item as it is used in list elements of the class "ImportFilterList".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class ImportFilterListItem
    {
        private Object m_Operand1;
        private Zendelor.AddIn.DCore.EFilterOperator m_Operator;
        private Object m_Operand2;

        /// <summary>
        /// Initializes a new instance of the <see cref="ImportFilterListItem"/> class.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: EFieldName, String.</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String.</param>
        public ImportFilterListItem(EFieldName Operand1, EFilterOperator Operator, Object Operand2)
        {
            m_Operand1 = Operand1;
            m_Operator = Operator;
            m_Operand2 = Operand2;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ImportFilterListItem"/> class.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: EFieldName, String.</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String.</param>
        public ImportFilterListItem(string Operand1, EFilterOperator Operator, Object Operand2)
        {
            m_Operand1 = Operand1;
            m_Operator = Operator;
            m_Operand2 = Operand2;
        }

        /// <summary>
        /// Must mirror GetOpEnumFromDCoreRepresentation and match the export filter classes,
        /// because the engine uses the same operator text for both.
        /// </summary>
        internal static string GetDCoreRepresentationForOp(EFilterOperator op)
        {
            switch (op)
            {
                case EFilterOperator.Equal:
                    return "=";
                case EFilterOperator.Unequal:
                    return "<>";
                case EFilterOperator.Greater:
                    return ">";
                case EFilterOperator.Less:
                    return "<";
                case EFilterOperator.GreaterOrEqual:
                    return ">=";
                case EFilterOperator.LessOrEqual:
                    return "<=";
                default:
                    throw new Exception("Invalid filter operator");
            }
        }

        /// <summary>
        /// The parse is exact. Null, padded text or unknown operators throw.
        /// </summary>
        internal static EFilterOperator GetOpEnumFromDCoreRepresentation(String op)
        {
            switch (op)
            {
                case "=":
                    return EFilterOperator.Equal;
                case "<>":
                    return EFilterOperator.Unequal;
                case ">":
                    return EFilterOperator.Greater;
                case "<":
                    return EFilterOperator.Less;
                case ">=":
                    return EFilterOperator.GreaterOrEqual;
                case "<=":
                    return EFilterOperator.LessOrEqual;
                default:
                    throw new Exception("Invalid filter string");
            }
        }
        /// <summary>
        /// Gets or sets the Operand1.
        /// </summary>
        /// <value>The operand1 of the filter callback.</value>
        public Object Operand1
        {
            get
            {
                return m_Operand1;
            }
            // Accepts only an exact String or EFieldName. Null or any other runtime type throws.
            set
            {
                if(value == null)
                    throw new Exception("Null is not allowed");


                if (
                        (value.GetType() != typeof(String)) &&
                        (value.GetType() != typeof(EFieldName))
                    )
                    throw new Exception("Invalid type " + value.GetType().FullName);

                m_Operand1 = value;
            }
        }
        /// <summary>
        /// Gets or sets the Operator.
        /// </summary>
        /// <value>The Operator of the filter callback.</value>
        public EFilterOperator Operator
        {
            get
            {
                return m_Operator;
            }
            set
            {
                m_Operator = value;
            }
        }
        /// <summary>
        /// Gets or sets the second operand of the filter callback.
        /// </summary>
        /// <value>The operand2 of the filter callback.</value>
        public Object Operand2
        {
            get
            {
                return m_Operand2;
            }
            // The value is validated and possibly converted, so the getter may return a different
            // object from the one assigned.
            set
            {
                m_Operand2 = Converter.EnsureAllowedObjectType(value);
            }
        }

    }
}
