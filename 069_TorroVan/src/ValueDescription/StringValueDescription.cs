/*
 * Describes which strings a field accepts: an optional allowed set, inclusive length bounds, a
 * regular expression and a database size limit. ValidateValue runs each configured check
 * independently and adds one ErrorBag entry per failure; a null field turns its check off.
 */
using System;
using System.Text.RegularExpressions;

using TorroVan.LowLevel;

namespace TorroVan.ValueDescription
{
	public class StringValueDescription : ValueDescription<string>
	{
		private string[] AllowedValues;
		private long? minAllowedLength;
		private long? maxAllowedLength;
		private int? maxSizeInDatabase;
		private Regex AllowedRegularExpression;

		/// <summary>
		/// Ignores null or empty input, so this setter can replace the pattern but never clear it.
		/// </summary>
		public string Regex
		{
			set { if (!String.IsNullOrEmpty(value)) AllowedRegularExpression = new Regex(value); }
		}

		public string[] AllowedValuesList
		{
			get { return AllowedValues; }
			set { AllowedValues = value; }
		}

		public string RegularExpression
		{
			// Returns null when no pattern is set.
			get { return AllowedRegularExpression == null ? null : AllowedRegularExpression.ToString(); }
		}

		public long? MaxAllowedLength
		{
			get { return maxAllowedLength; }
			set { maxAllowedLength = value; }
		}

		public long? MinAllowedLength
		{
			get { return minAllowedLength; }
			set { minAllowedLength = value; }
		}

		/// <summary>
		/// Only the constructors set this limit, since the property has no setter.
		/// </summary>
		public int? MaxSizeInDatabase
		{
			get { return maxSizeInDatabase; }
		}

		public StringValueDescription()
		{
			AllowedValues = null;
			minAllowedLength = null;
			maxAllowedLength = null;
			AllowedRegularExpression = null;
			maxSizeInDatabase = null;
		}

		public StringValueDescription(StringValueDescription toCopy)
		{
			AllowedValues = toCopy.AllowedValues == null ? null : (string[])toCopy.AllowedValues.Clone();
			minAllowedLength = toCopy.minAllowedLength;
			maxAllowedLength = toCopy.maxAllowedLength;
			// The compiled Regex object is shared with the source rather than rebuilt.
			AllowedRegularExpression = toCopy.AllowedRegularExpression;
			maxSizeInDatabase = toCopy.maxSizeInDatabase;
		}

		public StringValueDescription(string[] options, long? minLength, long? maxLength, int? maxSize, string regexp)
		{
			AllowedValues = options;
			minAllowedLength = minLength;
			maxAllowedLength = maxLength;
			maxSizeInDatabase = maxSize;
			AllowedRegularExpression = null; 
			if (regexp != null) AllowedRegularExpression = new Regex(regexp);
		}

		public string CreateValue()
		{
			return "";
		}

		public void SetMaxValue(long? max)
		{
			MaxAllowedLength = max;
		}

		public void SetMinValue(long? min)
		{
			MinAllowedLength = min;
		}

		public string DuplicateValue(string toDuplicate)
		{
			return toDuplicate;
		}

		public Type GetValueType()
		{
			return typeof(String);
		}

		public void ValidateValue(string value, ErrorBag errorBag)
		{
			if (AllowedValues != null) {
				bool found = false;
				foreach (string allowedValue in AllowedValues)
					if (value == allowedValue) {
						found = true;
						break;
					}
				if (!found) {
					errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.valuenotinset",
						new object[] { value });
				}
			}
			// Length counts UTF-16 code units and is read from value, so value must be non-null
			// whenever a length or size bound is set.
			if (minAllowedLength != null && value.Length < (long)minAllowedLength) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.tooshort",
					new object[] { value, minAllowedLength });
			}
			if (maxAllowedLength != null && value.Length > (long)maxAllowedLength) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.toolong",
					new object[] { value, maxAllowedLength });
			}
			// Null or empty values skip the pattern check, and IsMatch succeeds on a match
			// anywhere in the string: the pattern \d accepts "ab1" unless it is anchored.
			if (AllowedRegularExpression != null
				&& !String.IsNullOrEmpty(value) && !AllowedRegularExpression.IsMatch(value)) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.notmatchregexp",
					new object[] { value, AllowedRegularExpression.ToString() });
			}
			// Checked apart from the maximum length: with a maximum length of 50 and a database
			// size of 40, a 60-character value gets both the too-long and the database-size
			// entries.
			if (maxSizeInDatabase != null && value.Length > (int)maxSizeInDatabase) {
				errorBag.AddEntry(ErrorBag.EntryType.Error, "zalmeza.databasetoolong",
					new object[] { value, maxSizeInDatabase });
			}
		}
	}
}
