/*
 * Wraps the remote "Barcode" operations as static methods over a Connection supplied by the
 * caller. The read side searches, counts and loads barcodes. Two reconciliation calls send
 * reconciliation data and each get an MCode back. A load and save pair moves the barcode options
 * object in both directions, and deletion is keyed by code. Each method builds matching name, type
 * and value arrays and returns the object it handed to the connection to fill.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
	/// <summary>
	/// A static-only facade with no fields.
	/// </summary>
	public class Barcode
	{
		/// <summary>
		/// A private constructor means the class cannot be instantiated.
		/// </summary>
		private Barcode() {}

		/// <summary>
		/// Rechercher un code-barres
		/// </summary>
		public static System.Collections.Generic.IList<TorroVan.Messages.MBarcodeInfo> Search(TorroVan.Messages.MBarcodeSearchCriteria criteria, TorroVan.LowLevel.Connection connection) {
			System.Collections.Generic.IList<TorroVan.Messages.MBarcodeInfo> result = new System.Collections.Generic.List<TorroVan.Messages.MBarcodeInfo>();
			// The list is created here and returned whatever happens, so no matches gives an empty
			// list rather than null.
			connection.CallList(false, "Barcode", "search", new string[] { "criteria" }, new Type[] { typeof(TorroVan.Messages.MBarcodeSearchCriteria) }, new TorroVan.LowLevel.IMessage[] { criteria }, result);
			return result;
		}

		/// <summary>
		/// Compter les code-barres
		/// </summary>
		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MBarcodeSearchCriteria criteria, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MInteger result = new TorroVan.Messages.MInteger();
			// Takes the same MBarcodeSearchCriteria as Search but returns an MInteger message
			// instead of a list.
			connection.CallSingle(false, "Barcode", "count", new string[] { "criteria" }, new Type[] { typeof(TorroVan.Messages.MBarcodeSearchCriteria) }, new TorroVan.LowLevel.IMessage[] { criteria }, result);
			return result;
		}

		/// <summary>
		/// Lire un code-barres
		/// </summary>
		public static TorroVan.Messages.MBarcodeInfo Load(TorroVan.Messages.MCode id, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MBarcodeInfo result = new TorroVan.Messages.MBarcodeInfo();
			// The code goes out under the wire name "id", unlike the "objid" name that Delete
			// uses.
			connection.CallSingle(false, "Barcode", "load", new string[] { "id" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { id }, result);
			return result;
		}

		/// <summary>
		/// Permet de réconcilier un code-barres présent dans une base documentaire
		/// </summary>
		public static TorroVan.Messages.MCode Reconciliate(TorroVan.Messages.MBarcodeReconciliationData data, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MCode result = new TorroVan.Messages.MCode();
			// Unlike the other calls that take data and return an MCode, this passes the flag
			// false. It differs from ReconciliateFromImage only in the operation name and the data
			// type.
			connection.CallSingle(false, "Barcode", "reconciliate", new string[] { "data" }, new Type[] { typeof(TorroVan.Messages.MBarcodeReconciliationData) }, new TorroVan.LowLevel.IMessage[] { data }, result);
			return result;
		}

		/// <summary>
		/// Permet de réconcilier les codes-barres contenus dans une image puis d'effectuer la recherche correspondante.
		/// </summary>
		public static TorroVan.Messages.MCode ReconciliateFromImage(TorroVan.Messages.MBarcodeReconciliationDataWithRecognition data, TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MCode result = new TorroVan.Messages.MCode();
			// Sends MBarcodeReconciliationDataWithRecognition and returns the same MCode type as
			// Reconciliate.
			connection.CallSingle(false, "Barcode", "reconciliateFromImage", new string[] { "data" }, new Type[] { typeof(TorroVan.Messages.MBarcodeReconciliationDataWithRecognition) }, new TorroVan.LowLevel.IMessage[] { data }, result);
			return result;
		}

		/// <summary>
		/// Permet de lire la configuration des codes-barres
		/// </summary>
		public static TorroVan.Messages.MDatabaseBarcodeOptions LoadConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseBarcodeOptions result = new TorroVan.Messages.MDatabaseBarcodeOptions();
			// There are no arguments, so all three arrays are empty and only the operation name
			// selects the call.
			connection.CallSingle(false, "Barcode", "loadConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration des codes-barres
		/// </summary>
		public static void SaveConfiguration(TorroVan.Messages.MDatabaseBarcodeOptions barcodeConfiguration, TorroVan.LowLevel.Connection connection) {
			// Takes the same MDatabaseBarcodeOptions type that LoadConfiguration returns, so a
			// loaded object can be changed and sent back.
			connection.CallNone(true, "Barcode", "saveConfiguration", new string[] { "barcodeConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseBarcodeOptions) }, new TorroVan.LowLevel.IMessage[] { barcodeConfiguration });
		}

		/// <summary>
		/// Méthode de suppression d'un code-barres
		/// </summary>
		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection) {
			// The barcode code travels under the wire name "objid", not under the C# parameter
			// name.
			connection.CallNone(true, "Barcode", "delete", new string[] { "objid" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}
	}
}
