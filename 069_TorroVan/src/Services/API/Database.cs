/*
 * Exposes a remote "Database" service as static methods, each forwarding one call to the given
 * Connection and doing no work of its own. Value-returning methods create an empty result (a
 * single message for CallSingle, a new list for CallList), hand it to the connection and return
 * that same object, so the caller gets whatever the connection put into it. Void methods use
 * CallNone. The first argument is false for every value-returning call and true for every void
 * call, and each void call sends an object id under the wire name "objid". No state is kept
 * between calls.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
    public class Database
    {
        /// <summary>
        /// The private constructor blocks instantiation, since every member is static and state
        /// lives only in the Connection passed to each call.
        /// </summary>
        private Database() { }

        /// <summary>
        /// The MInteger is created empty and passed as the output of CallSingle; it is returned
        /// only after CallSingle comes back.
        /// </summary>
        public static MInteger Count(MDatabaseSearchCriteria criteria, Connection connection)
        {
            MInteger result = new MInteger();
            // The name, type and value arrays are parallel: entry i of each describes one
            // argument, so here "criteria" is paired with typeof(MDatabaseSearchCriteria) and the
            // criteria object. Adding an argument means extending all three in the same position.
            connection.CallSingle(
                false,
                "Database",
                "count",
                new string[] { "criteria" },
                new System.Type[] { typeof(MDatabaseSearchCriteria) },
                new IMessage[] { criteria },
                result
            );
            return result;
        }

        public static IList<MDatabaseInfo> Search(MDatabaseSearchCriteria criteria, Connection connection)
        {
            // A new List is built on every call, so callers never share a result list between
            // calls.
            IList<MDatabaseInfo> result = new List<MDatabaseInfo>();
            connection.CallList(
                false,
                "Database",
                "search",
                new string[] { "criteria" },
                new System.Type[] { typeof(MDatabaseSearchCriteria) },
                new IMessage[] { criteria },
                result
            );
            return result;
        }

        /// <summary>
        /// Sends the same criteria as Search but names the "searchFullInfo" operation and collects
        /// MDatabaseFullInfo elements instead of MDatabaseInfo.
        /// </summary>
        public static IList<MDatabaseFullInfo> SearchFullInfo(MDatabaseSearchCriteria criteria, Connection connection)
        {
            IList<MDatabaseFullInfo> result = new List<MDatabaseFullInfo>();
            connection.CallList(
                false,
                "Database",
                "searchFullInfo",
                new string[] { "criteria" },
                new System.Type[] { typeof(MDatabaseSearchCriteria) },
                new IMessage[] { criteria },
                result
            );
            return result;
        }

        /// <summary>
        /// Fetches one database by MCode id; the returned MDatabaseInfo is the empty instance
        /// created below, filled by the connection.
        /// </summary>
        public static MDatabaseInfo Load(MCode id, Connection connection)
        {
            MDatabaseInfo result = new MDatabaseInfo();
            connection.CallSingle(
                false,
                "Database",
                "load",
                new string[] { "id" },
                new System.Type[] { typeof(MCode) },
                new IMessage[] { id },
                result
            );
            return result;
        }

        /// <summary>
        /// Returns an MCode, the same type that Load takes as id and that the void methods below
        /// take as tmpthisinstance.
        /// </summary>
        public static MCode Register(MDatabaseCreateData data, Connection connection)
        {
            MCode result = new MCode();
            connection.CallSingle(
                false,
                "Database",
                "register",
                new string[] { "data" },
                new System.Type[] { typeof(MDatabaseCreateData) },
                new IMessage[] { data },
                result
            );
            return result;
        }

        public static IList<MString> GetScripts(Connection connection)
        {
            IList<MString> result = new List<MString>();
            // With no arguments, the three arrays are passed empty rather than null, keeping the
            // same shape as the calls that do send arguments.
            connection.CallList(
                false,
                "Database",
                "getScripts",
                new string[0],
                new System.Type[0],
                new IMessage[0],
                result
            );
            return result;
        }

        /// <summary>
        /// Same shape as GetScripts, differing only in the "getTemplates" operation name.
        /// </summary>
        public static IList<MString> GetTemplates(Connection connection)
        {
            IList<MString> result = new List<MString>();
            connection.CallList(
                false,
                "Database",
                "getTemplates",
                new string[0],
                new System.Type[0],
                new IMessage[0],
                result
            );
            return result;
        }

        /// <summary>
        /// Returns a single MString through CallSingle, taking nothing but the connection.
        /// </summary>
        public static MString GetConfigurationDirectory(Connection connection)
        {
            MString result = new MString();
            connection.CallSingle(
                false,
                "Database",
                "getConfigurationDirectory",
                new string[0],
                new System.Type[0],
                new IMessage[0],
                result
            );
            return result;
        }

        /// <summary>
        /// The tmpthisinstance parameter is sent under the wire name "objid", not its C# name; the
        /// same mapping holds for every void method that follows.
        /// </summary>
        public static void AddLanguage(MCode tmpthisinstance, MDatabaseLanguageToAdd languageToAdd, Connection connection)
        {
            // CallNone takes no result argument, so nothing comes back to the caller beyond what
            // the connection itself does.
            connection.CallNone(
                true,
                "Database",
                "addLanguage",
                new string[] { "objid", "languageToAdd" },
                new System.Type[] { typeof(MCode), typeof(MDatabaseLanguageToAdd) },
                new IMessage[] { tmpthisinstance, languageToAdd }
            );
        }

        /// <summary>
        /// Same pattern as AddLanguage, with a MDatabaseLanguageToUpdate sent as
        /// "languageToUpdate".
        /// </summary>
        public static void UpdateLanguage(MCode tmpthisinstance, MDatabaseLanguageToUpdate languageToUpdate, Connection connection)
        {
            connection.CallNone(
                true,
                "Database",
                "updateLanguage",
                new string[] { "objid", "languageToUpdate" },
                new System.Type[] { typeof(MCode), typeof(MDatabaseLanguageToUpdate) },
                new IMessage[] { tmpthisinstance, languageToUpdate }
            );
        }

        /// <summary>
        /// The argument type here is MDatabaseLanguage, unlike the ToAdd and ToUpdate types used by
        /// the two methods above.
        /// </summary>
        public static void DeleteLanguage(MCode tmpthisinstance, MDatabaseLanguage languageToDelete, Connection connection)
        {
            connection.CallNone(
                true,
                "Database",
                "deleteLanguage",
                new string[] { "objid", "languageToDelete" },
                new System.Type[] { typeof(MCode), typeof(MDatabaseLanguage) },
                new IMessage[] { tmpthisinstance, languageToDelete }
            );
        }

        /// <summary>
        /// Sends the object id and an MDatabaseData under the name "database" to the "update"
        /// operation.
        /// </summary>
        public static void Update(MCode tmpthisinstance, MDatabaseData database, Connection connection)
        {
            connection.CallNone(
                true,
                "Database",
                "update",
                new string[] { "objid", "database" },
                new System.Type[] { typeof(MCode), typeof(MDatabaseData) },
                new IMessage[] { tmpthisinstance, database }
            );
        }

        public static void Install(
            MCode tmpthisinstance,
            MString sapwd,
            MDatabaseConfigurationInstallOptions installOptions,
            Connection connection)
        {
            // Three arguments in fixed order: objid, sapwd and installOptions; their positions
            // must match across the three arrays.
            connection.CallNone(
                true,
                "Database",
                "install",
                new string[] { "objid", "sapwd", "installOptions" },
                new System.Type[] { typeof(MCode), typeof(MString), typeof(MDatabaseConfigurationInstallOptions) },
                new IMessage[] { tmpthisinstance, sapwd, installOptions }
            );
        }

        /// <summary>
        /// Upgrade, Reactivate, Desactivate and Unregister all send only the objid and differ only
        /// in operation name.
        /// </summary>
        public static void Upgrade(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(
                true,
                "Database",
                "upgrade",
                new string[] { "objid" },
                new System.Type[] { typeof(MCode) },
                new IMessage[] { tmpthisinstance }
            );
        }

        public static void Reactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(
                true,
                "Database",
                "reactivate",
                new string[] { "objid" },
                new System.Type[] { typeof(MCode) },
                new IMessage[] { tmpthisinstance }
            );
        }

        /// <summary>
        /// The method name and the wire operation name "desactivate" are both spelled this way, and
        /// the string is what the connection receives.
        /// </summary>
        public static void Desactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(
                true,
                "Database",
                "desactivate",
                new string[] { "objid" },
                new System.Type[] { typeof(MCode) },
                new IMessage[] { tmpthisinstance }
            );
        }

        /// <summary>
        /// Sends only the objid to "unregister", the same way the three methods above send theirs.
        /// </summary>
        public static void Unregister(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(
                true,
                "Database",
                "unregister",
                new string[] { "objid" },
                new System.Type[] { typeof(MCode) },
                new IMessage[] { tmpthisinstance }
            );
        }
    }
}
