/*
 * Describes which long values a field accepts: an optional allowed set and an optional inclusive
 * minimum and maximum. ValidateValue runs all configured checks and adds an ErrorBag entry for
 * each one that fails, without stopping or throwing.
 */
using System;

using TorroVan.LowLevel;

namespace TorroVan.ValueDescription
{
	public class LongValueDescription : ValueDescription<long>
	{
		/// <summary>
		/// Null disables the membership check, while an empty array makes every value fail it.
		/// </summary>
		private long[] AllowedValues;
		private long? minAllowedValue;
		private long? maxAllowedValue;

		public long[] AllowedValuesList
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

		public LongValueDescription()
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

		public LongValueDescription(LongValueDescription toCopy)
		{
			// Clones the array so later edits to either instance do not affect the other; the
			// array-taking constructor stores its argument as given.
			AllowedValues = toCopy.AllowedValues == null ? null : (long[])toCopy.AllowedValues.Clone();
			minAllowedValue = toCopy.minAllowedValue;
			maxAllowedValue = toCopy.maxAllowedValue;
		}

		public LongValueDescription(long[] allowedValues, long? minAllowedValue, long? maxAllowedValue)
		{
			AllowedValues = allowedValues;
			this.minAllowedValue = minAllowedValue;
			this.maxAllowedValue = maxAllowedValue;
		}

		public long CreateValue()
		{
			return 0;
		}

		public long DuplicateValue(long toDuplicate)
		{
			return toDuplicate;
		}

		public Type GetValueType()
		{
			return typeof(long);
		}

		public void ValidateValue(long value, ErrorBag errorBag)
		{
			if (AllowedValues != null) {
				bool found = false;
				foreach (long allowedValue in AllowedValues) {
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
			// The set and the bounds are checked apart: with allowed {2, 4} and a minimum of 5,
			// the value 4 is in the set yet still gets the too-small entry, while a value equal to
			// a bound passes.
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
