using System;
using TorroVan.Messages;
using System.Collections.Generic;

namespace TorroVan.Tools
{
	/// <summary>
	/// Some tools for generic value compare.
	/// </summary>
	public static class ComparisonTools
	{
		#region Equality

		
		/// <summary>
		/// Compare 2 boolean.
		/// </summary>
		/// <param name="b1">boolean to compare.</param>
		/// <param name="b2">boolean to be compared.</param>
		/// <returns>true if equals.</returns>
		public static bool AreBooleanEquals(bool? b1, bool? b2)
		{
			// A null and a value never match, and two nulls do; the same null rule is used by
			// every equality helper below.
			if ( b1 == null )
			{
				return b2 == null;
			}
			else if ( b2 == null )
			{
				return false;
			}
			
			return (b1 == b2);
		}
		
		/// <summary>
		/// Compare 2 strings.
		/// </summary>
		/// <param name="s1">first operid.</param>
		/// <param name="s2">second operid.</param>
		/// <returns>true if equals.</returns>
		public static bool AreStringEquals (String s1, String s2)
		{
			if ( s1 == null )
			{
				return s2 == null;
			}
			else if ( s2 == null )
			{
				return false;
			}
			
			return s1.Equals(s2);
		}
		
		/// <summary>
		/// Compare 2 integers.
		/// </summary>
		/// <param name="int1">first entity.</param>
		/// <param name="int2">seconde entity.</param>
		/// <returns>true if equals.</returns>
		public static bool AreIntegerEquals (int? int1, int? int2)
		{
			if ( int1 == null )
			{
				return int2 == null;
			}
			else if ( int2 == null )
			{
				return false;
			}
			
			return (int1 == int2);
		}
		
		/// <summary>
		/// Compare 2 longs.
		/// </summary>
		/// <param name="long1">first.</param>
		/// <param name="long2">second.</param>
		/// <returns>true if equals.</returns>
		public static bool AreLongEquals (long? long1, long? long2)
		{
			if ( long1 == null )
			{
				return long2 == null;
			}
			else if ( long2 == null )
			{
				return false;
			}
			
			return (long1 == long2);
		}
		
		/// <summary>
		/// Checks if 2 code values are the same.
		/// </summary>
		/// <param name="code">first.</param>
		/// <param name="code2">second.</param>
		/// <returns>true if value of <see cref="MCode.Code"/>are equal.</returns>
		public static bool AreMCodeEquals (MCode code, MCode code2)
		{
			if ( code == null )
			{
				return code2 == null;
			}
			else if ( code2 == null )
			{
				return false;
			}

			// Only the Code values are compared, so two distinct MCode objects with the same code
			// count as equal.
			return code.Code == code2.Code;
		}
		#endregion
		
		#region Compare
		
		/// <summary>
		/// Compare 2 string values
		/// </summary>
		/// <param name="newValue">Operid of new Value.</param>
		/// <param name="oldValue">Operid of the originaL entity.</param>
		/// <returns>An <see cref="MValueChangeInfo"/> containing the new and the old values, or null if the strings are considered as the same.</returns>
		public static MValueChangeInfo CompareStringValues (String newValue, String oldValue)
		{
			if ( newValue == null && oldValue == null )
			{
				return null;
			}
			else if ( newValue == oldValue )
			{
				return null;
			}
			
			return new MValueChangeInfo {NewValue = newValue, OldValue = oldValue};
		}
		
		/// <summary>
		/// Compare code values.
		/// </summary>
		/// <param name="newValue">New code value.</param>
		/// <param name="oldValue">Previous code value.</param>
		/// <returns>An <see cref="MValueChangeInfo"/> containing the new and the old value, or null if the codes are considered the same.</returns>
		public static MValueChangeInfo CompareMCodeValues (MCode newValue, MCode oldValue)
		{
			if ( AreMCodeEquals(newValue, oldValue) )
			{
				return null;
			}
			
			// A side that is null leaves its value unset in the change record, so a cleared code
			// shows up with a null NewValue.
			MValueChangeInfo item = new MValueChangeInfo();
			if ( newValue != null )
			{
				item.NewValue = newValue.Code;
			}
			
			if ( oldValue != null )
			{
				item.OldValue = oldValue.Code;
			}
			
			return item;
		}
		
