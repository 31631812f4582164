/*
 * Static wrappers over the remote "DCObjectTools" service, made up of counting queries plus two
 * lookups. Each count method creates an MLong, passes it with the arguments to CallSingle and
 * returns it, so the number is whatever the connection writes into that object. The two lookups do
 * the same with an empty list and CallList. Every call in this class passes the flag as false, and
 * none uses CallNone. Arguments are matched by position across the name, type and value arrays,
 * and the remote operation receives the name strings, whatever the C# parameters are called.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;

namespace TorroVan.Services.API
{
	/// <summary>
	///	Utility class, otherwise client code would just contain raw SOAP calls.
	/// </summary>
	public class DCObjectTools {
		/// <summary>
		/// With only static members, the private constructor blocks any instances.
		/// </summary>
		private DCObjectTools () { }

		/// <summary>
		/// countConceptUsedInIndexCard
		/// </summary>
		public static MLong CountConceptUsedInIndexCard (MCode thesaurus, MCode concept, Connection connection) {
			// Each call creates its own MLong, so results from separate calls never share an
			// object on this side.
			MLong _ret_ = new MLong ();

			// The two arguments go in a fixed order, thesaurus then concept. Reordering the
			// entries in just one of the three arrays would pair a name with the wrong value.
			connection.CallSingle (
				false,
				"DCObjectTools", "countConceptUsedInIndexCard",
				new string[] { "thesaurus", "concept" },
				new System.Type[] { typeof (MCode), typeof (MCode) },
			    new IMessage[] { thesaurus, concept },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countEntryUsedInIndexCard
		/// </summary>
		public static MLong CountEntryUsedInIndexCard (MCode authList, MCode entry, Connection connection) {
			MLong _ret_ = new MLong ();

			// Same two-argument shape as the concept count, with authList followed by entry.
			connection.CallSingle (
				false,
				"DCObjectTools", "countEntryUsedInIndexCard",
				new string[] { "authList", "entry" },
				new System.Type[] { typeof (MCode), typeof (MCode) },
			    new IMessage[] { authList, entry },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectUsedInIndexCard
		/// </summary>
		public static MLong CountObjectUsedInIndexCard (MCode objectCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectUsedInIndexCard",
				new string[] { "objectCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { objectCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfType
		/// </summary>
		public static MLong CountObjectsOfType (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			// CountObjectsOfType and its variants below all take the single typeCode argument and
			// differ only in the operation name string, which alone selects the variant.
			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfType",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsTypesOfClass
		/// </summary>
		public static MLong CountObjectsTypesOfClass (MCode classCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsTypesOfClass",
				new string[] { "classCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { classCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countTasksForObject
		/// </summary>
		public static MLong CountTasksForObject (MCode classCode, Connection connection) {
			MLong _ret_ = new MLong ();

			// The argument is sent under the name "classCode", the same name that
			// CountBarcodesForObject uses below.
			connection.CallSingle (
				false,
				"DCObjectTools", "countTasksForObject",
				new string[] { "classCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { classCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countBarcodesForObject
		/// </summary>
		public static MLong CountBarcodesForObject (MCode classCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countBarcodesForObject",
				new string[] { "classCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { classCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeReserved
		/// </summary>
		public static MLong CountObjectsOfTypeReserved (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeReserved",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeWithLink
		/// </summary>
		public static MLong CountObjectsOfTypeWithLink (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeWithLink",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeWithLinkOfCategory
		/// </summary>
		public static MLong CountObjectsOfTypeWithLinkOfCategory (MCode typeCode, MCode categoryCode, Connection connection) {
			MLong _ret_ = new MLong ();

			// The only type-based count here with a second argument: categoryCode follows typeCode
			// in all three arrays.
			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeWithLinkOfCategory",
				new string[] { "typeCode", "categoryCode" },
				new System.Type[] { typeof (MCode), typeof (MCode) },
			    new IMessage[] { typeCode, categoryCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeNotified
		/// </summary>
		public static MLong CountObjectsOfTypeNotified (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeNotified",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeWithMarkups
		/// </summary>
		public static MLong CountObjectsOfTypeWithMarkups (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeWithMarkups",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeWithBC
		/// </summary>
		public static MLong CountObjectsOfTypeWithBC (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeWithBC",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeWithTasks
		/// </summary>
		public static MLong CountObjectsOfTypeWithTasks (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeWithTasks",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countObjectsOfTypeWithSavedQueyData
		/// </summary>
		public static MLong CountObjectsOfTypeWithSavedQueyData (MCode typeCode, Connection connection) {
			MLong _ret_ = new MLong ();

			// The operation name string must match the remote operation exactly, because renaming
			// the C# method does not change which operation is called.
			connection.CallSingle (
				false,
				"DCObjectTools", "countObjectsOfTypeWithSavedQueyData",
				new string[] { "typeCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { typeCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// countTLinksOfCategory
		/// </summary>
		public static MLong CountTLinksOfCategory (MCode categoryCode, Connection connection) {
			MLong _ret_ = new MLong ();

			// Counts by category code alone, with no type code, unlike
			// CountObjectsOfTypeWithLinkOfCategory.
			connection.CallSingle (
				false,
				"DCObjectTools", "countTLinksOfCategory",
				new string[] { "categoryCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { categoryCode },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// getExistingRulesForLinkCategory
		/// </summary>
		public static IList<MLinkCategoryRule> GetExistingRulesForLinkCategory (MCode linkCategory, Connection connection) {
			IList<MLinkCategoryRule> _ret_ = new List<MLinkCategoryRule> ();

			// Returns MLinkCategoryRule items in a list that starts empty, so a call that adds
			// nothing gives an empty list, not null.
			connection.CallList (
				false,
				"DCObjectTools", "getExistingRulesForLinkCategory",
				new string[] { "linkCategory" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { linkCategory },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// getShortcutsForObject
		/// </summary>
		public static IList<MCode> GetShortcutsForObject (MCode objectCode, Connection connection) {
			IList<MCode> _ret_ = new List<MCode> ();

			// Like the rules lookup, this fills a newly created list through CallList, here with
			// MCode values for one objectCode argument.
			connection.CallList (
				false,
				"DCObjectTools", "getShortcutsForObject",
				new string[] { "objectCode" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { objectCode },
				_ret_);

			return _ret_;
		}
	} // public class DCObjectTools
}
