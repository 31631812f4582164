/*
 * Manages rendition settings through IRenditionSettingsService. Each call, plus the connection
 * kept since construction, is passed to the static API.RenditionSettings operation, and any result
 * is returned as is. There is no download here, and Update takes an MRenditionSettingsData rather
 * than a separate update type. Every forwarding method in this class has a single-line body, so
 * any checks on codes or data can only happen in the API layer.
 */
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;
using TorroVan.Types;

namespace TorroVan.Services.Proprietary
{
    /// <summary>
    /// Classe d'implémentation des méthodes de l'interface {@link IRenditionSettingsService}.
    /// </summary>
    class RenditionSettingsProprietaryService : IRenditionSettingsService, IService
    {
        /// <summary>
        /// Only the constructor sets this field, and every call of the instance shares it.
        /// </summary>
        private Connection dcc;

        public RenditionSettingsProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public MCode Create(MRenditionSettingsCreateData renditionSettings_)
        {
            return API.RenditionSettings.Create(renditionSettings_, dcc);
        }

        public IList<MRenditionSettingsInfo> Search(MRenditionSettingsSearchCriteria criteria_)
        {
            return API.RenditionSettings.Search(criteria_, dcc);
        }

        public MInteger Count(MRenditionSettingsSearchCriteria criteria_)
        {
            return API.RenditionSettings.Count(criteria_, dcc);
        }

        public MRenditionSettingsInfo Load(MCode renditionsettings_)
        {
            return API.RenditionSettings.Load(renditionsettings_, dcc);
        }

        /// <summary>
        /// tmpthisinstance names the settings record to change. Deactivation, reactivation and
        /// deletion below take the same code and nothing else.
        /// </summary>
        public void Update(MCode tmpthisinstance, MRenditionSettingsData renditionSettingsData_)
        {
            API.RenditionSettings.Update(tmpthisinstance, renditionSettingsData_, dcc);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            API.RenditionSettings.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.RenditionSettings.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.RenditionSettings.Delete(tmpthisinstance, dcc);
        }

    }
}
