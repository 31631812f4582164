using System;
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Static wrappers for the server's "User" service, including session-scoped calls for the
    /// current user and the users configuration. Each call passes parallel arrays of names, types
    /// and values.
    /// </summary>
    public class User
    {
        /// <summary>
        /// The private constructor prevents instances, because the class only groups static calls.
        /// </summary>
        private User() { }

        /// <summary>
        /// Prepare the creation of a new user by only modifying few properties in the given definition.
        /// </summary>
        /// <param name="definition">The prefilled or empty definition</param>
        /// <param name="connection"></param>
        /// <returns>The modified definition</returns>
        public static MUserCreateData PrepareCreate(MUserCreateData definition, Connection connection)
        {
            // The result is a fresh object filled by the server's reply, not the definition that
            // was passed in, so the caller's definition object is not the one returned.
            var result = new MUserCreateData();
            connection.CallSingle(false, "User", "prepareCreate", new string[] { "definition" }, new Type[] { typeof(MUserCreateData) }, new IMessage[] { definition }, result);
            return result;
        }

        /// <summary>
        /// Creates a new user using the given definition.
        /// </summary>
        /// <param name="user">The user to create</param>
        /// <param name="connection"></param>
        /// <returns>Descriptor of the created user</returns>
        public static MCode Create(MUserCreateData user, Connection connection)
        {
            var result = new MCode();
            // The definition is sent under the name "user"; that string, not the C# parameter
            // name, identifies the argument to the server.
            connection.CallSingle(false, "User", "create", new string[] { "user" }, new Type[] { typeof(MUserCreateData) }, new IMessage[] { user }, result);
            return result;
        }

        /// <summary>
        /// Returns the number of users found using the given search criteria.
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The number of found users</returns>
        public static MInteger Count(MUserSearchCriteria criteria, Connection connection)
        {
            var result = new MInteger();
            // The count arrives as an MInteger message, not a plain int, so callers read the value
            // from that object.
            connection.CallSingle(false, "User", "count", new string[] { "criteria" }, new Type[] { typeof(MUserSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all users, using as code for each.
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>Descriptors of the found users</returns>
        public static IList<MCode> SearchCode(MUserSearchCriteria criteria, Connection connection)
        {
            var result = new List<MCode>();
            // An empty list is created and filled by CallList, so a search with no matches yields
            // an empty list.
            connection.CallList(false, "User", "searchCode", new string[] { "criteria" }, new Type[] { typeof(MUserSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all users, using as short information for each
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The found users</returns>
        public static IList<MUserShortInfo> SearchShortInfo(MUserSearchCriteria criteria, Connection connection)
        {
            var result = new List<MUserShortInfo>();
            // Short information, full information and codes come from three separate operations on
            // the same criteria type. Pick the operation, not a flag, to change the detail level.
            connection.CallList(false, "User", "searchShortInfo", new string[] { "criteria" }, new Type[] { typeof(MUserSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Returns all users, using as information for each
        /// </summary>
        /// <param name="criteria">The optional search criteria</param>
        /// <param name="connection"></param>
        /// <returns>The found users</returns>
        public static IList<MUserInfo> SearchInfo(MUserSearchCriteria criteria, Connection connection)
        {
            var result = new List<MUserInfo>();
            connection.CallList(false, "User", "searchInfo", new string[] { "criteria" }, new Type[] { typeof(MUserSearchCriteria) }, new IMessage[] { criteria }, result);
            return result;
        }

        /// <summary>
        /// Check user existence
        /// </summary>
        /// <param name="user">Code of the user</param>
        /// <param name="connection"></param>
        /// <returns>True if there is a user with the given code</returns>
        public static MBool Test(MCode user, Connection connection)
        {
            var result = new MBool();
            // The answer comes back as an MBool message, so callers read the flag from the
            // returned object instead of catching an error to learn that a user does not exist.
            connection.CallSingle(false, "User", "test", new string[] { "user" }, new Type[] { typeof(MCode) }, new IMessage[] { user }, result);
            return result;
        }

        /// <summary>
        /// Load a user.
        /// </summary>
        /// <param name="user">Code of the user</param>
        /// <param name="connection"></param>
        /// <returns>The properties of the user</returns>
        public static MUserInfo Load(MCode user, Connection connection)
        {
            var result = new MUserInfo();
            // The code is sent as "user", the same parameter name that Test uses.
            connection.CallSingle(false, "User", "load", new string[] { "user" }, new Type[] { typeof(MCode) }, new IMessage[] { user }, result);
            return result;
        }

        /// <summary>
        /// Load the current user of this session.
        /// </summary>
        /// <param name="connection"></param>
        /// <returns>The properties of the user</returns>
        public static MUserInfo LoadCurrentUser(Connection connection)
        {
            var result = new MUserInfo();
            // No arguments are sent, so the three arrays are empty but must still be passed. The
            // server decides from the connection which user is current.
            connection.CallSingle(false, "User", "loadCurrentUser", new string[] { }, new Type[] { }, new IMessage[] { }, result);
            return result;
        }

        /// <summary>
        /// Load the current users configuration.
        /// </summary>
        /// <param name="connection"></param>
        /// <returns>The current configuration.</returns>
        public static MUsersConfiguration LoadConfiguration(Connection connection)
        {
            var result = new MUsersConfiguration();
            // Also argument-free: the configuration loaded is the one tied to this connection's
            // session.
            connection.CallSingle(false, "User", "loadConfiguration", new string[] { }, new Type[] { }, new IMessage[] { }, result);
            return result;
        }

        /// <summary>
        /// Save the current users configuration.
        /// </summary>
        /// <param name="usersConfiguration">The users configuration to save.</param>
        /// <param name="connection"></param>
        public static void SaveConfiguration(MUsersConfiguration usersConfiguration, Connection connection)
        {
            // Saving passes true as the first argument, like the other calls that change state,
            // while loading passes false. The configuration goes under the name
            // "usersConfiguration".
            connection.CallNone(true, "User", "saveConfiguration", new string[] { "usersConfiguration" }, new Type[] { typeof(MUsersConfiguration) }, new IMessage[] { usersConfiguration });
        }

        /// <summary>
        /// Update the given index model by including or excluding index to it
        /// using the context definition (groups and managers definition).
        /// </summary>
        /// <param name="model">The model to update</param>
        /// <param name="context">User context definition (groups and managers)</param>
        /// <param name="connection"></param>
        /// <returns>A model fulfilling the context.</returns>
        public static MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo model, MUserCreateData context, Connection connection)
        {
            var result = new MIndexModelInfo();
            // Two arguments are sent, the model first and the context second, and their order must
            // be the same in the names, types and values arrays. The updated model comes back as a
            // new object, so the passed-in model is not the one returned.
            connection.CallSingle(false, "User", "updateIndexModelBasedOnContext", new string[] { "model", "context" }, new Type[] { typeof(MIndexModelInfo), typeof(MUserCreateData) }, new IMessage[] { model, context }, result);
            return result;
        }

        /// <summary>
        /// Updates the specified user.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user to update</param>
        /// <param name="data">New data of the user</param>
        /// <param name="connection"></param>
        public static void Update(MCode tmpthisinstance, MUserUpdateData data, Connection connection)
        {
            // The user is identified under "objid", the same wire name used by every
            // state-changing user operation here, and it is always the first element.
            connection.CallNone(true, "User", "update", new string[] { "objid", "data" }, new Type[] { typeof(MCode), typeof(MUserUpdateData) }, new IMessage[] { tmpthisinstance, data });
        }

        /// <summary>
        /// Updates the index card.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user to update</param>
        /// <param name="card">Card associated with the user</param>
        /// <param name="connection"></param>
        public static void UpdateIndexCard(MCode tmpthisinstance, MIndexCard card, Connection connection)
        {
            // The card is sent with the user's code as "objid" followed by "card"; the two arrays
            // of names and types list them in that same order.
            connection.CallNone(true, "User", "updateIndexCard", new string[] { "objid", "card" }, new Type[] { typeof(MCode), typeof(MIndexCard) }, new IMessage[] { tmpthisinstance, card });
        }

        /// <summary>
        /// Change password of the specified user.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user</param>
        /// <param name="passwordChange">Old password and new password</param>
        /// <param name="connection"></param>
        public static void ChangePassword(MCode tmpthisinstance, MPasswordChange passwordChange, Connection connection)
        {
            // The old and new passwords travel together in one MPasswordChange message named
            // "passwordChange", after the user's "objid".
            connection.CallNone(true, "User", "changePassword", new string[] { "objid", "passwordChange" }, new Type[] { typeof(MCode), typeof(MPasswordChange) }, new IMessage[] { tmpthisinstance, passwordChange });
        }

        /// <summary>
        /// Marks the specified user inactive.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user to inactivate</param>
        /// <param name="connection"></param>
        public static void Desactivate(MCode tmpthisinstance, Connection connection)
        {
            // The operation string is "desactivate", the server's spelling, so it must be kept
            // verbatim.
            connection.CallNone(true, "User", "desactivate", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

        /// <summary>
        /// Marks the specified user active
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user to reactivate</param>
        /// <param name="connection"></param>
        public static void Reactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "User", "reactivate", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

        /// <summary>
        /// Deletes the given user.
        /// </summary>
        /// <param name="tmpthisinstance">Descriptor of the user to delete</param>
        /// <param name="connection"></param>
        public static void Delete(MCode tmpthisinstance, Connection connection)
        {
            // No result is returned; the only outcome visible here is whether the call completes.
            connection.CallNone(true, "User", "delete", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[] { tmpthisinstance });
        }

    }
}
