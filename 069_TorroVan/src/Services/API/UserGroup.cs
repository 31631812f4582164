using System;
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Static wrappers for the server's "UserGroup" service. Each method sends parallel name, type
    /// and value arrays that must stay aligned.
    /// </summary>
    public class UserGroup
    {
        /// <summary>
        /// The private constructor prevents instances, because every member is static.
        /// </summary>
        private UserGroup() { }

        /// <summary>
        /// Creates a new user group using the given definition.
        /// </summary>
        /// <param name="definition">The user group to create</param>
        /// <param name="connection"></param>
        /// <returns>Descriptor of the created user group</returns>
        public static MCode Create(MUserGroupCreateData definition, Connection connection)
        {
            var result = new MCode();
            // The definition is sent under the name "definition", unlike User.Create, which uses
            // "user". Each string has to match its own service operation.
            connection.CallSingle(false, "UserGroup", "create", new string[] { "definition" }, new Type[] { typeof(MUserGroupCreateData) }, new IMessage[] { definition }, result);
            return result;
        }

        /// <summary>
        /// Returns the number of user groups found using the given search criteria.
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The number of found user groups</returns>
        public static MInteger Count(MUserGroupSearchCriteria criteria, Connection connection)
        {
            var result = new MInteger();
            // The count comes back wrapped in an MInteger message and is filled into the object
            // created here.
            connection.CallSingle(false, "UserGroup", "count", new string[] { "criteria" }, new Type[] { typeof(MUserGroupSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all user groups, using as code for each.
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>Descriptors of the found user groups</returns>
        public static IList<MCode> SearchCode(MUserGroupSearchCriteria criteria, Connection connection)
        {
            var result = new List<MCode>();
            // The list is created empty and filled by the call, so no matches gives an empty list.
            connection.CallList(false, "UserGroup", "searchCode", new string[] { "criteria" }, new Type[] { typeof(MUserGroupSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all user groups, using as short information for each
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The found user groups</returns>
        public static IList<MUserGroupShortInfo> SearchShortInfo(MUserGroupSearchCriteria criteria, Connection connection)
        {
            var result = new List<MUserGroupShortInfo>();
            // Short information, full information and codes are separate server operations sharing
            // one criteria type.
            connection.CallList(false, "UserGroup", "searchShortInfo", new string[] { "criteria" }, new Type[] { typeof(MUserGroupSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all user groups, using as information for each
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The found user groups</returns>
        public static IList<MUserGroupInfo> SearchInfo(MUserGroupSearchCriteria criteria, Connection connection)
        {
            var result = new List<MUserGroupInfo>();
            connection.CallList(false, "UserGroup", "searchInfo", new string[] { "criteria" }, new Type[] { typeof(MUserGroupSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Load a user group.
        /// </summary>
        /// <param name="user">Code of the user group</param>
        /// <param name="connection"></param>
        /// <returns>The properties of the user group</returns>
        public static MUserGroupInfo Load(MCode user, Connection connection)
        {
            var result = new MUserGroupInfo();
            // The group's code is sent under the parameter name "user", and both that string and
            // the C# parameter name are kept as they stand. It is the string that the server sees.
            connection.CallSingle(false, "UserGroup", "load", new string[] { "user" }, new Type[] { typeof(MCode) }, new IMessage[] { user }, result);
            return result;
        }

        /// <summary>
        /// Updates the specified user group.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user group to update</param>
        /// <param name="data">New definition of the user group</param>
        /// <param name="connection"></param>
        public static void Update(MCode tmpthisinstance, MUserGroupUpdateData data, Connection connection)
        {
            // The group is identified as "objid" and placed before "data" in all three arrays,
            // matching the other update operations.
            connection.CallNone(true, "UserGroup", "update", new string[] { "objid", "data" }, new Type[] { typeof(MCode), typeof(MUserGroupUpdateData) }, new IMessage[] { tmpthisinstance, data });
        }

        /// <summary>
        /// Marks the specified user group inactive.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user group to inactivate</param>
        /// <param name="connection"></param>
        public static void Desactivate(MCode tmpthisinstance, Connection connection)
        {
            // "desactivate" is the server's operation name, so the spelling is required as is.
            connection.CallNone(true, "UserGroup", "desactivate", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

        /// <summary>
        /// Marks the specified user group active.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user group to reactivate</param>
        /// <param name="connection"></param>
        public static void Reactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "UserGroup", "reactivate", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

        /// <summary>
        /// Deletes the given user group.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user group to delete</param>
        /// <param name="connection"></param>
        public static void Delete(MCode tmpthisinstance, Connection connection)
        {
            // State-changing calls here pass true as the first argument and return nothing.
            connection.CallNone(true, "UserGroup", "delete", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

    }
}
