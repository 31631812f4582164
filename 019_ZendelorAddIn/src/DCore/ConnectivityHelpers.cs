using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCore
{
    #region Sorting Lists
    /// <summary>
    /// This class represents a sort criterion.
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class SortListItem
    {
        /// <summary>
        /// The operand is kept as given and only the direction is checked when it is turned into
        /// the engine's "asc" or "desc" text.
        /// </summary>
        private String m_Operand;
        private ESortOperator m_SortDirection;

        public SortListItem(String Operand, ESortOperator SortDirection)
        {
            m_Operand = Operand;
            m_SortDirection = SortDirection;
        }

        public String Operand
        {
            get
            {
                return m_Operand;
            }
            set
            {
                m_Operand = value;
            }
        }
        public ESortOperator SortDirection
        {
            get
            {
                return m_SortDirection;
            }
            set
            {
                m_SortDirection = value;
            }
        }

        /// <summary>
        /// Turns a direction into the engine's text form. This must stay the exact inverse of
        /// GetOpEnumFromDCoreRepresentation so that a criterion read back from the engine matches
        /// the one written.
        /// </summary>
        internal static string GetDCoreRepresentationForOp(ESortOperator op)
        {
            switch (op)
            {
                case ESortOperator.Acending:
                    return "asc";
                case ESortOperator.Descending:
                    return "desc";
                // Any value outside the two named directions, such as an integer cast to the enum,
                // is rejected here instead of being sent on.
                default:
                    throw new Exception("Invalid sort operator");
            }
        }

        /// <summary>
        /// Parses the engine's text form back into a direction. The match is exact and
        /// case-sensitive, so "ASC" or " asc" throws.
        /// </summary>
        internal static ESortOperator GetOpEnumFromDCoreRepresentation(String op)
        {
            switch (op)
            {
                case "asc":
                    return ESortOperator.Acending;
                case "desc":
                    return ESortOperator.Descending;
                // A null string also lands here and throws, because no case matches null.
                default:
                    throw new Exception("Invalid sort string");
            }
        }
    }
    #endregion

    /// <summary>
    /// This class represents a list of table layout columns as they are returned by accessing the signals using "CoDOC.Import.GetSignalsEx".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class TableLayout
    {
        /// <summary>
        /// The list is filled once by the constructor. There is no public Add or Remove, so script
        /// code sees the engine's result read-only.
        /// </summary>
        private List<TableLayoutColumn> m_List;

        public TableLayoutColumn this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        /// <summary>
        /// Gets the count of table layout columns.
        /// </summary>
        /// <value>The count of TableLayout</value>
        public int Count
        {
            get
            {
                return m_List.Count;
            }
        }

        /// <summary>
        /// Expects an object[] whose entries are each an object[] of at least two elements: the
        /// column name as a string at index 0 and the engine's variant type code at index 1. A null
        /// input gives an empty list. An entry of any other shape throws an InvalidCastException or
        /// IndexOutOfRangeException.
        /// </summary>
        internal TableLayout(object inObject)
        {
            m_List = new List<TableLayoutColumn>();

            if (inObject != null)
            {
                object[] arr = (object[])inObject;

                foreach (object[] arr2 in arr)
                {
                    String Name = (String)arr2[0];
                    // The variant type code is mapped to a .NET Type here. The column then stores
                    // only that type's FullName, for example "System.String".
                    Type DataType = Converter.ConvertVBVarTypeToType(arr2[1]);

                    TableLayoutColumn Entry = new TableLayoutColumn(Name, DataType);

                    m_List.Add(Entry);
                }
            }

        }

        public TableLayoutEnumerator GetEnumerator()
        {
            return new TableLayoutEnumerator(m_List.GetEnumerator());
        }
    }
    /// <summary>
    /// This class represents a table layout column as it is used in list elements of the class "TableLayout".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class TableLayoutColumn
    {
        private String m_Name;
        private String m_DataType;

        /// <summary>
        /// Stores DataType.FullName, so a null Type throws a NullReferenceException here.
        /// </summary>
        public TableLayoutColumn(String Name, Type DataType)
        {
            m_Name = Name;
            m_DataType = DataType.FullName;
        }

        /// <summary>
        /// Takes the type name as given, without checking that it names a real type.
        /// </summary>
        public TableLayoutColumn(String Name, String DataType)
        {
            m_Name = Name;
            m_DataType = DataType;
        }

        /// <summary>
        /// Gets the name of the column
        /// </summary>
        /// <value>The name of the column</value>
        public string Name
        {
            get
            {
                return m_Name;
            }
        }

        /// <summary>
        /// Gets the type of the column
        /// </summary>
        /// <value>The type of the column</value>
        public string DataType
        {
            get
            {
                return m_DataType;
            }
        }
    }


    /// <summary>
    /// This class represents a list of client assess rights as are retuned when using "CoDOC.List.GetClientList".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class ClientList
    {
        /// <summary>
        /// Filled only by the constructor. Script code can read and enumerate it but cannot change
        /// it.
        /// </summary>
        private List<ClientListItem> m_List;

        public ClientListItem this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        public Int32 Count
        {
            get
            {
                return m_List.Count;
            }
        }

        /// <summary>
        /// Expects an object[] of object[] entries laid out as Id then Name. Index 0 must be a
        /// boxed Int32: unboxing any other numeric type, such as a boxed Int16, throws an
        /// InvalidCastException. A null input gives an empty list.
        /// </summary>
        internal ClientList(object inObject)
        {
            m_List = new List<ClientListItem>();

            if (inObject != null)
            {
                object[] arr = (object[])inObject;

                foreach (object[] arr2 in arr)
                {
                    Int32 Id = (Int32)arr2[0];
                    String Name = (String)arr2[1];

                    ClientListItem Entry = new ClientListItem(Id, Name);

                    m_List.Add(Entry);
                }
            }

        }

        public ClientListEnumerator GetEnumerator()
        {
            return new ClientListEnumerator(m_List.GetEnumerator());
        }
    }
    /// <summary>
    /// This class represents a client assess right as it is used in list elements of the class "ClientList".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class ClientListItem
    {
        private Int32 m_Id;
        private String m_Name;

        public ClientListItem(Int32 Id, String Name)
        {
            m_Id = Id;
            m_Name = Name;
        }

        /// <summary>
        /// Gets the Id of the client access per list item
        /// </summary>
        /// <value>The Id of the client access</value>
        public Int32 Id
        {
            get
            {
                return m_Id;
            }
        }

        /// <summary>
        /// Gets the name of the client access per list item
        /// </summary>
        /// <value>The name of the client access</value>
        public String Name
        {
            get
            {
                return m_Name;
            }
        }
    }


    /// <summary>
    /// This class represents a list of queues.
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class QueueInfoList
    {
        /// <summary>
        /// Filled only by the constructor, with the same read-only shape as ClientList.
        /// </summary>
        private List<QueueInfoListItem> m_List;

        public QueueInfoListItem this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }
        /// <summary>
        /// Gets the count of QueueInfoListItems
        /// </summary>
        /// <value>The count of QueueInfoListItems</value>
        public Int32 Count
        {
            get
            {
                return m_List.Count;
            }
        }

        /// <summary>
        /// Expects an object[] of object[] entries with a boxed Int32 Id at index 0 and a string at
        /// index 1. A null input gives an empty list.
        /// </summary>
        internal QueueInfoList(object inObject)
        {
            m_List = new List<QueueInfoListItem>();

            if (inObject != null)
            {
                object[] arr = (object[])inObject;
                // The locals are declared outside the loop and overwritten on every pass. Each
                // entry still gets its own QueueInfoListItem.
                Int32 Id;
                string Name;
                string DisplayName;
                
                foreach (object[] arr2 in arr)
                {
                    Id = (Int32)arr2[0];
                    Name = (string)arr2[1];
                    DisplayName = (string)arr2[1];

                    QueueInfoListItem Entry = new QueueInfoListItem(Id, Name, DisplayName);

                    m_List.Add(Entry);
                }
            }

        }

        public QueueInfoListEnumerator GetEnumerator()
        {
            return new QueueInfoListEnumerator(m_List.GetEnumerator());
        }
    }

    /// <summary>
    /// This class represents a queue as it is used in list elements of the class "QueueInfoList".
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class QueueInfoListItem
    {
        private Int32 m_Id;
        private string m_Name;
        private string m_DisplayName;

        public QueueInfoListItem(Int32 Id, string Name, string DisplayName)
        {
            m_Id = Id;
            m_Name = Name;
            m_DisplayName = DisplayName;
        }
        /// <summary>
        /// Reads a single queue from a three-element array laid out as Id, Name, DisplayName. A
        /// null input returns null instead of throwing, so callers must check the result.
        /// </summary>
        internal static QueueInfoListItem CreateQueueInfoListItemFromDCoreRepresentation(object inObj)
        {
            if (inObj == null)
                return null;

            object[] arr = (object[])inObj;
            // Index 0 must unbox as Int32, and an array shorter than three elements throws.
            return new QueueInfoListItem((Int32)arr[0], (string)arr[1], (string)arr[2]);
        }

        /// <summary>
        /// Gets the ID.
        /// </summary>
        /// <value>The ID.</value>
        public Int32 Id
        {
            get
            {
                return m_Id;
            }
        }
        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get
            {
                return m_Name;
            }
        }
        /// <summary>
        /// Gets the display name.
        /// </summary>
        /// <value>The display name.</value>
        public string DisplayName
        {
            get
            {
                return m_DisplayName;
            }
        }
    }
}