		/// <summary>
		/// Compare 2 localized values.
		/// The values need to be from the same language.
		/// </summary>
		/// <param name="newValue">The new value.</param>
		/// <param name="oldValue">The old value.</param>
		/// <returns>An <see cref="MLocalizedValueChangeInfo"/> containing the new and the old value localized, or null if the values are considered as the same.</returns>
		public static MLocalizedValueChangeInfo CompareLocalizedValues (MLocalizedString newValue, MLocalizedString oldValue)
		{
			if ( newValue == null && oldValue == null )
			{
				return null;
			}
			
			// Only one side is present: report it as added or removed.
			if ( newValue == null || oldValue == null )
			{
				MLocalizedString present = newValue ?? oldValue;
				MLocalizedValueChangeInfo single = new MLocalizedValueChangeInfo();
				single.Language = present.Language;
				single.Data = new MValueChangeInfo { NewValue = newValue != null ? newValue.Value : null, OldValue = oldValue != null ? oldValue.Value : null };
				return single;
			}
			
			// Checked before the language test, so two equal values never throw even if the
			// language rule is relaxed.
			if ( newValue.Equals (oldValue) )
			{
				return null;
			}
			
			// Comparing across languages would produce a meaningless old/new pair, so it is
			// refused with an exception.
			if ( newValue.Language != oldValue.Language )
			{
				throw new Exception("Trying to compare localized value with different languages!");
			}	

			MLocalizedValueChangeInfo info = new MLocalizedValueChangeInfo();
			info.Language = newValue.Language;
			info.Data = new MValueChangeInfo { NewValue = newValue.Value, OldValue = oldValue.Value};

			return info;
		}
		
		/// <summary>
		/// Compare 2 lists of localized values.
		/// </summary>
		/// <typeparam name="O">Type of object contained in the lists.</typeparam>
		/// <param name="oldList">List containing the old values.</param>
		/// <param name="newList">List containing the new values.</param>
		/// <returns>An <see cref="IList{MLocalizedValueChangeInfo}"/> containing the old and and new lists or null if the list are considered as being the same.</returns>
		public static IList<MLocalizedValueChangeInfo> CompareListOfLocalizedValues<O> (IList<O> oldList, IList<O> newList) where O : MLocalizedString
		{
			// Two null list are considered as the same
			if ( oldList == null && newList == null )
			{
				return null;
			}
			
			// A missing new list means every old value was removed.
			if ( newList == null )
			{
				newList = new List<O>();
			}
			
			IList<MLocalizedValueChangeInfo> result = null;
			
			// If the old list is null, then create a v-new result list.
			if ( oldList == null )
			{
				// With no old list every new entry is an addition, so the result is never null
				// here even when the new list is empty.
				result = new List<MLocalizedValueChangeInfo> (newList.Count);
				foreach (O string1 in newList)
				{
					MLocalizedString localizedString = (MLocalizedString)string1;
					
					MLocalizedValueChangeInfo info = new MLocalizedValueChangeInfo();
					info.Language = localizedString.Language;
					info.Data = new MValueChangeInfo {NewValue = localizedString.Value, OldValue = null};
					result.Add (info);
				}
			}
			else
			{
				result = new List<MLocalizedValueChangeInfo>();

				// First check for any new, or changed values due to a change in the order of the items in the list.
				foreach (O string2 in newList)
				{
					// Look at each new values
					MLocalizedString newValue = (MLocalizedString)string2;
					// Flag indicateing if such a new value was found in the.
					bool found = false;

					// Entries are matched by language, not by position, so reordering alone
					// produces no change; a language repeated in the old list matches only its
					// first occurrence.
					foreach (O string3 in oldList)
					{
						// Search for the same language in the old language.
						MLocalizedString oldValue = (MLocalizedString)string3;
						if ( oldValue.Language == newValue.Language )
						{
							// Check if the value is different.
							if ( oldValue.Value != newValue.Value )
							{
								MLocalizedValueChangeInfo info1 = new MLocalizedValueChangeInfo();
								info1.Language = newValue.Language;
								info1.Data = new MValueChangeInfo {NewValue = newValue.Value, OldValue = oldValue.Value};
								result.Add (info1);
							}
							
							// If such a value is present in both list - we're done.
							found = true;
							break;
						}
					}
					
					// if the value is present only in the new list.
					if ( !found )
					{
						MLocalizedValueChangeInfo info2 = new MLocalizedValueChangeInfo();
						info2.Language = newValue.Language;
						info2.Data = new MValueChangeInfo {NewValue = newValue.Value, OldValue = null};
						result.Add (info2);
					}
				}
				
				// Then check for missing values.
				foreach (O oldValue2 in oldList)
				{
					MLocalizedString localizedString1 = (MLocalizedString)oldValue2;
					bool found2 = false;

					foreach (O string4 in newList)
					{
						MLocalizedString localizedString2 = (MLocalizedString)string4;
						if ( localizedString2.Language == localizedString1.Language )
						{
							found2 = true;
							break;
						}
					}
					
					// Missing value
					if ( !found2 )
					{
						MLocalizedValueChangeInfo info3 = new MLocalizedValueChangeInfo();
						info3.Language = localizedString1.Language;
						info3.Data = new MValueChangeInfo {NewValue = null, OldValue = localizedString1.Value};
						result.Add (info3);
					}
				}
				
				// help automatic prune if no changes are needed.
				if ( result.Count == 0 )
					result = null;
			}
			
			return result;
		}
		
		#endregion
	}
}
