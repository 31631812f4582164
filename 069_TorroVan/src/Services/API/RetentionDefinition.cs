/*
 * Static wrappers that turn each retention-definition operation into a single call on the caller's
 * Connection. Each call names the service "RetentionDefinition" and an operation string, then
 * passes three arrays lined up by index: wire names, declared types and argument messages. Methods
 * that return data create an empty result object, hand it to CallSingle or CallList, and return
 * that same object, so its content is whatever the call wrote into it. The leading flag is false
 * for create, search, count and load, and true for every call whose first wire name is "objid". No
 * state is kept between calls.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
    /// <summary>
    /// RetentionDefinition class.
    /// </summary>
    public class RetentionDefinition
    {
        /// <summary>
        /// With only a private constructor and static members, the class is never instantiated.
        /// </summary>
        private RetentionDefinition()
        {
        }

        /// <summary>
        /// Creates.
        /// </summary>
        /// <returns></returns>
        public static MCode Create(MRetentionDefinitionCreateData definition, Connection connection)
        {
            MCode __result = new MCode();
            // The new definition's code comes back as an MCode; "definition", its type entry and
            // the message must stay at the same index.
            connection.CallSingle(false, "RetentionDefinition", "create", new string[] {"definition"}, new Type[] {typeof(MRetentionDefinitionCreateData)}, new IMessage[] {definition}, __result);
            return __result;
        }

        /// <summary>
        /// Search.
        /// </summary>
        /// <returns></returns>
        public static IList<MRetentionDefinitionInfo> Search(MRetentionDefinitionSearchCriteria searchCriteria, Connection connection)
        {
            // Because the result starts as a new empty list, the caller gets an empty list rather
            // than null when the call adds nothing.
            IList<MRetentionDefinitionInfo> __result = new List<MRetentionDefinitionInfo>();
            connection.CallList(false, "RetentionDefinition", "search", new string[] {"searchCriteria"}, new Type[] {typeof(MRetentionDefinitionSearchCriteria)}, new IMessage[] {searchCriteria}, __result);
            return __result;
        }

        /// <summary>
        /// Count.
        /// </summary>
        /// <returns></returns>
        public static MInteger Count(MRetentionDefinitionSearchCriteria searchCriteria, Connection connection)
        {
            // Count uses the same criteria type and wire name as Search, and the total comes back
            // wrapped in an MInteger rather than a plain int.
            MInteger __result = new MInteger();
            connection.CallSingle(false, "RetentionDefinition", "count", new string[] {"searchCriteria"}, new Type[] {typeof(MRetentionDefinitionSearchCriteria)}, new IMessage[] {searchCriteria}, __result);
            return __result;
        }

        /// <summary>
        /// Load.
        /// </summary>
        /// <returns></returns>
        public static MRetentionDefinitionInfo Load(MCode instance, Connection connection)
        {
            MRetentionDefinitionInfo __result = new MRetentionDefinitionInfo();
            // Here the code is sent under the wire name "instance", while the instance actions
            // below send it as "objid".
            connection.CallSingle(false, "RetentionDefinition", "load", new string[] {"instance"}, new Type[] {typeof(MCode)}, new IMessage[] {instance}, __result);
            return __result;
        }

        /// <summary>
        /// Updates.
        /// </summary>
        /// <returns></returns>
        public static void Update(MCode tmpthisinstance, MRetentionDefinitionUpdateData definition, Connection connection)
        {
            // In all three arrays the order must be objid, then definition; swapping one array
            // without the others pairs names with the wrong messages.
            connection.CallNone(true, "RetentionDefinition", "update", new string[] {"objid", "definition"}, new Type[] {typeof(MCode), typeof(MRetentionDefinitionUpdateData)}, new IMessage[] {tmpthisinstance, definition});
        }

        /// <summary>
        /// Desactivate.
        /// </summary>
        /// <returns></returns>
        public static void Desactivate(MCode tmpthisinstance, Connection connection)
        {
            // "desactivate" is the operation string exactly as written; changing its spelling
            // changes the name handed to Connection.
            connection.CallNone(true, "RetentionDefinition", "desactivate", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Reactivate.
        /// </summary>
        /// <returns></returns>
        public static void Reactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "RetentionDefinition", "reactivate", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Deletes.
        /// </summary>
        /// <returns></returns>
        public static void Delete(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "RetentionDefinition", "delete", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }
    }
}
