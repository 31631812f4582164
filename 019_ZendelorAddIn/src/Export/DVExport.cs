using System;
using System.Linq;
using System.Collections.Generic;

using Zendelor.AddIn.DCore;


namespace Zendelor.AddIn.Export
{
    /// <summary>
    /// This class represents a list of filters as they are used for selecting documents to export using Tool.Export.Do
    /// (see DCore multi-purpose interface).
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class ExportFilterList
    {
        /// <summary>
        /// Items keep their insertion order, and the engine receives them in that order.
        /// </summary>
        private List<ExportFilterListItem> m_List;

        public ExportFilterListItem this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        /// <summary>
        /// Each filter becomes a three-element array of subject, operator text and operand. For
        /// example, (Name, GreaterOrEqual, 5) gives { Name, "&gt;=", 5 }. An empty list gives an
        /// empty array, never null.
        /// </summary>
        internal object[] GetDCoreRepresentation()
        {
            object[] ret;
            ret = new object[(m_List.Count)];

            Int32 i = 0;
            foreach (ExportFilterListItem filter in m_List)
            {
                // Operand1 is passed as stored, so an EFieldName goes out as a boxed enum and a
                // string goes out as a string.
                ret[i] = new object[] { filter.Operand1, ExportFilterListItem.GetDCoreRepresentationForOp(filter.Operator), filter.Operand2 };
                i++;
            }


            return ret;
        }

        /// <summary>
        /// Rebuilds a list from the engine's form. The subject always comes back as a string name,
        /// the operand as the engine hands it back. An unknown operator text throws.
        /// </summary>
        internal static ExportFilterList CreateFromDCoreRepresentation(object[] arr)
        {
            ExportFilterList ret = new ExportFilterList();

            foreach (object[] filter in arr)
            {
                String subject = (String)filter[0];
                String op = (String)filter[1];
                // The operand goes through the same allowed-type check as user input.
                object comparubleWithSubject = filter[2];

                ret.AddNewItem(subject, ExportFilterListItem.GetOpEnumFromDCoreRepresentation(op), comparubleWithSubject);
            }

            return ret;
        }

        public Int32 Count { get { return m_List.Count; } }
        /// <summary>
        /// Initializes a new instance of the <see cref="T:ExportFilterList"/> class.
        /// </summary>
        public ExportFilterList()
        {
            m_List = new List<ExportFilterListItem>();
        }

        /// <summary>
        /// Operand2 is checked and possibly converted by Converter.EnsureAllowedObjectType before
        /// it is stored. Its documented allowed types are DateTime, Byte, Int16, Int32 and String.
        /// </summary>
        public ExportFilterListItem AddNewItem(EFieldName Operand1, EFilterOperator Operator, object Operand2)
        {
            ExportFilterListItem NewItem = new ExportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
            m_List.Add(NewItem);
            return NewItem;
        }
        /// <summary>
        /// Adds a new item to the current list.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: EFieldName, string</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String</param>
        /// <returns>a new filter criteria in the current filter list</returns>
        public ExportFilterListItem AddNewItem(String Operand1, EFilterOperator Operator, object Operand2)
        {
            ExportFilterListItem NewItem = new ExportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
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

        public ExportFilterListEnumerator GetEnumerator()
        {
            return new ExportFilterListEnumerator(m_List.GetEnumerator());
        }
    }

    /// <summary>
    /// This class represents a filter item as it is used in list elements of the class "ExportFilterList".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class ExportFilterListItem
    {
        /// <summary>
        /// Operand1 is held as an object so that it can be either an EFieldName or a field name
        /// string.
        /// </summary>
        private Object m_Operand1;
        private Zendelor.AddIn.DCore.EFilterOperator m_Operator;
        /// <summary>
        /// Operand2 holds the comparison value in one of the types allowed by
        /// Converter.EnsureAllowedObjectType.
        /// </summary>
        private Object m_Operand2;
        /// <summary>
        /// Initializes a new instance of the <see cref="T:ExportFilterListItem"/> class.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: EFieldName, String.</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String</param>
        public ExportFilterListItem(EFieldName Operand1, EFilterOperator Operator, Object Operand2)
        {
            m_Operand1 = Operand1;
            m_Operator = Operator;
            m_Operand2 = Operand2;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="T:ExportFilterListItem"/> class.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: EFieldName, String.</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String</param>
        public ExportFilterListItem(String Operand1, EFilterOperator Operator, Object Operand2)
        {
            m_Operand1 = Operand1;
            m_Operator = Operator;
            m_Operand2 = Operand2;
        }

        /// <summary>
        /// Must stay the exact inverse of GetOpEnumFromDCoreRepresentation so that filters survive
        /// a round trip. "&lt;&gt;" is the engine's spelling of not-equal, not "!=".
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
        /// The match is exact. A null string, padded text or "!=" all throw.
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

        public Object Operand1
        {
            get
            {
                return m_Operand1;
            }
            // Only an exact String or EFieldName is accepted. Null throws, and so does any other
            // type, including a boxed integer that holds a valid EFieldName value.
            set
            {
                if (value == null)
                    throw new Exception("Null is not allowed");


                if (
                        (value.GetType() != typeof(String)) &&
                        (value.GetType() != typeof(EFieldName))
                    )
                    throw new Exception("Invalid type " + value.GetType().FullName);

                m_Operand1 = value;
            }
        }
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
        public Object Operand2
        {
            get
            {
                return m_Operand2;
            }
            // The value is checked by Converter.EnsureAllowedObjectType and may be converted, so
            // the getter can return a different object from the one set.
            set
            {
                m_Operand2 = Converter.EnsureAllowedObjectType(value);
            }
        }

    }
    /// <summary>
    /// This class represents a list of filters as they are used for exporting signals using Tool.ExportSignals.Signals
    /// </summary>
    [CLSCompliant(true)]
    public class ExportFilterSignalList
    {
        /// <summary>
        /// Same layout and rules as ExportFilterList, but the subject is an ESignalAttribute or a
        /// signal attribute name.
        /// </summary>
        private List<ExportFilterSignalListItem> m_List;

        public ExportFilterSignalListItem this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        /// <summary>
        /// Each filter becomes a three-element array of subject, operator text and operand, in list
        /// order. An empty list gives an empty array.
        /// </summary>
        internal object[] GetDCoreRepresentation()
        {
            object[] ret;
            ret = new object[(m_List.Count)];

            Int32 i = 0;
            foreach (ExportFilterSignalListItem filter in m_List)
            {
                ret[i] = new object[] { filter.Operand1, ExportFilterSignalListItem.GetDCoreRepresentationForOp(filter.Operator), filter.Operand2 };
                i++;
            }


            return ret;
        }

        /// <summary>
        /// Subject and operator are read as strings, so the subject comes back as a string even
        /// when an enum was sent; an unknown operator text throws.
        /// </summary>
        internal static ExportFilterSignalList CreateFromDCoreRepresentation(object[] arr)
        {
            ExportFilterSignalList ret = new ExportFilterSignalList();

            foreach (object[] filter in arr)
            {
                String subject = (string)filter[0];
                String op = (string)filter[1];
                object comparubleWithSubject = filter[2];

                ret.AddNewItem(subject, ExportFilterSignalListItem.GetOpEnumFromDCoreRepresentation(op), comparubleWithSubject);
            }

            return ret;
        }

        /// <summary>
        /// Get the Count of ExportFilterSignalListItems
        /// </summary>
        /// <value>The count of ExportFilterSignalListItems</value>
        public Int32 Count { get { return m_List.Count; } }

        public ExportFilterSignalList()
        {
            m_List = new List<ExportFilterSignalListItem>();
        }

        /// <summary>
        /// The operand goes through Converter.EnsureAllowedObjectType before storage.
        /// </summary>
        public ExportFilterSignalListItem AddNewItem(ESignalAttribute Operand1, EFilterOperator Operator, object Operand2)
        {
            ExportFilterSignalListItem NewItem = new ExportFilterSignalListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
            m_List.Add(NewItem);
            return NewItem;
        }
        /// <summary>
        /// Adds a new item to the current list.  
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: ESignalAttribute,string.</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be: DateTime, Byte, Int16, Int32, String.</param>
        /// <returns>a new filter criteria in the current filter list</returns>
        public ExportFilterSignalListItem AddNewItem(string Operand1, EFilterOperator Operator, object Operand2)
        {
            ExportFilterSignalListItem NewItem = new ExportFilterSignalListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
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

        public ExportFilterSignalListEnumerator GetEnumerator()
        {
            return new ExportFilterSignalListEnumerator(m_List.GetEnumerator());
        }
    }

    /// <summary>
    /// This class represents a filter item as it is used in list elements of the class "ExportFilterSignalList".
    /// </summary>
    [CLSCompliant(true)]
    public class ExportFilterSignalListItem
    {
        private Object m_Operand1;
        private Zendelor.AddIn.DCore.EFilterOperator m_Operator;
        private Object m_Operand2;
        /// <summary>
        /// Initializes a new instance of the <see cref="T:ExportFilterSignalListItem"/> class.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: ESignalAttribute, String.</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String</param>
        public ExportFilterSignalListItem(ESignalAttribute Operand1, EFilterOperator Operator, Object Operand2)
        {
            m_Operand1 = Operand1;
            m_Operator = Operator;
            m_Operand2 = Operand2;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="T:ExportFilterSignalListItem"/> class.
        /// </summary>
        /// <param name="Operand1">the subject of filter operation can be: ESignalAttribute, String.</param>
        /// <param name="Operator">The operator.</param>
        /// <param name="Operand2">The operand is the object that is compared with the subject of filter operation by the filter operator. this object can be DateTime, Byte, Int16, Int32, String</param>
        public ExportFilterSignalListItem(string Operand1, EFilterOperator Operator, Object Operand2)
        {
            m_Operand1 = Operand1;
            m_Operator = Operator;
            m_Operand2 = Operand2;
        }

        /// <summary>
        /// Keep this in step with GetOpEnumFromDCoreRepresentation below and with the same mapping
        /// in the other filter item classes.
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
        /// The parse is exact and case-sensitive. Null or unknown text throws.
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
        /// Gets or sets the first operand of the filter callback.
        /// </summary>
        /// <value>The operand1 of the filter callback.</value>
        public Object Operand1
        {
            get
            {
                return m_Operand1;
            }
            // Only an exact String or ESignalAttribute is accepted. Null throws, as does an
            // integer holding a valid attribute value.
            set
            {
                if (value == null)
                    throw new Exception("Null is not allowed");


                if (
                        (value.GetType() != typeof(String)) &&
                        (value.GetType() != typeof(ESignalAttribute))
                    )
                    throw new Exception("Invalid type " + value.GetType().FullName);

                m_Operand1 = value;
            }
        }
        /// <summary>
        /// Gets or sets the filter operator.
        /// </summary>
        /// <value>The filter operator.</value>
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
            // Runs the same allowed-type check and conversion as AddNewItem.
            set
            {
                m_Operand2 = Converter.EnsureAllowedObjectType(value);
            }
        }

    }

}
