/*
 * Handles master data records through IMasterDataService, forwarding every call to the static
 * API.MasterData operation of the same name, with the connection stored at construction added as
 * the last argument. Besides the usual record lifecycle and download, it exposes a compiled form.
 * The compiled form is created and downloaded separately from the record's own content, and both
 * are addressed by the record's code. No state besides the connection is kept between calls.
 */
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;
using TorroVan.Types;

namespace TorroVan.Services.Proprietary
{
    /// <summary>
    /// Classe d'implémentation des méthodes de l'interface {@link IMasterDataService}.
    /// </summary>
    class MasterDataProprietaryService : IMasterDataService, IService
    {
        /// <summary>
        /// Set once by the constructor and then passed to every API.MasterData call made through
        /// this instance.
        /// </summary>
        private Connection dcc;

        public MasterDataProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public IList<MMasterDataInfo> Search(MMasterDataSearchCriteria criteria_)
        {
            return API.MasterData.Search(criteria_, dcc);
        }

        public MInteger Count(MMasterDataSearchCriteria criteria_)
        {
            return API.MasterData.Count(criteria_, dcc);
        }

        public MCode Create(MMasterDataCreateData data_)
        {
            return API.MasterData.Create(data_, dcc);
        }

        public MMasterDataInfo Load(MCode aiprocessing_)
        {
            return API.MasterData.Load(aiprocessing_, dcc);
        }

        public void Update(MCode tmpthisinstance, MMasterDataUpdateData data_)
        {
            API.MasterData.Update(tmpthisinstance, data_, dcc);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            API.MasterData.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.MasterData.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.MasterData.Delete(tmpthisinstance, dcc);
        }

        public BinaryData Download(MCode tmpthisinstance)
        {
            return API.MasterData.Download(tmpthisinstance, dcc);
        }

        /// <summary>
        /// Returns nothing. The compiled output is fetched through DownloadCompile with the same
        /// code, not through Download.
        /// </summary>
        public void CreateCompile(MCode tmpthisinstance, MMasterDataCompileCreateData data_)
        {
            API.MasterData.CreateCompile(tmpthisinstance, data_, dcc);
        }

        /// <summary>
        /// Download and DownloadCompile both return BinaryData for the same record code but come
        /// from separate API operations.
        /// </summary>
        public BinaryData DownloadCompile(MCode tmpthisinstance)
        {
            return API.MasterData.DownloadCompile(tmpthisinstance, dcc);
        }

    }
}
