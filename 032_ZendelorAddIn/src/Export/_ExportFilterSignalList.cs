/*
 * Holds an ordered list of signal filter conditions, each an operand, a comparison operator and a
 * value, and maps it to and from a nested object array. GetDCoreRepresentation emits {Operand1,
 * operator symbol, Operand2} per item, and CreateFromDCoreRepresentation feeds such triples back
 * through AddNewItem. AddNewItem and the Operand2 setter pass the value through
 * Converter.EnsureAllowedObjectType, while Operand1 is validated only by its setter.
 * ExportFilterSignalListEnumerator adapts the list's enumerator for foreach.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.Export
{
	[CLSCompliant(true)]
	public class ExportFilterSignalList
	{
		/// <summary>
		/// Insertion order is kept and reproduced by GetDCoreRepresentation.
		/// </summary>
		private List<ExportFilterSignalListItem> m_List;

		/// <summary>
		/// An index outside 0 to Count-1 throws ArgumentOutOfRangeException.
		/// </summary>
		public ExportFilterSignalListItem this[int Index]
		{
			get
			{
				return this.m_List[Index];
			}
		}

		/// <summary>
		/// The result has exactly Count entries, each a fresh three-element object[]; an
		/// ESignalAttribute Operand1 is emitted as the enum value itself, not as a string.
		/// </summary>
		internal object[] GetDCoreRepresentation()
		{
			object[] arr = new object[this.m_List.Count];

			int i = 0;
			foreach (ExportFilterSignalListItem item in this.m_List)
			{
				// GetDCoreRepresentationForOp throws for an undefined operator, so one bad item
				// fails the whole array.
				arr[i] = new object[3] { item.Operand1, ExportFilterSignalListItem.GetDCoreRepresentationForOp(item.Operator), item.Operand2 };
				i++;
			}

			return arr;
		}

		/// <summary>
		/// Operand 1 and the operator are cast to string. An ESignalAttribute operand 1 throws
		/// InvalidCastException, and an unknown operator string throws.
		/// </summary>
		internal static ExportFilterSignalList CreateFromDCoreRepresentation(object[] arr)
		{
			ExportFilterSignalList ret = new ExportFilterSignalList();

			string Operand1;
			string strOperator;
			object Operand2;

			// A null element, a non-object[] element or one shorter than three entries throws; an
			// empty arr yields an empty list.
			foreach (object[] customitem in arr)
			{
				Operand1 = (string)customitem[0];
				strOperator = (string)customitem[1];
				Operand2 = customitem[2];

				ret.AddNewItem(Operand1, ExportFilterSignalListItem.GetOpEnumFromDCoreRepresentation(strOperator), Operand2);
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

		public ExportFilterSignalList()
		{
			this.m_List = new List<ExportFilterSignalListItem>();
		}

		/// <summary>
		/// Operand2 is normalised before the item is built, but Operand1 skips the setter, so no
		/// null or type test runs on it.
		/// </summary>
		public ExportFilterSignalListItem AddNewItem(Zendelor.AddIn.Export.ESignalAttribute Operand1, EFilterOperator Operator, object Operand2)
		{
			ExportFilterSignalListItem item = new ExportFilterSignalListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
			this.m_List.Add(item);
			return item;
		}

		public ExportFilterSignalListItem AddNewItem(string Operand1, EFilterOperator Operator, object Operand2)
		{
			ExportFilterSignalListItem item = new ExportFilterSignalListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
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
		/// A modification during foreach makes MoveNext throw InvalidOperationException, as with
		/// any List enumerator.
		/// </summary>
		public ExportFilterSignalListEnumerator GetEnumerator()
		{
			return new ExportFilterSignalListEnumerator(this.m_List.GetEnumerator());
		}
	}

	[CLSCompliant(true)]
	public class ExportFilterSignalListEnumerator : IEnumerator
	{
		private IEnumerator m_Enumerator;

		public ExportFilterSignalListEnumerator(IEnumerator Enumerator)
		{
			this.m_Enumerator = Enumerator;
		}

		public object Current
		{
			get
			{
				return (ExportFilterSignalListItem)this.m_Enumerator.Current;
			}
		}

		public bool MoveNext()
		{
			return this.m_Enumerator.MoveNext();
		}

		public void Reset()
		{
			// Reset on the wrapped List enumerator moves back before the first item, or throws if
			// the list has changed.
			this.m_Enumerator.Reset();
		}
	}

	[CLSCompliant(true)]
	public class ExportFilterSignalListItem
	{
		/// <summary>
		/// Declared object so one field can carry a string or an ESignalAttribute.
		/// </summary>
		private object m_Operand1;
		private EFilterOperator m_Operator;
		private object m_Operand2;

		public ExportFilterSignalListItem(Zendelor.AddIn.Export.ESignalAttribute Operand1, EFilterOperator Operator, object Operand2)
		{
			this.m_Operand1 = Operand1;
			this.m_Operator = Operator;
			this.m_Operand2 = Operand2;
		}

		public ExportFilterSignalListItem(string Operand1, EFilterOperator Operator, object Operand2)
		{
			this.m_Operand1 = Operand1;
			this.m_Operator = Operator;
			this.m_Operand2 = Operand2;
		}

		/// <summary>
		/// One symbol per operator, e.g. Unequal becomes "&lt;&gt;", and
		/// GetOpEnumFromDCoreRepresentation turns "&lt;&gt;" back into Unequal.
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
		/// Case-sensitive ordinal match; any other text, null included, throws.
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
		/// Allowed types is only System.String or Zendelor.AddIn.Export.ESignalAttribute
		/// </summary>
		public object Operand1
		{
			get
			{
				return this.m_Operand1;
			}
			set
			{
				// Checked first so that GetType on the next line never meets null.
				if (value == null)
					throw new Exception("Null is not allowed");
				// Exact runtime type comparison: a boxed int equal to an ESignalAttribute value is
				// rejected.
				if (value.GetType() != typeof(string) && value.GetType() != typeof(Zendelor.AddIn.Export.ESignalAttribute))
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
			// Any value is accepted, including one outside the enum; it only fails when the list
			// is converted.
			set
			{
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
