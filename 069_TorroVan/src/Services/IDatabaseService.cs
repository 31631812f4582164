/*
 * Declares the database registration contract. Databases are searched, counted and loaded, and
 * Register returns a code. Instance operations take that code as tmpthisinstance, and Unregister
 * is the counterpart of Register. The contract also covers language management, install, upgrade
 * and activation. Three parameterless calls return lists of strings or one string, independent of
 * any database code.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDatabaseService : IService
    {
		MInteger Count(MDatabaseSearchCriteria criteria);
		IList<MDatabaseInfo> Search(MDatabaseSearchCriteria criteria);
		IList<MDatabaseFullInfo> SearchFullInfo(MDatabaseSearchCriteria criteria);
		MDatabaseInfo Load(MCode id);
		MCode Register(MDatabaseCreateData data);
		IList<MString> GetScripts();
		IList<MString> GetTemplates();
		MString GetConfigurationDirectory();
		/// <summary>
		/// Add and update take dedicated MDatabaseLanguageToAdd and MDatabaseLanguageToUpdate
		/// types. Delete takes a plain MDatabaseLanguage.
		/// </summary>
		void AddLanguage(MCode tmpthisinstance, MDatabaseLanguageToAdd languageToAdd);
		void UpdateLanguage(MCode tmpthisinstance, MDatabaseLanguageToUpdate languageToUpdate);
		void DeleteLanguage(MCode tmpthisinstance, MDatabaseLanguage languageToDelete);
		void Update(MCode tmpthisinstance, MDatabaseData database);
		/// <summary>
		/// Takes a password string named sapwd along with install options.
		/// </summary>
		void Install(MCode tmpthisinstance, MString sapwd, MDatabaseConfigurationInstallOptions installOptions);
		void Upgrade(MCode tmpthisinstance);
		void Reactivate(MCode tmpthisinstance);
		void Desactivate(MCode tmpthisinstance);
		void Unregister(MCode tmpthisinstance);

	}
}
