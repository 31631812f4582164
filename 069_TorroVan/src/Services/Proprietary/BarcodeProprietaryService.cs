/*
 * Forwards barcode operations to the static API.Barcode methods with the stored Connection
 * appended. It covers searching, counting and loading barcode records, and reading and saving the
 * database barcode options. There are two reconciliation calls that each return an MCode: one from
 * plain data and one from data meant for recognition. A final call deletes a record.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class BarcodeProprietaryService : IBarcodeService, IService
    {
        private Connection dcc;
        
        public BarcodeProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }
        
        public IList<MBarcodeInfo> Search(MBarcodeSearchCriteria criteria)
        {     
            return API.Barcode.Search(criteria, dcc);
        }

        public MInteger Count(MBarcodeSearchCriteria criteria)
        {
            return API.Barcode.Count(criteria, dcc);
        }

        public MBarcodeInfo Load(MCode id)
        {
            return API.Barcode.Load(id, dcc);
        }

        public MCode Reconciliate(MBarcodeReconciliationData data)
        {
            return API.Barcode.Reconciliate(data, dcc);
        }

        /// <summary>
        /// Has the same result type as Reconciliate; only the input type differs, and any
        /// recognition happens in the API layer.
        /// </summary>
        public MCode ReconciliateFromImage(MBarcodeReconciliationDataWithRecognition data)
        {
            return API.Barcode.ReconciliateFromImage(data, dcc);
        }

        public MDatabaseBarcodeOptions LoadConfiguration()
        {
            return API.Barcode.LoadConfiguration(dcc);
        }

        public void SaveConfiguration(MDatabaseBarcodeOptions barcodeConfiguration)
        {
            API.Barcode.SaveConfiguration(barcodeConfiguration, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.Barcode.Delete(tmpthisinstance, dcc);
        }
    }
}
