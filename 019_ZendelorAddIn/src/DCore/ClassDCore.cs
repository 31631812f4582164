/*
 * Wraps untyped COM references from the core in .NET types and converts option, filter and sort
 * settings to and from the plain values and nested arrays the COM side exchanges. Component and
 * ClassData each keep one COM reference and offer To* methods that cast it to a concrete interop
 * type, wrapping it on success and turning an InvalidCastException into a plain Exception.
 * FormatDecimalOptions packs its decimal-place settings into either an int or an int array.
 * FilterList and SortList keep ordered items, convert them to object arrays whose operators are
 * strings, and rebuild themselves from such arrays through their own AddNewItem.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;

namespace Zendelor.AddIn.DCore
{
    #region Class Component

    /// <summary>Wrapper class of the Zendelor.DCore.Interop.Component COM interface.
    ///</summary>
    [ComVisible(false)]
    public class Component
    {
        /// <summary>
        /// The raw COM reference as passed to the constructor; it is never typed here, so every To*
        /// call casts it again and returns a new wrapper.
        /// </summary>
        internal object m_InternalBaseCOMObject;

        /// <summary>
        /// Default constructor of the wrapper class. Takes the internal base object as an initialiser.
        /// </summary>
        public Component(object value)
        {
            m_InternalBaseCOMObject = value;
        }

        /// <summary>
        /// Method that tries to cast the internal base object to the Zendelor.Import.Interop.Import object. If the cast is not possible an exception is thrown.
        /// </summary>
       public Import.Import ToImport()
        {
            try
            {
                // This casts to the Import interop type from Zendelor.Import.Interop. Only
                // InvalidCastException is translated.
                return new Import.Import((Zendelor.Import.Interop.Import)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                // Only the cast failure is translated; any other exception from the Import
                // constructor propagates unchanged.
                throw new Exception("Can't cast Component to Import.Import");
            }
        }

        /// <summary>
        /// Method that tries to cast the internal base object to a Export.Export object. If the cast is not possible an exception is thrown.
        /// </summary>
       public  Export.Export ToExport()
        {
            try
            {
                return new Export.Export((Zendelor.Export.Interop.Export)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Component to Export.Export");
            }
            
        }
        /// <summary>
        /// Method that tries to cast the internal base object to a Verify.VerifyCore object. If the cast is not possible an exception is thrown.
        /// </summary>
        public  Verify.VerifyCore ToVerify()
        {
            try
            {
                // Unlike the other two methods, this cast targets the IVerifyCore interface type
                // rather than a class type.
                return new Verify.VerifyCore((Zendelor.Verify.Interop.IVerifyCore)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Component to Verify.VerifyCore");
            }
        }
    }
 
    #endregion

    /// <summary>Wrapper class of the Zendelor.DCore.Interop.ClassData COM interface.</summary>
    /// <remarks>This class provides an layer on top of Zendelor.DCore.Interop.ClassData COM-interface for being used by a .NET - application.
    /// ClassData objects are managed primarily by retrieving them from the ClassAccess object. They are retrieved with the help of the ClassAccess methods.</remarks>
    [ComVisible(false)]
    public class ClassData
    {
        internal object m_InternalBaseCOMObject;

        ///<summary>
        ///Constructor of the wrapper class that takes a internal base object as an initialiser.
        ///</summary>
        public ClassData(object value)
        {
            m_InternalBaseCOMObject = value;
        }

        ///<summary>
        ///Method that tries to cast the internal base object to a <see cref = "Zendelor.AddIn.DCore.Document"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Document ToDocument()
        {
            try
            {
                // A ClassData holding a Sheet fails this cast and throws, so the caller needs
                // ToSheet for that kind of object.
                return new Document((Zendelor.DCore.Interop.Document)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast ClassData to Document");
            }
            
        
        }

        ///<summary>
        ///Method that tries to cast the internal base object to a <see cref = "Zendelor.AddIn.DCore.Sheet"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Sheet ToSheet()
        {
            try
            {
                return new Sheet((Zendelor.DCore.Interop.Sheet)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast ClassData to Sheet");
            }
            
        }
    }

    #region FormatOptions
    /// <summary>
    /// Decimal formatting options whose GetDCoreRepresentation result is an int or an int array,
    /// depending on which optional limits are set.
    /// </summary>
    [ComVisible(false)]
    public class FormatDecimalOptions : IFormatFieldOptions
    {
        /// <summary>
        /// A value of -1, or any lower value, marks the minimal or maximal place count as unset,
        /// since GetDCoreRepresentation tests only for greater than -1.
        /// </summary>
        private int m_DecimalPlaces;
        private int m_MinimalDecimalPlaces;
        private int m_MaximalDecimalPlaces;

        public FormatDecimalOptions()
        {
            // Defaults give two decimal places and no limits, so a fresh instance represents
            // itself as the plain int 2.
            m_DecimalPlaces = 2;
            m_MinimalDecimalPlaces = -1;
            m_MaximalDecimalPlaces = -1;
        }

        public object GetDCoreRepresentation()
        {
            // The non-short-circuit & evaluates both comparisons but yields the same result as &&;
            // with 2, 1 and 4 the result is the array {2, 1, 4}.
            if (((m_MaximalDecimalPlaces > -1) & (m_MinimalDecimalPlaces > -1)))
            {
                int[] decPlaces = new int[3];
                decPlaces[0] = m_DecimalPlaces;
                decPlaces[1] = m_MinimalDecimalPlaces;
                decPlaces[2] = m_MaximalDecimalPlaces;
                return decPlaces;
            }
            else if (( m_MinimalDecimalPlaces > -1))
            {
                // Reached when only the minimum is set: 2 and 1 give {2, 1}. A maximum set without
                // a minimum falls through to the else branch and is not passed on.
                int[] decPlaces = new int[2];
                decPlaces[0] = m_DecimalPlaces;
                decPlaces[1] = m_MinimalDecimalPlaces;
                return decPlaces;
            }
            else
            {
                // Example: DecimalPlaces 3 with MaximalDecimalPlaces 5 but no minimum returns just
                // the boxed int 3.
                return m_DecimalPlaces;
            }
        }

        /// <summary>
        /// The setters do not validate, so the meaning of each value is settled only in
        /// GetDCoreRepresentation.
        /// </summary>
        public int DecimalPlaces
        {
            get { return m_DecimalPlaces; }
            set { m_DecimalPlaces = value; }
        }
        public int MinimalDecimalPlaces
        {
            get { return m_MinimalDecimalPlaces; }
            set { m_MinimalDecimalPlaces = value; }
        }
        public int MaximalDecimalPlaces
        {
            get { return m_MaximalDecimalPlaces; }
            set { m_MaximalDecimalPlaces = value; }
        }
    }
    #endregion

    #region FilterList functions
    /// <summary>
    /// Ordered list of filter conditions, each an operand name, a comparison operator and a value.
    /// </summary>
    [System.CLSCompliant(true)]
    public class FilterList
    {
        private System.Collections.Generic.List<FilterListItem> m_List;

        /// <summary>
        /// Read-only indexer; an index outside 0..Count-1 throws from the underlying List.
        /// </summary>
        public FilterListItem this[int Index]
        {
            get { return m_List[Index]; }
        }

        /// <summary>
        /// Builds one three-element object array per item, keeping list order. Example: an item
        /// ("Amount", Greater, 100) becomes {"Amount", "&gt;", 100}.
        /// </summary>
        internal static object[] GetDCoreRepresentation(Zendelor.AddIn.DCore.FilterList list)
        {

            if (list == null)
            {
                // A null list maps to null, while an empty list yields an empty array.
                return null;
            }

            object[] entries = new object[list.m_List.Count];       //[FilterOp11, FilterOperator, FilterOp12]
                                                                    //[FilterOp21, FilterOperator, FilterOp22]
            int i = 0;
            foreach (FilterListItem item in list.m_List)
            {
                entries[i] = new object[] { item.Operand1, Zendelor.AddIn.DCore.FilterListItem.GetDCoreRepresentationForOp(item.Operator), item.Operand2 };
                i += 1;
            }

            return entries;
        }

        /// <summary>
        /// Each entry must be an object array with strings at positions 0 and 1; otherwise the
        /// casts throw InvalidCastException. A null arr makes the foreach throw
        /// NullReferenceException.
        /// </summary>
        internal static Zendelor.AddIn.DCore.FilterList CreateFromDCoreRepresentation(object[] arr)
        {
            FilterList list = new FilterList();

            string op1, op;
            object op2;
            foreach (object[] entry in arr)
            {
                op1 = (string)entry[0];

                op = (string)entry[1];

                op2 = entry[2];

                // Going through AddNewItem means rebuilt items pass the same value step as items
                // added directly.
                list.AddNewItem(op1, Zendelor.AddIn.DCore.FilterListItem.GetOpEnumFromDCoreRepresentation(op), op2);
            }

            return list;
        }

        public int Count
        {
            get { return m_List.Count; }
        }


        public FilterList()
        {
            m_List = new System.Collections.Generic.List<FilterListItem>();
        }

        public FilterListItem AddNewItem(string Operand1, EFilterOperator Operator, object Operand2)
        {
            // EnsureAllowedObjectType returns its argument unchanged, so Operand2 is stored as
            // given, including null.
            FilterListItem fli = new FilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
            m_List.Add(fli);
            // The returned item is the stored instance, so changing it alters what the next
            // GetDCoreRepresentation produces.
            return fli;
        }

        public void RemoveAt(int Index)
        {
            m_List.RemoveAt(Index);
        }

        public void Clear()
        {
            m_List.Clear();
        }

        /// <summary>
        /// Returning this enumerator lets foreach iterate the list; Current is typed object, so the
        /// loop variable is cast from it.
        /// </summary>
        public FilterListEnumerator GetEnumerator()
        {
            return (new FilterListEnumerator(m_List.GetEnumerator()));
        }

    }
    #endregion

    #region FilterListEnumerator functions
    /// <summary>
    /// Adapts a non-generic enumerator over filter items; MoveNext and Reset are passed straight
    /// through.
    /// </summary>
    [System.CLSCompliant(true)]
    public class FilterListEnumerator : System.Collections.IEnumerator
    {

        System.Collections.IEnumerator m_Enumerator;

        public FilterListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            // The cast throws InvalidCastException if the wrapped enumerator yields anything other
            // than a FilterListItem.
            get { return (FilterListItem)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }

    }
    #endregion

    #region FilterListItem functions
    /// <summary>
    /// One filter condition; its fields are set by the constructor or the properties with no
    /// checks.
    /// </summary>
    [System.CLSCompliant(true)]
    public class FilterListItem
    {
        private string m_Operand1;
        private EFilterOperator m_Operator;
        private object m_Operand2;

        public FilterListItem(string Operand1, EFilterOperator Operator, object Operand2)
        {
            m_Operand1 =Operand1;
            m_Operator = Operator;
            m_Operand2 = Operand2;
        }

        /// <summary>
        /// Maps the six operators to their comparison strings; any other enum value throws.
        /// </summary>
        internal static string GetDCoreRepresentationForOp(EFilterOperator op)
        {
            switch (op)
            {
                case EFilterOperator.Equal: return "=";
                case EFilterOperator.Unequal: return "<>";
                case EFilterOperator.Greater: return ">";
                case EFilterOperator.Less: return "<";
                case EFilterOperator.GreaterOrEqual: return ">=";
                case EFilterOperator.LessOrEqual: return "<=";
                default:
                    throw new Exception("Invalid filter operator");
            }

        }

        /// <summary>
        /// Exact inverse of GetDCoreRepresentationForOp; matching is exact, so a string such as " =
        /// " or "==" throws.
        /// </summary>
        internal static EFilterOperator GetOpEnumFromDCoreRepresentation(string op)
        {
            switch (op)
            {
                case "=": return EFilterOperator.Equal;
                case "<>": return EFilterOperator.Unequal;
                case ">": return EFilterOperator.Greater;
                case "<": return EFilterOperator.Less;
                case ">=": return EFilterOperator.GreaterOrEqual;
                case "<=": return EFilterOperator.LessOrEqual;
                default:
                    throw new Exception("Invalid filter string");
            }
        }

        public string Operand1
        {
            get { return m_Operand1; }
            set { m_Operand1 = value; }
        }

        public EFilterOperator Operator
        {
            get { return m_Operator; }
            set { m_Operator = value; }
        }

        public object Operand2
        {
            get { return m_Operand2; }
            set { m_Operand2 = value; }
        }
    }
    #endregion

    //------------------------SortList----------------------

    #region SortList functions
    [System.CLSCompliant(true)]
    public class SortList
    {
        /// <summary>
        /// Holds at most one item, because AddNewItem refuses a second one.
        /// </summary>
        private System.Collections.Generic.List<SortListItem> m_List;

        public SortListItem this[int Index]
        {
            get { return m_List[Index]; }
        }

        /// <summary>
        /// Builds one pair per item, column name first and the direction string second; a null list
        /// returns null.
        /// </summary>
        internal static object[] GetDCoreRepresentation(Zendelor.AddIn.DCore.SortList list)
        {

            if (list == null)
            {
                return null;
            }

            object[] entries = new object[list.m_List.Count];       //[SortColumn, SortDirection]
            int i = 0;
            foreach (SortListItem item in list.m_List)
            {
                // Entries are string arrays here, while FilterList uses object arrays because its
                // second operand can be any value.
                entries[i] = new string[] {item.Operand, Zendelor.AddIn.DCore.SortListItem.GetDCoreRepresentationForOp(item.SortDirection) };
                i += 1;
            }

            return entries;
        }

        /// <summary>
        /// Each entry is read as an object array, which a string array also satisfies; an input
        /// with more than one entry throws on the second AddNewItem call.
        /// </summary>
        internal static Zendelor.AddIn.DCore.SortList CreateFromDCoreRepresentation(object[] arr)
        {
            SortList list = new SortList();

            string op1, op;
            foreach (object[] entry in arr)
            {
                op1 = (string)entry[0];

                op = (string)entry[1];

                list.AddNewItem(op1, Zendelor.AddIn.DCore.SortListItem.GetOpEnumFromDCoreRepresentation(op));
            }

            return list;
        }

        public int Count
        {
            get { return m_List.Count; }
        }


        public SortList()
        {
            m_List = new System.Collections.Generic.List<SortListItem>();
        }

        public SortListItem AddNewItem(string Operand, ESortOperator SortDirection)
        {
            // To change the sort column, call Clear or RemoveAt(0) first; otherwise adding throws
            // even when the same column is given again.
            if (m_List.Count > 0)
            {
                throw new Exception("Only one sort column allowed");
            }

            SortListItem sli = new SortListItem(Operand, SortDirection);
            m_List.Add(sli);
            return sli;
        }

        public void RemoveAt(int Index)
        {
            m_List.RemoveAt(Index);
        }

        public void Clear()
        {
            m_List.Clear();
        }

        public SortListEnumerator GetEnumerator()
        {
            return (new SortListEnumerator(m_List.GetEnumerator()));
        }

    }
    #endregion

    #region SortListEnumerator functions
    /// <summary>
    /// Adapts a non-generic enumerator over sort items for the foreach pattern used by SortList.
    /// </summary>
    [System.CLSCompliant(true)]
    public class SortListEnumerator : System.Collections.IEnumerator
    {

        System.Collections.IEnumerator m_Enumerator;

        public SortListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            // The cast throws InvalidCastException if the wrapped enumerator yields anything other
            // than a SortListItem.
            get { return (SortListItem)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }

    }
    #endregion
}
