/*
 * Caches single barcode records by code in front of an IBarcodeService. Only Load reads the cache
 * and only Delete evicts from it. Search, Count, both reconciliations and the configuration load
 * and save go straight to the wrapped service.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationBarcodeService : IBarcodeService
	{
		private IBarcodeService barcodeService;
		private TorroVan.DataCache.Cache<MCode, MBarcodeInfo> cache;

		public PresentationBarcodeService(IBarcodeService barcodeService)
		{
			this.barcodeService = barcodeService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MBarcodeInfo>();
		}
		public IList<MBarcodeInfo> Search(MBarcodeSearchCriteria criteria)
		{			return barcodeService.Search(criteria);
		}
		public MInteger Count(MBarcodeSearchCriteria criteria)
		{			return barcodeService.Count(criteria);
		}
		/// <summary>
		/// On a miss, loads the barcode from the wrapped service and stores it under the same id
		/// for later calls.
		/// </summary>
		public MBarcodeInfo Load(MCode id)
		{			MBarcodeInfo result = cache.Get(id);
			if (result != null)
				return result;
			else
			{
				result = barcodeService.Load(id);
				cache.Put(id, result);
				return result;
			}
		}
		/// <summary>
		/// Reconciliation returns a code from the wrapped service and leaves the cache as it is.
		/// </summary>
		public MCode Reconciliate(MBarcodeReconciliationData data)
		{			return barcodeService.Reconciliate(data);
		}
		public MCode ReconciliateFromImage(MBarcodeReconciliationDataWithRecognition data)
		{			return barcodeService.ReconciliateFromImage(data);
		}
		public void Delete(MCode thisinstance)
		{
			// Drops the cached record before the remote delete, so Load does not keep serving it.
			this.cache.Remove(thisinstance);
			barcodeService.Delete(thisinstance);		}
		public MDatabaseBarcodeOptions LoadConfiguration()
		{			return barcodeService.LoadConfiguration();
		}
		public void SaveConfiguration(MDatabaseBarcodeOptions barcodeConfiguration)
		{		barcodeService.SaveConfiguration(barcodeConfiguration);
		}
	}
}
