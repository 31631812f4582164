/*
 * Forwards database registry and setup operations to the static API.Database methods, adding the
 * Connection held since construction. Databases are registered, searched, counted and loaded. For
 * each database, languages can be added, updated or deleted, its data updated, and the database
 * installed, upgraded, deactivated, reactivated or unregistered. GetScripts, GetTemplates and
 * GetConfigurationDirectory take no database code and depend only on the connection.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class DatabaseProprietaryService : IDatabaseService, IService
    {
        private Connection dcc;
        
        public DatabaseProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public MInteger Count(MDatabaseSearchCriteria criteria)
        {
            return API.Database.Count(criteria, dcc);
        }

        public IList<MDatabaseInfo> Search(MDatabaseSearchCriteria criteria)
        {
            return API.Database.Search(criteria, dcc);
        }

        /// <summary>
        /// Takes the same criteria as Search but returns MDatabaseFullInfo items.
        /// </summary>
        public IList<MDatabaseFullInfo> SearchFullInfo(MDatabaseSearchCriteria criteria)
        {
            return API.Database.SearchFullInfo(criteria, dcc);
        }

        public MDatabaseInfo Load(MCode id)
        {
            return API.Database.Load(id, dcc);            
        }

        /// <summary>
        /// Returns the code of the registered database, the kind of code the per-database calls
        /// below take as tmpthisinstance.
        /// </summary>
        public MCode Register(MDatabaseCreateData data)
        {
            return API.Database.Register(data, dcc); 
        }

        public IList<MString> GetScripts()
        {
            return API.Database.GetScripts(dcc);
        }

        public IList<MString> GetTemplates()
        {
            return API.Database.GetTemplates(dcc);
        }

        public MString GetConfigurationDirectory()
        {
            return API.Database.GetConfigurationDirectory(dcc);
        }

        public void AddLanguage(MCode tmpthisinstance, MDatabaseLanguageToAdd languageToAdd)
        {
            API.Database.AddLanguage(tmpthisinstance, languageToAdd, dcc);
        }

        public void UpdateLanguage(MCode tmpthisinstance, MDatabaseLanguageToUpdate languageToUpdate)
        {
            API.Database.UpdateLanguage(tmpthisinstance, languageToUpdate, dcc);
        }

        public void DeleteLanguage(MCode tmpthisinstance, MDatabaseLanguage languageToDelete)
        {
            API.Database.DeleteLanguage(tmpthisinstance, languageToDelete, dcc);
        }

        public void Update(MCode tmpthisinstance, MDatabaseData database)
        {
            API.Database.Update(tmpthisinstance, database, dcc);
        }
       
        /// <summary>
        /// The sapwd value is passed through untouched along with the install options and is not
        /// kept on this instance.
        /// </summary>
        public void Install(MCode tmpthisinstance, MString sapwd, MDatabaseConfigurationInstallOptions installOptions)
        {
            API.Database.Install(tmpthisinstance, sapwd, installOptions, dcc);
        }

        public void Upgrade(MCode tmpthisinstance)
        {
            API.Database.Upgrade(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.Database.Reactivate(tmpthisinstance, dcc);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            API.Database.Desactivate(tmpthisinstance, dcc);
        }

        public void Unregister(MCode tmpthisinstance)
        {
            API.Database.Unregister(tmpthisinstance, dcc);
        }
    }
}
