/*
 * Describes which int values a field accepts: an optional allowed set plus optional inclusive
 * bounds held as long. ValidateValue applies each configured check independently and adds one
 * ErrorBag entry per failure, so a value can collect several errors; a null field leaves that rule
 * off.
 */
using System;

using TorroVan.LowLevel;

namespace TorroVan.ValueDescription
{
	public class IntegerValueDescription : ValueDescription<int>
	{
		/// <summary>
		/// Null skips the set check, while an empty array rejects every value.
		/// </summary>
		private int[] AllowedValues;
		private long? minAllowedValue;
		private long? maxAllowedValue;

		public int[] AllowedValuesList
		{
			get { return AllowedValues; }
			set { AllowedValues = value; }
		}

		public long? MinAllowedValue
		{
			get { return minAllowedValue; }
			set { minAllowedValue = value; }
		}

		public long? MaxAllowedValue
		{
			get { return maxAllowedValue; }
			set { maxAllowedValue = value; }
		}

		public IntegerValueDescription()
		{
			AllowedValues = null;
			minAllowedValue = null;
			maxAllowedValue = null;
		}

		public void SetMaxValue(long? max)
		{
			MaxAllowedValue = max;
		}

		public void SetMinValue(long? min)
		{
			MinAllowedValue = min;
		}

		public IntegerValueDescription(IntegerValueDescription toCopy)
		{
			// The copy gets its own array, unlike the array-taking constructor, which stores the
			// caller's reference.
			AllowedValues = toCopy.AllowedValues == null ? null : (int[])toCopy.AllowedValues.Clone();
			minAllowedValue = toCopy.minAllowedValue;
			maxAllowedValue = toCopy.maxAllowedValue;
		}

		public IntegerValueDescription(int[] allowedValues, long? minAllowedValue, long? maxAllowedValue)
		{
			AllowedValues = allowedValues;
			this.minAllowedValue = minAllowedValue;
			this.maxAllowedValue = maxAllowedValue;
		}

		public int CreateValue()
		{
			return 0;
		}

		public int DuplicateValue(int toDuplicate)
		{
			return toDuplicate;
		}

		public Type GetValueType()
		{
			return typeof(int);
		}

		public void ValidateValue(int value, ErrorBag errorBag)
		{
			if (AllowedValues != null) {
				bool found = false;
				foreach (int allowedValue in AllowedValues) {
					// Stops at the first match, so duplicates in the set change nothing.
					if (value == allowedValue) {
						found = true;
						break;
					}
				}
				if (!found) {
					errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.valuenotinset",
						new object[] { value });
				}
			}
			// The int is widened to long before comparing, so a bound outside the int range never
			// fires: a maximum of 3,000,000,000 accepts every int. A value equal to a bound
			// passes.
			if (minAllowedValue != null && value < (long)minAllowedValue) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.toosmall",
					new object[] { value, minAllowedValue });
			}
			if (maxAllowedValue != null && value > (long)maxAllowedValue) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.toobig",
					new object[] { value, maxAllowedValue });
			}
		}
	}
}
