/*
 * Wraps the remote "DCObjectClass" service operations as static methods that each take the
 * caller's Connection. Every method packs its arguments into three parallel arrays: the parameter
 * names sent to the service, their declared types, and the message values. It passes these, with
 * the service and operation names, to the Connection's CallSingle, CallList or CallNone. The
 * returning calls create a result object first, pass it in, and return it after the call, so the
 * caller gets whatever the connection puts into that object.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;

namespace TorroVan.Services.API
{
	/// <summary>
	///	Utility class, otherwise client code would just contain raw SOAP calls.
	/// </summary>
	public class DCObjectClass {
		/// <summary>
		/// The private constructor keeps the class from being instantiated, so all access goes
		/// through the static methods.
		/// </summary>
		private DCObjectClass () { }

		/// <summary>
		/// create
		/// </summary>
		public static MCode Create (MDCObjectClassCreateData data, Connection connection) {
			MCode _ret_ = new MCode ();

			// The three arrays must stay the same length and in the same order, because position
			// alone links each name to its type and its value.
			connection.CallSingle (
				false,
				"DCObjectClass", "create",
				new string[] { "data" },
				new System.Type[] { typeof (MDCObjectClassCreateData) },
			    new IMessage[] { data },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// search
		/// index : MDCObjectClassSearch
		/// </summary>
		public static IList<MDCObjectClassInfo> Search (MDCObjectClassSearchCriteria criteria, Connection connection) {
			// The list starts empty, so if the call adds no items the caller gets an empty list
			// rather than null.
			IList<MDCObjectClassInfo> _ret_ = new List<MDCObjectClassInfo> ();

			connection.CallList (
				false,
				"DCObjectClass", "search",
				new string[] { "criteria" },
				new System.Type[] { typeof (MDCObjectClassSearchCriteria) },
			    new IMessage[] { criteria },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// count
		/// index : MDCObjectClassSearch
		/// </summary>
		public static MInteger Count (MDCObjectClassSearchCriteria criteria, Connection connection) {
			MInteger _ret_ = new MInteger ();

			connection.CallSingle (
				false,
				"DCObjectClass", "count",
				new string[] { "criteria" },
				new System.Type[] { typeof (MDCObjectClassSearchCriteria) },
			    new IMessage[] { criteria },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// load
		/// </summary>
		/// <param name="instance">tmpthisinstance</param>
		public static MDCObjectClassInfo Load (MCode instance, Connection connection) {
			MDCObjectClassInfo _ret_ = new MDCObjectClassInfo ();

			// The argument is sent under the name "instance", which must match the remote
			// operation's parameter name.
			connection.CallSingle (
				false,
				"DCObjectClass", "load",
				new string[] { "instance" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { instance },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// update
		/// </summary>
		/// <param name="tmpthisinstance">objid</param>
		/// <param name="data">data</param>
		/// mutator instance
		public static void Update (MCode tmpthisinstance, MDCObjectClassUpdateData data, Connection connection) {
			// The local parameter tmpthisinstance is sent under the name "objid", and the service
			// sees only that string, not the C# name. The leading flag is true here, as in every
			// CallNone call in this file, and false in the calls that return a value.
			connection.CallNone (
				true,
				"DCObjectClass", "update",
				new string[] { "objid", "data" },
				new System.Type[] { typeof (MCode), typeof (MDCObjectClassUpdateData) },
			    new IMessage[] { tmpthisinstance, data });
		}

		/// <summary>
		/// desactivate
		/// </summary>
		/// <param name="tmpthisinstance">objid</param>
		/// mutator instance
		public static void Desactivate (MCode tmpthisinstance, Connection connection) {
			connection.CallNone (
				true,
				"DCObjectClass", "desactivate",
				new string[] { "objid" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { tmpthisinstance });
		}

		/// <summary>
		/// reactivate
		/// </summary>
		/// <param name="tmpthisinstance">objid</param>
		/// mutator instance
		public static void Reactivate (MCode tmpthisinstance, Connection connection) {
			connection.CallNone (
				true,
				"DCObjectClass", "reactivate",
				new string[] { "objid" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { tmpthisinstance });
		}

		/// <summary>
		/// delete
		/// </summary>
		/// <param name="tmpthisinstance">objid</param>
		/// mutator instance
		public static void Delete (MCode tmpthisinstance, Connection connection) {
			connection.CallNone (
				true,
				"DCObjectClass", "delete",
				new string[] { "objid" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { tmpthisinstance });
		}
	} // public class DCObjectClass
}
