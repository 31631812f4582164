/*
 * Manages thumbnail settings through IThumbnailSettingsService. Every call is forwarded, with the
 * connection kept since construction as the last argument, to the static API.ThumbnailSettings
 * operation of the same name, and any result is returned unchanged. Count and Search share one
 * criteria type. Update, deactivation, reactivation and deletion address a record by its code in
 * tmpthisinstance.
 */
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;
using TorroVan.Types;

namespace TorroVan.Services.Proprietary
{
    /// <summary>
    /// Classe d'implémentation des méthodes de l'interface {@link IThumbnailSettingsService}.
    /// </summary>
    class ThumbnailSettingsProprietaryService : IThumbnailSettingsService, IService
    {
        /// <summary>
        /// Only the constructor assigns it, so one instance always talks over the same connection.
        /// </summary>
        private Connection dcc;

        public ThumbnailSettingsProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public MCode Create(MThumbnailSettingsCreateData thumbnail_)
        {
            return API.ThumbnailSettings.Create(thumbnail_, dcc);
        }

        public MInteger Count(MThumbnailSettingsSearchCriteria searchCriteria_)
        {
            return API.ThumbnailSettings.Count(searchCriteria_, dcc);
        }

        public IList<MThumbnailSettingsInfo> Search(MThumbnailSettingsSearchCriteria searchCriteria_)
        {
            return API.ThumbnailSettings.Search(searchCriteria_, dcc);
        }

        public MThumbnailSettingsInfo Load(MCode thumbnailsettings_)
        {
            return API.ThumbnailSettings.Load(thumbnailsettings_, dcc);
        }

        /// <summary>
        /// Update takes MThumbnailSettingsData, while Create takes MThumbnailSettingsCreateData.
        /// </summary>
        public void Update(MCode tmpthisinstance, MThumbnailSettingsData thumbnail_)
        {
            API.ThumbnailSettings.Update(tmpthisinstance, thumbnail_, dcc);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            API.ThumbnailSettings.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.ThumbnailSettings.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.ThumbnailSettings.Delete(tmpthisinstance, dcc);
        }

    }
}
