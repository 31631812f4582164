using System;
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Static wrappers for the server's "Thesaurus" service. Each method names the service and
    /// operation, then passes three parallel arrays of parameter names, declared types and values,
    /// which must match in length and order.
    /// </summary>
    public class Thesaurus
    {
        /// <summary>
        /// The private constructor stops instances being created, because every member is static.
        /// </summary>
        private Thesaurus() { }

        /// <summary>
        /// Create a new thesaurus defined in given object.
        /// </summary>
        /// <param name="thesaurus">The definition of the thesaurus to create</param>
        /// <param name="connection"></param>
        /// <returns>Descriptor of the thesaurus</returns>
        public static MCode Create(MThesaurusCreateData thesaurus, Connection connection)
        {
            // The result is created here and handed to the call to be filled in, so the caller
            // always gets this instance back rather than null.
            var result = new MCode();
            // Create and the query methods pass false as the first argument, while the update,
            // activation and delete methods pass true. Keep that split when adding operations.
            connection.CallSingle(false, "Thesaurus", "create", new string[] { "thesaurus" }, new Type[] { typeof(MThesaurusCreateData) }, new IMessage[] { thesaurus }, result);
            return result;
        }

        /// <summary>
        /// Count thesaurus using given criteria.
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The number of thesaurus fulfilling the criterion given</returns>
        public static MInteger Count(MThesaurusSearchCriteria criteria, Connection connection)
        {
            var result = new MInteger();
            connection.CallSingle(false, "Thesaurus", "count", new string[] { "criteria" }, new Type[] { typeof(MThesaurusSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all thesaurus, using as information for each.
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The found thesaurus</returns>
        public static IList<MThesaurusInfo> Search(MThesaurusSearchCriteria criteria, Connection connection)
        {
            var result = new List<MThesaurusInfo>();
            // The list is created empty and filled by CallList, so a search that matches nothing
            // returns this empty list.
            connection.CallList(false, "Thesaurus", "search", new string[] { "criteria" }, new Type[] { typeof(MThesaurusSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all thesaurus, using as short information for each
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The found thesaurus</returns>
        public static IList<MThesaurusShortInfo> SearchShortInfo(MThesaurusSearchCriteria criteria, Connection connection)
        {
            var result = new List<MThesaurusShortInfo>();
            // The operation name "searchShortInfo" is the server-side name and must keep its exact
            // spelling and casing.
            connection.CallList(false, "Thesaurus", "searchShortInfo", new string[] { "criteria" }, new Type[] { typeof(MThesaurusSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Load a thesaurus.
        /// </summary>
        /// <param name="code">Code of the thesaurus</param>
        /// <param name="connection"></param>
        /// <returns>The properties of the thesaurus</returns>
        public static MThesaurusInfo Load(MCode code, Connection connection)
        {
            var result = new MThesaurusInfo();
            // The parameter is sent under the name "code", which the server operation expects;
            // renaming the C# parameter does not change it.
            connection.CallSingle(false, "Thesaurus", "load", new string[] { "code" }, new Type[] { typeof(MCode) }, new IMessage[] { code }, result);
            return result;
        }

        /// <summary>
        /// Updates the specified thesaurus.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the thesaurus to update</param>
        /// <param name="data">New definition of the thesaurus</param>
        /// <param name="connection"></param>
        public static void Update(MCode tmpthisinstance, MThesaurusData data, Connection connection)
        {
            // The target thesaurus is sent under the name "objid", not under the C# parameter
            // name, and it must come before "data" in all three arrays.
            connection.CallNone(true, "Thesaurus", "update", new string[] { "objid", "data" }, new Type[] { typeof(MCode), typeof(MThesaurusData) }, new IMessage[] { tmpthisinstance, data });
        }

        /// <summary>
        /// Marks the specified thesaurus inactive.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the thesaurus to inactivate</param>
        /// <param name="connection"></param>
        public static void Desactivate(MCode tmpthisinstance, Connection connection)
        {
            // The operation string is "desactivate", spelled as the server names it, so it must
            // not be corrected to match another spelling.
            connection.CallNone(true, "Thesaurus", "desactivate", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

        /// <summary>
        /// Marks the specified thesaurus active.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the thesaurus to reactivate</param>
        /// <param name="connection"></param>
        public static void Reactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "Thesaurus", "reactivate", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

        /// <summary>
        /// Deletes the given thesaurus.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the thesaurus to delete</param>
        /// <param name="connection"></param>
        public static void Delete(MCode tmpthisinstance, Connection connection)
        {
            // Nothing is returned, so success can only be seen as the call completing.
            connection.CallNone(true, "Thesaurus", "delete", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

    }
}
