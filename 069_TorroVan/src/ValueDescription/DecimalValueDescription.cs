/*
 * Describes which decimal values a field accepts: an optional set of allowed values plus optional
 * inclusive bounds, all null and unrestricted by default. ValidateValue runs every configured
 * check and records each failure in the ErrorBag rather than throwing, so one call reports all
 * problems.
 */
using System;

using TorroVan.LowLevel;

namespace TorroVan.ValueDescription
{
	public class DecimalValueDescription : ValueDescription<decimal>
	{
		/// <summary>
		/// Null allows any value, while a non-null empty array rejects every value.
		/// </summary>
		private decimal[] AllowedValues;
		private decimal? minAllowedValue;
		private decimal? maxAllowedValue;

		public decimal[] AllowedValuesList
		{
			get { return AllowedValues; }
			set { AllowedValues = value; }
		}

		public decimal? MinAllowedValue
		{
			get { return minAllowedValue; }
			set { minAllowedValue = value; }
		}

		public decimal? MaxAllowedValue
		{
			get { return maxAllowedValue; }
			set { maxAllowedValue = value; }
		}

		public DecimalValueDescription()
		{
			AllowedValues = null;
			minAllowedValue = null;
			maxAllowedValue = null;
		}

		public DecimalValueDescription(DecimalValueDescription toCopy)
		{
			// Clones the array so the copy and the source stay independent; the array-taking
			// constructor keeps the caller's array instead.
			AllowedValues = toCopy.AllowedValues == null ? null : (decimal[])toCopy.AllowedValues.Clone();
			minAllowedValue = toCopy.minAllowedValue;
			maxAllowedValue = toCopy.maxAllowedValue;
		}

		public DecimalValueDescription(decimal[] allowedValues, decimal? minAllowedValue, decimal? maxAllowedValue)
		{
			AllowedValues = allowedValues;
			this.minAllowedValue = minAllowedValue;
			this.maxAllowedValue = maxAllowedValue;
		}

		public void SetMaxValue(decimal? max)
		{
			MaxAllowedValue = max;
		}

		public void SetMinValue(decimal? min)
		{
			MinAllowedValue = min;
		}

		public decimal CreateValue()
		{
			return 0m;
		}

		public decimal DuplicateValue(decimal toDuplicate)
		{
			return toDuplicate;
		}

		public Type GetValueType()
		{
			return typeof(decimal);
		}

		public void ValidateValue(decimal value, ErrorBag errorBag)
		{
			if (AllowedValues != null) {
				bool found = false;
				foreach (decimal allowedValue in AllowedValues) {
					// Decimal equality ignores trailing zeros, so 1.00m matches an allowed 1.0m.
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
			// Checks are independent and the bounds are inclusive: with allowed {1, 2} and a
			// maximum of 10, the value 10 only misses the set, while 12 adds both errors.
			if (minAllowedValue != null && value < (decimal)minAllowedValue) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.toosmall",
					new object[] { value, minAllowedValue });
			}
			if (maxAllowedValue != null && value > (decimal)maxAllowedValue) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.toobig",
					new object[] { value, maxAllowedValue });
			}
		}
	}
}
