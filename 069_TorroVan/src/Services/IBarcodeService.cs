/*
 * Declares a barcode contract. Search and Count share criteria, single records load by code, and
 * there are two reconciliation calls plus a load/save pair for MDatabaseBarcodeOptions.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IBarcodeService : IService
    {
		IList<MBarcodeInfo> Search(MBarcodeSearchCriteria criteria);
		MInteger Count(MBarcodeSearchCriteria criteria);
		MBarcodeInfo Load(MCode id);
		MCode Reconciliate(MBarcodeReconciliationData data);
		/// <summary>
		/// Same MCode result as Reconciliate, but its input type adds recognition data to the
		/// reconciliation data.
		/// </summary>
		MCode ReconciliateFromImage(MBarcodeReconciliationDataWithRecognition data);
		MDatabaseBarcodeOptions LoadConfiguration();
		void SaveConfiguration(MDatabaseBarcodeOptions barcodeConfiguration);
		void Delete(MCode tmpthisinstance);
	}
}
