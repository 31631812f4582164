/*
 * Collects import filter conditions in order, each pairing an operand with one of six comparison
 * operators and a value, and converts the list to and from a nested object array. Each item leaves
 * GetDCoreRepresentation as {Operand1, operator symbol, Operand2}; CreateFromDCoreRepresentation
 * reads such triples back through AddNewItem. Values reach Converter.EnsureAllowedObjectType in
 * AddNewItem and in the Operand2 setter, while the Operand1 null and type checks sit only in its
 * setter. ImportFilterListEnumerator wraps the list enumerator so foreach works.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.Import
{
	[CLSCompliant(true)]
	public class ImportFilterList
	{
		/// <summary>
		/// The order of additions is the order of the exported array.
		/// </summary>
		private List<ImportFilterListItem> m_List;

		public ImportFilterListItem this[int Index]
		{
			get
			{
				return this.m_List[Index];
			}
		}

		/// <summary>
		/// E.g. items ("Name", Equal, a) and ("Size", LessOrEqual, b) give {{"Name", "=", a},
		/// {"Size", "&lt;=", b}}; no items gives a zero-length array.
		/// </summary>
		internal object[] GetDCoreRepresentation()
		{
			object[] arr = new object[this.m_List.Count];

			int i = 0;
			foreach (ImportFilterListItem item in this.m_List)
			{
				// An undefined operator makes GetDCoreRepresentationForOp throw partway, so no
				// partial array is returned.
				arr[i] = new object[3] { item.Operand1, ImportFilterListItem.GetDCoreRepresentationForOp(item.Operator), item.Operand2 };
				i++;
			}

			return arr;
		}

		/// <summary>
		/// Assumes operand 1 and the operator are strings. An EFieldName operand 1
		/// throws InvalidCastException, so a list built with an enum operand does not survive a
		/// round trip unchanged.
		/// </summary>
		internal static ImportFilterList CreateFromDCoreRepresentation(object[] arr)
		{
			ImportFilterList ret = new ImportFilterList();

			string Operand1;
			string strOperator;
			object Operand2;

			// Every element must be an object[] of length three or more; null or another type
			// throws, and the partly filled list is discarded.
			foreach (object[] customitem in arr)
			{
				Operand1 = (string)customitem[0];
				strOperator = (string)customitem[1];
				Operand2 = customitem[2];

				ret.AddNewItem(Operand1, ImportFilterListItem.GetOpEnumFromDCoreRepresentation(strOperator), Operand2);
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

		public ImportFilterList()
		{
			this.m_List = new List<ImportFilterListItem>();
		}

		/// <summary>
		/// Both overloads normalise Operand2 but store Operand1 without the setter's null and type
		/// checks.
		/// </summary>
		public ImportFilterListItem AddNewItem(Zendelor.AddIn.Import.EFieldName Operand1, EFilterOperator Operator, object Operand2)
		{
			ImportFilterListItem item = new ImportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
			this.m_List.Add(item);
			return item;
		}

		public ImportFilterListItem AddNewItem(string Operand1, EFilterOperator Operator, object Operand2)
		{
			ImportFilterListItem item = new ImportFilterListItem(Operand1, Operator, Converter.EnsureAllowedObjectType(Operand2));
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
		/// Editing the list while iterating causes InvalidOperationException on the next MoveNext.
		/// </summary>
		public ImportFilterListEnumerator GetEnumerator()
		{
			return new ImportFilterListEnumerator(this.m_List.GetEnumerator());
		}
	}

	[CLSCompliant(true)]
	public class ImportFilterListEnumerator : IEnumerator
	{
		private IEnumerator m_Enumerator;

		public ImportFilterListEnumerator(IEnumerator Enumerator)
		{
			this.m_Enumerator = Enumerator;
		}

		public object Current
		{
			get
			{
				// Outside the valid range, Current throws InvalidOperationException from the
				// wrapped List enumerator.
				return (ImportFilterListItem)this.m_Enumerator.Current;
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
	public class ImportFilterListItem
	{
		/// <summary>
		/// Declared object so it can hold a string or an Import.EFieldName.
		/// </summary>
		private object m_Operand1;
		private EFilterOperator m_Operator;
		private object m_Operand2;

		public ImportFilterListItem(Zendelor.AddIn.Import.EFieldName Operand1, EFilterOperator Operator, object Operand2)
		{
			this.m_Operand1 = Operand1;
			this.m_Operator = Operator;
			this.m_Operand2 = Operand2;
		}

		public ImportFilterListItem(string Operand1, EFilterOperator Operator, object Operand2)
		{
			this.m_Operand1 = Operand1;
			this.m_Operator = Operator;
			this.m_Operand2 = Operand2;
		}

		/// <summary>
		/// Each operator maps to one symbol, e.g. Less to "&lt;"; the reverse method maps "&lt;"
		/// back, so the two round-trip.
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
		/// Exact, case-sensitive comparison; unknown text or null throws.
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
		/// Sets or gets the value of the field that shall be checked against zendelor's import data.
		/// Allowed types is only System.String or Zendelor.AddIn.Import.EFieldName
		/// </summary>
		public object Operand1
		{
			get
			{
				return this.m_Operand1;
			}
			set
			{
				// Rejected before the type test, where GetType on null would throw
				// NullReferenceException.
				if (value == null)
					throw new Exception("Null is not allowed");
				// Compares exact runtime types, so an Export.EFieldName or an int is refused even
				// with a matching number.
				if (value.GetType() != typeof(string) && value.GetType() != typeof(Zendelor.AddIn.Import.EFieldName))
					throw new Exception("Invalid type " + value.GetType().FullName);

				this.m_Operand1 = value;
			}
		}

		/// <summary>
		/// Sets or gets the comparison operator used to validate zendelor's value against Operand2
		/// </summary>
		public EFilterOperator Operator
		{
			get
			{
				return this.m_Operator;
			}
			// No validation: an undefined operator is stored and only fails when the list is
			// converted.
			set
			{
				this.m_Operator = value;
			}
		}

		/// <summary>
		/// Sets or gets the value which shall be compared to zendelor's import data.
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
