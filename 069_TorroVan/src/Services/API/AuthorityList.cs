/*
 * Exposes the remote "AuthorityList" operations as static methods over a Connection supplied by
 * the caller. Create returns an MCode, which is the same type that Load, Update, PartialUpdate,
 * the entry methods, Desactivate, Reactivate and Delete take to name a list. AddEntry returns a
 * second MCode for the new entry, which is the type DeleteEntry takes as its entry argument. Count
 * and Search accept the same criteria type. Every method sends parallel name, type and value
 * arrays and returns the result object it created and handed to the connection.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
	/// <summary>
	/// A static-only facade that holds no state; the connection passed to each method carries
	/// everything.
	/// </summary>
	public class AuthorityList
	{
		/// <summary>
		/// A private constructor keeps the class from being instantiated.
		/// </summary>
		private AuthorityList() {}

		/// <summary>
		/// Méthode de création d'une liste d'autorités
		/// </summary>
		public static TorroVan.Messages.MCode Create(TorroVan.Messages.MAuthorityListCreateData authorityList, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MCode result = new TorroVan.Messages.MCode();
			// The flag is false here, as with the read calls. Among the methods that return a
			// value, only AddEntry passes true.
			connection.CallSingle(false, "AuthorityList", "create", new string[] { "authorityList" }, new Type[] { typeof(TorroVan.Messages.MAuthorityListCreateData) }, new TorroVan.LowLevel.IMessage[] { authorityList }, result);
			return result;
		}

		/// <summary>
		/// Méthode de comptage des listes d'autorités qui correspondent au critère de recherche
		/// </summary>
		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MAuthorityListSearchCriteria criteria, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MInteger result = new TorroVan.Messages.MInteger();
			// The count comes back as an MInteger message rather than a C# int, so callers read it
			// from that object.
			connection.CallSingle(false, "AuthorityList", "count", new string[] { "criteria" }, new Type[] { typeof(TorroVan.Messages.MAuthorityListSearchCriteria) }, new TorroVan.LowLevel.IMessage[] { criteria }, result);
			return result;
		}

		/// <summary>
		/// Méthode de recherche des listes d'autorités qui correspondent au critère de recherche
		/// </summary>
		public static System.Collections.Generic.IList<TorroVan.Messages.MAuthorityListInfo> Search(TorroVan.Messages.MAuthorityListSearchCriteria criteria, TorroVan.LowLevel.Connection connection) {
			System.Collections.Generic.IList<TorroVan.Messages.MAuthorityListInfo> result = new System.Collections.Generic.List<TorroVan.Messages.MAuthorityListInfo>();
			// The list is created locally and always returned, so a search with no matches yields
			// an empty list, not null.
			connection.CallList(false, "AuthorityList", "search", new string[] { "criteria" }, new Type[] { typeof(TorroVan.Messages.MAuthorityListSearchCriteria) }, new TorroVan.LowLevel.IMessage[] { criteria }, result);
			return result;
		}

		/// <summary>
		/// Méthode de lecture d'une liste d'autorités
		/// </summary>
		public static TorroVan.Messages.MAuthorityListInfo Load(TorroVan.Messages.MCode code, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MAuthorityListInfo result = new TorroVan.Messages.MAuthorityListInfo();
			// Load fills the same MAuthorityListInfo type that Search returns as list items.
			connection.CallSingle(false, "AuthorityList", "load", new string[] { "code" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { code }, result);
			return result;
		}

		/// <summary>
		/// Méthode de modification d'une liste d'autorités
		/// </summary>
		public static void Update(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MAuthorityListData data, TorroVan.LowLevel.Connection connection) {
			// The C# parameter tmpthisinstance travels under the wire name "objid". Renaming the
			// parameter leaves the call unchanged, but editing the string changes what the server
			// receives. Every method below that takes tmpthisinstance follows the same convention.
			connection.CallNone(true, "AuthorityList", "update", new string[] { "objid", "data" }, new Type[] { typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MAuthorityListData) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, data });
		}

		/// <summary>
		/// Méthode de modification partielle d'une liste d'autorités
		/// </summary>
		public static void PartialUpdate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MAuthorityListPartialUpdateData partialData, TorroVan.LowLevel.Connection connection) {
			// Differs from Update only in the operation name and in sending
			// MAuthorityListPartialUpdateData instead of MAuthorityListData.
			connection.CallNone(true, "AuthorityList", "partialUpdate", new string[] { "objid", "partialData" }, new Type[] { typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MAuthorityListPartialUpdateData) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, partialData });
		}

		/// <summary>
		/// Méthode d'ajout d'une entrée de liste d'autorités
		/// </summary>
		public static TorroVan.Messages.MCode AddEntry(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MAuthorityListEntryData entry, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MCode result = new TorroVan.Messages.MCode();
			// Sends the list code first and the entry data second, and returns a new MCode filled
			// by CallSingle with the flag set to true.
			connection.CallSingle(true, "AuthorityList", "addEntry", new string[] { "objid", "entry" }, new Type[] { typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MAuthorityListEntryData) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, entry }, result);
			return result;
		}

		/// <summary>
		/// Méthode de modification d'une entrée de liste d'autorités
		/// </summary>
		public static void UpdateEntry(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MAuthorityListEntryData entry, TorroVan.LowLevel.Connection connection) {
			// Sends only the list code and the entry data, with no separate entry code, and
			// returns nothing.
			connection.CallNone(true, "AuthorityList", "updateEntry", new string[] { "objid", "entry" }, new Type[] { typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MAuthorityListEntryData) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, entry });
		}

		/// <summary>
		/// Méthode de suppression d'une entrée de liste d'autorités
		/// </summary>
		public static void DeleteEntry(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode entry, TorroVan.LowLevel.Connection connection) {
			// Both arguments are MCode, so only their position in the arrays tells the list code
			// ("objid") from the entry code. Swapping them would still compile.
			connection.CallNone(true, "AuthorityList", "deleteEntry", new string[] { "objid", "entry" }, new Type[] { typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, entry });
		}

		/// <summary>
		/// Méthode de désactivation d'une liste d'autorités
		/// </summary>
		public static void Desactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection) {
			// Sends only the list code; the operation string is spelled "desactivate", matching
			// the C# method name.
			connection.CallNone(true, "AuthorityList", "desactivate", new string[] { "objid" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		/// <summary>
		/// Méthode de réactivation d'une liste d'autorités
		/// </summary>
		public static void Reactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection) {
			// Uses the same single-argument layout as Desactivate, under the operation name
			// "reactivate".
			connection.CallNone(true, "AuthorityList", "reactivate", new string[] { "objid" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		/// <summary>
		/// Méthode de suppression d'une liste d'autorités
		/// </summary>
		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection) {
			// Uses the same single-argument "objid" layout; the flag is true, as with every other
			// call here that returns nothing.
			connection.CallNone(true, "AuthorityList", "delete", new string[] { "objid" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}
	}
}
