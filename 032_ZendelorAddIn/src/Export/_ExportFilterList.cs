/*
 * Keeps an ordered list of export filter conditions, each an operand, one of six comparison
 * operators and a comparison value, and converts it to and from a nested object array.
 * GetDCoreRepresentation turns each item into {Operand1, operator symbol, Operand2}, and
 * CreateFromDCoreRepresentation rebuilds a list from such triples through AddNewItem. Operand2
 * passes Converter.EnsureAllowedObjectType in AddNewItem and in its setter, while Operand1 is
 * checked for null and type only by its setter. ExportFilterListEnumerator wraps the list's
 * enumerator so foreach works over the items.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.Export
{
	[CLSCompliant(true)]
	public class ExportFilterList
	{
		private List<ExportFilterListItem> m_List;

		public ExportFilterListItem this[int Index]
		{
			get
			{
				return this.m_List[Index];
			}
		}

		/// <summary>
		/// Order follows insertion: an item "Amount", Greater, x gives the entry {"Amount", "&gt;",
		/// x}. An empty list gives an empty array, and an EFieldName Operand1 goes out as the enum
		/// object, not a string.
		/// </summary>
		internal object[] GetDCoreRepresentation()
		{
			object[] arr = new object[this.m_List.Count];

			int i = 0;
			foreach (ExportFilterListItem item in this.m_List)
			{
				// An operator value outside the six named ones throws here and aborts the whole
				// conversion.
				arr[i] = new object[3] { item.Operand1, ExportFilterListItem.GetDCoreRepresentationForOp(item.Operator), item.Operand2 };
				i++;
			}

			return arr;
		}

		/// <summary>
		/// Inverse of GetDCoreRepresentation, but operand 1 is cast to string. An EFieldName
		/// operand 1 in the input throws InvalidCastException, and an unknown operator string
		/// throws.
		/// </summary>
		internal static ExportFilterList CreateFromDCoreRepresentation(object[] arr)
		{
			ExportFilterList ret = new ExportFilterList();

			string Operand1;
			string strOperator;
			object Operand2;

			// Each element must be an object[] with at least three entries, or the cast or the
			// index throws.
			foreach (object[] customitem in arr)
			{
				Operand1 = (string)customitem[0];
				strOperator = (string)customitem[1];
				Operand2 = customitem[2];

				// Going through AddNewItem passes Operand2 through
				// Converter.EnsureAllowedObjectType once more.
				ret.AddNewItem(Operand1, ExportFilterListItem.GetOpEnumFromDCoreRepresentation(strOperator), Operand2);
			}

			return ret;
		}

		public int Count
		{
			get
			{
				return this.m_List.Count;
			}
		}

		public ExportFilterList()
		{
			this.m_List = new List<ExportFilterListItem>();
		}

		public ExportFilterListItem AddNewItem(Zendelor.AddIn.Export.EFieldName Operand1, EFilterOperator Operator, object Operand2)
		{
			ExportFilterListItem item = new ExportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
			this.m_List.Add(item);
			return item;
		}

		/// <summary>
		/// Operand1 is stored directly, so the null and type checks of the Operand1 setter do not
		/// run here.
		/// </summary>
		public ExportFilterListItem AddNewItem(string Operand1, EFilterOperator Operator, object Operand2)
		{
			ExportFilterListItem item = new ExportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
			this.m_List.Add(item);
			return item;
		}

		public void RemoveAt(int Index)
		{
			this.m_List.RemoveAt(Index);
		}

		public void Clear()
		{
			this.m_List.Clear();
		}

		/// <summary>
		/// Changing the list while enumerating makes the next MoveNext throw
		/// InvalidOperationException.
		/// </summary>
		public ExportFilterListEnumerator GetEnumerator()
		{
			return new ExportFilterListEnumerator(this.m_List.GetEnumerator());
		}
	}

	[CLSCompliant(true)]
	public class ExportFilterListEnumerator : IEnumerator
	{
		private IEnumerator m_Enumerator;

		public ExportFilterListEnumerator(IEnumerator Enumerator)
		{
			this.m_Enumerator = Enumerator;
		}

		public object Current
		{
			get
			{
				// Read before the first MoveNext or after the last item, the wrapped List
				// enumerator throws InvalidOperationException.
				return (ExportFilterListItem)this.m_Enumerator.Current;
			}
		}

		public bool MoveNext()
		{
			return this.m_Enumerator.MoveNext();
		}

		public void Reset()
		{
			this.m_Enumerator.Reset();
		}
	}

	[CLSCompliant(true)]
	public class ExportFilterListItem
	{
		/// <summary>
		/// Typed object so it can hold either a string or an EFieldName.
		/// </summary>
		private object m_Operand1;
		private EFilterOperator m_Operator;
		private object m_Operand2;

		public ExportFilterListItem(Zendelor.AddIn.Export.EFieldName Operand1, EFilterOperator Operator, object Operand2)
		{
			this.m_Operand1 = Operand1;
			this.m_Operator = Operator;
			this.m_Operand2 = Operand2;
		}

		public ExportFilterListItem(string Operand1, EFilterOperator Operator, object Operand2)
		{
			this.m_Operand1 = Operand1;
			this.m_Operator = Operator;
			this.m_Operand2 = Operand2;
		}

		/// <summary>
		/// GetOpEnumFromDCoreRepresentation is the exact inverse, e.g. GreaterOrEqual becomes
		/// "&gt;=" and "&gt;=" becomes GreaterOrEqual.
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
				default: throw new Exception("Invalid filter operator");
			}
		}

		/// <summary>
		/// Matching is ordinal and case-sensitive, so " &gt;=" with a space, "!=" or null all
		/// throw.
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
				default: throw new Exception("Invalid filter string");
			}
		}

		/// <summary>
		/// Sets or gets the value of the field that shall be checked.
		/// Allowed types is only System.String or Zendelor.AddIn.Export.EFieldName
		/// </summary>
		public object Operand1
		{
			get
			{
				return this.m_Operand1;
			}
			set
			{
				if (value == null)
					throw new Exception("Null is not allowed");
				// The test is on the exact runtime type: an int holding the same value as an
				// EFieldName member is refused.
				if (value.GetType() != typeof(string) && value.GetType() != typeof(Zendelor.AddIn.Export.EFieldName))
					throw new Exception("Invalid type " + value.GetType().FullName);

				this.m_Operand1 = value;
			}
		}

		/// <summary>
		/// Sets or gets the comparison operator used to validate Operand1 against Operand2
		/// </summary>
		public EFilterOperator Operator
		{
			get
			{
				return this.m_Operator;
			}
			set
			{
				// No range check: an undefined EFilterOperator is kept and only throws when the
				// list is converted.
				this.m_Operator = value;
			}
		}

		/// <summary>
		/// Sets or gets the value which shall be compared to Operand1
		/// </summary>
		public object Operand2
		{
			get
			{
				return this.m_Operand2;
			}
			set
			{
				this.m_Operand2 = Converter.EnsureAllowedObjectType(value);
			}
		}
	}
}
