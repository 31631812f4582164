using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Static gateway to the server's "DCObject" service. Each method wraps one remote operation,
    /// and every call passes the same four things in this order: the service name, the operation
    /// name, the wire parameter names, and their declared types and values. Those three arrays are
    /// parallel, so a value at index i is sent under the name at index i with the type at index i.
    /// Adding, removing or reordering an argument means changing all three arrays together.
    /// </summary>
    public class DCObject
    {

        #region Private constructor

        /// <summary>Private constructor. This class is not meant to be created.</summary>
        private DCObject()
        {
            // empty
        }

        #endregion

        //**************************************************************
        // Calls

        #region Operation "getRoot".

        /// <summary>Return the root object visible by the user.</summary>
        public static MCode GetRoot(Connection connection)
        {
            // The result is created empty here and handed to the connection to be filled in place
            // from the reply. Callers always get back this same instance.
            MCode result = new MCode();

            // The operation strings are the server's names and are case-sensitive wire
            // identifiers. They stay camelCase even though the C# method names are PascalCase.
            // Operations with no arguments still pass three empty arrays rather than null, so the
            // parallel-array shape is the same for every call.
            connection.CallSingle(
                false,"DCObject","getRoot",
                new string[0],new Type[0],
                new IMessage[0],
                result
            );

            return result;
        }

        #endregion

        #region Operation "getHome".

        /// <summary>Gets the home object.</summary>
        public static MCode GetHome(Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                false,"DCObject","getHome",
                new string[0],new Type[0],
                new IMessage[0],
                result
            );

            return result;
        }

        #endregion

        #region Operation "getPredefinedSavedQueries".

        /// <summary>Gets the predefined saved queries.</summary>
        public static MCode GetPredefinedSavedQueries(Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                false,"DCObject","getPredefinedSavedQueries",
                new string[0],new Type[0],
                new IMessage[0],
                result
            );

            return result;
        }

        #endregion

        #region Operation "prepareCreate".

        /// <summary>Prepare the view (from server) to add an object from a zone to another. This actions is always needed when creating an object.</summary>
        /// <remarks>
        /// By pre loading fields values we improved the time (less network communications).
        /// </remarks>
        /// <param name="position">Position to add the category in.</param>
        /// <param name="definition">Definition of the object (only "category" and "name" fields are needed).</param>
        public static MDCObjectCreateData PrepareCreate(MDCObjectPosition position,MDCObjectCreateData definition,Connection connection)
        {
            // The returned create data is a separate object from the definition passed in. It is
            // meant to be handed back to Create together with the same position.
            MDCObjectCreateData result = new MDCObjectCreateData();

            // Only the "category" and "name" fields of the definition need to be set before this
            // call. The server fills the rest.
            connection.CallSingle(
                false,"DCObject","prepareCreate",
                new string[]{"position","definition"},
                new Type[]{typeof(MDCObjectPosition),typeof(MDCObjectCreateData)},
                new IMessage[]{position,definition},
                result
            );

            return result;
        }

        #endregion

        #region Operation "create".

        /// <summary>Create a new object.</summary>
        /// <param name="position">Position of the new object.</param>
        /// <param name="definition">Definition of the new object.</param>
        public static MCode Create(MDCObjectPosition position,MDCObjectCreateData definition,Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                false,"DCObject","create",
                new string[]{"position","definition"},
                new Type[]{typeof(MDCObjectPosition),typeof(MDCObjectCreateData)},
                new IMessage[]{position,definition},
                result
            );

            return result;
        }

        #endregion

        #region Operation "createBasedOnCut".

        /// <summary>Creates a new object derived from an existing, cut one.</summary>
        /// <param name="position">Position of the new object.</param>
        /// <param name="definition">Definition of the new object.</param>
        /// <param name="srcObject">ID of the source object.</param>
        /// <param name="cutOptions">Options specifying how to create the object.</param>
        public static MCode CreateBasedOnCut(MDCObjectPosition position,MDCObjectCreateData definition,MCode srcObject,MDCObjectCutOptions cutOptions,Connection connection)
        {
            MCode result = new MCode();

            // The four argument arrays must stay aligned: position, definition, srcObject,
            // cutOptions.
            connection.CallSingle(
                false,"DCObject","createBasedOnCut",
                new string[]{"position","definition","srcObject","cutOptions"},
                new Type[]{typeof(MDCObjectPosition),typeof(MDCObjectCreateData),typeof(MCode),typeof(MDCObjectCutOptions)},
                new IMessage[]{position,definition,srcObject,cutOptions},
                result
            );

            return result;
        }

        #endregion

        #region Operation "createBasedOnMerge".

        /// <summary>Creates a new object derived from a merge correction.</summary>
        /// <remarks>
        /// This operation works only for a "single document" doc-class (it returns an error otherwise).
        /// </remarks>
        /// <param name="position">Position of the new object.</param>
        /// <param name="definition">Definition of the new object.</param>
        /// <param name="srcObject">ID of the source object (the corrected one).</param>
        /// <param name="mergeOptions">Options specifying how to create the object and how to browse correction (ignored here).</param>
        public static MCode CreateBasedOnMerge(MDCObjectPosition position,MDCObjectCreateData definition,MCode srcObject,MDCObjectMergeOptions mergeOptions,Connection connection)
        {
            MCode result = new MCode();

            // The server rejects this operation unless the document class is a "single document"
            // class. Any error comes back through the connection call, not through the returned
            // code.
            connection.CallSingle(
                false,"DCObject","createBasedOnMerge",
                new string[]{"position","definition","srcObject","mergeOptions"},
                new Type[]{typeof(MDCObjectPosition),typeof(MDCObjectCreateData),typeof(MCode),typeof(MDCObjectMergeOptions)},
                new IMessage[]{position,definition,srcObject,mergeOptions},
                result
            );

            return result;
        }

        #endregion

        #region Operation "count".

        /// <summary>Count the objects in the user's visibility for a given category and a given criteria.</summary>
        /// <param name="criteria">Criteria or subcriteria to use for filtering.</param>
        public static MInteger Count(MDCObjectUnifiedSearchCriteria criteria,Connection connection)
        {
            MInteger result = new MInteger();

            // The criteria object is the same type used by the Search* family. A count taken with
            // the same criteria covers the same set of objects those searches would return.
            connection.CallSingle(
                false,"DCObject","count",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchId".

        /// <summary>Search the objects in the user's visibility for a given category and a given criteria, and send back identifiers.</summary>
        /// <param name="criteria">Criteria or subcriteria to use for filtering</param>
        public static MDCObjectSearchResultsId SearchId(MDCObjectUnifiedSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsId result = new MDCObjectSearchResultsId();

            // The Search, SearchId, SearchShortInfo, SearchIndexCardInfo and SearchFullInfo calls
            // differ only in operation name and result type. For the same criteria they select the
            // same objects but return different amounts of detail per object.
            connection.CallSingle(
                false,"DCObject","searchId",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchShortInfo".

        /// <summary>Search the objects in the user's visibility for a given category and a given criteria and send back a short information structure.</summary>
        /// <param name="criteria">Criteria or subcriteria to use for filtering.</param>
        public static MDCObjectSearchResultsShortInfo SearchShortInfo(MDCObjectUnifiedSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsShortInfo result = new MDCObjectSearchResultsShortInfo();

            connection.CallSingle(
                false,"DCObject","searchShortInfo",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchIndexCardInfo".

        /// <summary>Search the objects in the user's visibility for a given category and a given criteria and send back a index card information structure.</summary>
        /// <param name="criteria">Criteria or subcriteria to use for filtering.</param>
        public static MDCObjectSearchResultsIndexCardInfo SearchIndexCardInfo(MDCObjectUnifiedSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsIndexCardInfo result = new MDCObjectSearchResultsIndexCardInfo();

            connection.CallSingle(
                false,"DCObject","searchIndexCardInfo",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "search".

        /// <summary>Search the objects in the user's visibility for a given category and a given criteria and send back a general information structure.</summary>
        /// <param name="criteria">Criteria or subcriteria to use for filtering.</param>
        public static MDCObjectSearchResultsInfo Search(MDCObjectUnifiedSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsInfo result = new MDCObjectSearchResultsInfo();

            connection.CallSingle(
                false,"DCObject","search",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchFullInfo".

        /// <summary>Search the objects in the user's visibility for a given category and a given criteria and send back a complete information structure.</summary>
        /// <param name="criteria">Criteria or subcriteria to use for filtering.</param>
        public static MDCObjectSearchResultsFullInfo SearchFullInfo(MDCObjectUnifiedSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsFullInfo result = new MDCObjectSearchResultsFullInfo();

            connection.CallSingle(
                false,"DCObject","searchFullInfo",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchPathId".

        /// <summary>Search the objects in the user's visibility for a given path criteria and send back the target identifiers.</summary>
        /// <param name="criteria">Path criteria defining path to search.</param>
        public static MDCObjectSearchResultsId SearchPathId(MDCObjectPathSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsId result = new MDCObjectSearchResultsId();

            // The path searches mirror the criteria searches above but take an
            // MDCObjectPathSearchCriteria. A path criteria must not be passed to the unified
            // search operations, since the declared type travels with the value.
            connection.CallSingle(
                false,"DCObject","searchPathId",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectPathSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchPathShortInfo".

        /// <summary>Search the objects in the user's visibility for a given path criteria and send back a short information structure.</summary>
        /// <param name="criteria">Path criteria defining path to search.</param>
        public static MDCObjectSearchResultsShortInfo SearchPathShortInfo(MDCObjectPathSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsShortInfo result = new MDCObjectSearchResultsShortInfo();

            connection.CallSingle(
                false,"DCObject","searchPathShortInfo",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectPathSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchPathIndexCardInfo".

        /// <summary>Search the objects in the user's visibility for a given path criteria and send back the indexation cards.</summary>
        /// <param name="criteria">Path criteria defining path to search</param>
        public static MDCObjectSearchResultsIndexCardInfo SearchPathIndexCardInfo(MDCObjectPathSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsIndexCardInfo result = new MDCObjectSearchResultsIndexCardInfo();

            connection.CallSingle(
                false,"DCObject","searchPathIndexCardInfo",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectPathSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchPathInfo".

        /// <summary>Search the objects in the user's visibility for a given path criteria and send back a general information structure.</summary>
        /// <param name="criteria">Path criteria defining path to search</param>
        public static MDCObjectSearchResultsInfo SearchPathInfo(MDCObjectPathSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsInfo result = new MDCObjectSearchResultsInfo();

            connection.CallSingle(
                false,"DCObject","searchPathInfo",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectPathSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchPathFullInfo".

        /// <summary>Search the objects in the user's visibility for a given path criteria and send back complete information structures.</summary>
        /// <param name="criteria">Path criteria defining path to search</param>
        public static MDCObjectSearchResultsFullInfo SearchPathFullInfo(MDCObjectPathSearchCriteria criteria,Connection connection)
        {
            MDCObjectSearchResultsFullInfo result = new MDCObjectSearchResultsFullInfo();

            connection.CallSingle(
                false,"DCObject","searchPathFullInfo",
                new string[]{"criteria"},
                new Type[]{typeof(MDCObjectPathSearchCriteria)},
                new IMessage[]{criteria},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchShortInfoOfAncestors".

        /// <summary>Get the list of short infos for the objects comprised between the given start child (exclusive) and the root (inclusive).</summary>
        /// <param name="startChild">The child object to start from.</param>
        public static IList<MDCObjectShortInfo> SearchShortInfoOfAncestors(MCode startChild,Connection connection)
        {
            // The items are ordered from the start child's parent up to the root. The start child
            // itself is not included and the root is.
            IList<MDCObjectShortInfo> result = new List<MDCObjectShortInfo>();

            // List operations use CallList, which fills the supplied list instead of returning a
            // new one. If the server sends no items, the caller gets an empty list, not null.
            connection.CallList(
                false,"DCObject","searchShortInfoOfAncestors",
                new string[]{"startChild"},
                new Type[]{typeof(MCode)},
                new IMessage[]{startChild},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchShortInfoFromString".

        /// <summary>Search Document with name or content like <c>text</c>.</summary>
        public static IList<MDCObjectShortInfo> SearchShortInfoFromString(MString text,Connection connection)
        {
            IList<MDCObjectShortInfo> result = new List<MDCObjectShortInfo>();

            connection.CallList(
                false,"DCObject","searchShortInfoFromString",
                new string[]{"text"},
                new Type[]{typeof(MString)},
                new IMessage[]{text},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchFullInfoFromString".

        /// <summary>Search Document with name or content like <c>text</c>.</summary>
        public static IList<MDCObjectFullInfo> SearchFullInfoFromString(MString text,Connection connection)
        {
            IList<MDCObjectFullInfo> result = new List<MDCObjectFullInfo>();

            connection.CallList(
                false,"DCObject","searchFullInfoFromString",
                new string[]{"text"},
                new Type[]{typeof(MString)},
                new IMessage[]{text},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchPossibleGroupValues".

        /// <summary>Search the objects in the user's visibility for a given criteria, and compute all the possible values of a given field to used in a group-by element.</summary>
        /// <remarks>
        /// Only criteria criteria matter here (not group by or other place choices)
        /// </remarks>
        /// <param name="criteria">Criteria or subcriteria to use for filtering</param>
        /// <param name="field">Field to compute group values on</param>
        public static IList<MString> SearchPossibleGroupValues(MDCObjectUnifiedSearchCriteria criteria,MCode field,Connection connection)
        {
            IList<MString> result = new List<MString>();

            // Only the filtering part of the criteria is used here. Group-by or placement settings
            // in it are ignored by the server.
            connection.CallList(
                false,"DCObject","searchPossibleGroupValues",
                new string[]{"criteria","field"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria),typeof(MCode)},
                new IMessage[]{criteria,field},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchGroupTree".

        /// <summary>Search the objects in the user's visibility for a given criteria, and compute the group by results suitable for a tree view. Objects are grouped by the given field elements, and each groups is returned in a separated tree node</summary>
        /// <remarks>
        /// Only criteria criteria matter here (not group by or other place choices)
        /// </remarks>
        /// <param name="criteria">Criteria or subcriteria to use for filtering</param>
        /// <param name="fields">The fields to group on</param>
        public static IList<MGroupTreeNode> SearchGroupTree(MDCObjectUnifiedSearchCriteria criteria,MCodeList fields,Connection connection)
        {
            IList<MGroupTreeNode> result = new List<MGroupTreeNode>();

            // fields is a list of codes. Each level of the returned tree is grouped by the next
            // field in that list.
            connection.CallList(
                false,"DCObject","searchGroupTree",
                new string[]{"criteria","fields"},
                new Type[]{typeof(MDCObjectUnifiedSearchCriteria),typeof(MCodeList)},
                new IMessage[]{criteria,fields},
                result
            );

            return result;
        }

        #endregion

        #region Operation "searchIdOfReplacements".

        /// <summary>Performs a search on id of the latest replacements (histories) version of the specified object. This is supporting history stack replacements (like monthly compaction).</summary>
        /// <param name="replacedObject">The original object, whose id is known. The result will always contain this id as its last element.</param>
        public static IList<MCode> SearchIdOfReplacements(MCode replacedObject,Connection connection)
        {
            IList<MCode> result = new List<MCode>();

            // The last element of the returned list is always the replacedObject id itself, so a
            // list with one element means no replacements were found.
            connection.CallList(
                false,"DCObject","searchIdOfReplacements",
                new string[]{"replacedObject"},
                new Type[]{typeof(MCode)},
                new IMessage[]{replacedObject},
                result
            );

            return result;
        }

        #endregion

        #region Operation "load".

        /// <summary>Load the object.</summary>
        /// <param name="code">Identity of the object to load.</param>
        public static MDCObjectInfo Load(MCode code,Connection connection)
        {
            MDCObjectInfo result = new MDCObjectInfo();

            connection.CallSingle(
                false,"DCObject","load",
                new string[]{"code"},
                new Type[]{typeof(MCode)},
                new IMessage[]{code},
                result
            );

            return result;
        }

        #endregion

        #region Operation "loadShortInfo".

        /// <summary>Load the object and return it in a short information structure.</summary>
        /// <param name="code">Identity of the object to load.</param>
        public static MDCObjectShortInfo LoadShortInfo(MCode code,Connection connection)
        {
            MDCObjectShortInfo result = new MDCObjectShortInfo();

            connection.CallSingle(
                false,"DCObject","loadShortInfo",
                new string[]{"code"},
                new Type[]{typeof(MCode)},
                new IMessage[]{code},
                result
            );

            return result;
        }

        #endregion

        #region Operation "loadIndexCardInfo".

        /// <summary>Load the object and return it in a index card information structure.</summary>
        /// <param name="code">Identity of the object to load.</param>
        public static MDCObjectIndexCardInfo LoadIndexCardInfo(MCode code,Connection connection)
        {
            MDCObjectIndexCardInfo result = new MDCObjectIndexCardInfo();

            connection.CallSingle(
                false,"DCObject","loadIndexCardInfo",
                new string[]{"code"},
                new Type[]{typeof(MCode)},
                new IMessage[]{code},
                result
            );

            return result;
        }

        #endregion

        #region Operation "loadFullInfo".

        /// <summary>Load the object and return it in a complete information structure.</summary>
        /// <param name="code">Identity of the object to load.</param>
        public static MDCObjectFullInfo LoadFullInfo(MCode code,Connection connection)
        {
            MDCObjectFullInfo result = new MDCObjectFullInfo();

            connection.CallSingle(
                false,"DCObject","loadFullInfo",
                new string[]{"code"},
                new Type[]{typeof(MCode)},
                new IMessage[]{code},
                result
            );

            return result;
        }

        #endregion

        #region Operation "resolvePath".

        /// <summary>Resolve the path into objects identifiers.</summary>
        /// <param name="path">Path to resolve.</param>
        public static IList<MCode> ResolvePath(MDCObjectPath path,Connection connection)
        {
            IList<MCode> result = new List<MCode>();

            // Resolving does not create anything. CreatePath is the call that creates the missing
            // objects along a path.
            connection.CallList(
                false,"DCObject","resolvePath",
                new string[]{"path"},
                new Type[]{typeof(MDCObjectPath)},
                new IMessage[]{path},
                result
            );

            return result;
        }

        #endregion

        #region Operation "createPath".

        /// <summary>Create objects along the path and return the list of created objects identifiers.</summary>
        /// <remarks>
        /// Objects are created "not existing" only. Only path defining missing object have effect. The
        /// other paths (objects already created) don't have any effect on the server database.
        /// Note that all the created paths objects are user privileged:
        /// if category misses me (the user) : add it
        /// if replace misses me : add to orphean
        /// if position won't release me : add to orphean
        /// </remarks>
        /// <param name="path">Path or paths to create. See importation for more detail.</param>
        public static IList<MCode> CreatePath(MDCObjectPathCreateData path,Connection connection)
        {
            IList<MCode> result = new List<MCode>();

            // Only the missing objects along the path are created. Parts of the path that already
            // exist are left unchanged on the server, so calling this again with the same path has
            // no further effect on existing objects.
            connection.CallList(
                false,"DCObject","createPath",
                new string[]{"path"},
                new Type[]{typeof(MDCObjectPathCreateData)},
                new IMessage[]{path},
                result
            );

            return result;
        }

        #endregion

        #region Operation "updateIndexModelBasedOnContext".

        /// <summary>Return index model filled as if newly created only based on document or folder creation context.</summary>
        /// <remarks>
        /// Use it for documents or folders auto-fields computation.
        /// This function hides implementation details, don't mention it in SDK.
        /// </remarks>
        /// <param name="indexCard">Index card to fill.</param>
        /// <param name="context">Creation context to use.</param>
        public static MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo indexCard,MDCObjectCreateData context,Connection connection)
        {
            MIndexModelInfo result = new MIndexModelInfo();

            // The returned index model is a new instance filled by the server. The indexCard
            // argument is sent as input and is not updated in place.
            connection.CallSingle(
                false,"DCObject","updateIndexModelBasedOnContext",
                new string[]{"indexCard","context"},
                new Type[]{typeof(MIndexModelInfo),typeof(MDCObjectCreateData)},
                new IMessage[]{indexCard,context},
                result
            );

            return result;
        }

        #endregion

        #region Operation "askLTARestore".

        /// <summary>Ask the server to initiate a restoration transfer from an archive attached to an object.</summary>
        /// <param name="ltaId">The identification of the archive to use for the transfer.</param>
        /// <param name="transferId">The full identification of the transfer (used as the object initialization key).</param>
        public static void AskLTARestore(MLTAID ltaId,MLTATransferID transferId,Connection connection)
        {
            // This call passes true as its first flag even though it sends no "objid" value.
            // Everywhere else in this class, true appears only together with an object code sent
            // as "objid".
            connection.CallNone(
                true,"DCObject","askLTARestore",
                new string[]{"ltaId","transferId"},
                new Type[]{typeof(MLTAID),typeof(MLTATransferID)},
                new IMessage[]{ltaId,transferId}
            );
        }

        #endregion

        #region Operation "evaluateExpression".

        /// <summary>Evaluate an expression. It is server's task to know what are the operating objects (or events) in this context.</summary>
        /// <param name="expression">Expression to evaluate.</param>
        /// <param name="fieldInfo">Field information.</param>
        public static MString EvaluateExpression(MString expression,MIndexModelFieldInfo fieldInfo,Connection connection)
        {
            MString result = new MString();

            // The server decides which objects or events the expression operates on, so the same
            // expression can give different results in different contexts.
            connection.CallSingle(
                false,"DCObject","evaluateExpression",
                new string[]{"expression","fieldInfo"},
                new Type[]{typeof(MString),typeof(MIndexModelFieldInfo)},
                new IMessage[]{expression,fieldInfo},
                result
            );

            return result;
        }

        #endregion

        #region Operation "callViewerScript".

        /// <summary>Call the viewer script and return custom results.</summary>
        /// <param name="objectInfo">The information about the opened object.</param>
        public static MViewerScriptResult CallViewerScript(MDCObjectInfo objectInfo,Connection connection)
        {
            MViewerScriptResult result = new MViewerScriptResult();

            connection.CallSingle(
                false,"DCObject","callViewerScript",
                new string[]{"objectInfo"},
                new Type[]{typeof(MDCObjectInfo)},
                new IMessage[]{objectInfo},
                result
            );

            return result;
        }

        #endregion

        #region Operation "reserve".

        /// <summary>Add one reservation mark to the object.</summary>
        public static void Reserve(MCode tmpthisinstance,Connection connection)
        {
            // Every method taking tmpthisinstance sends it under the wire name "objid", not under
            // the C# parameter name. The server matches on the string, so renaming the C#
            // parameter is harmless, but changing "objid" is not. These calls pass true as the
            // first flag, while the calls that target no specific object pass false.
            connection.CallNone(
                true,"DCObject","reserve",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "unreserve".

        /// <summary>Remove one reservation mark to the object.</summary>
        public static void Unreserve(MCode tmpthisinstance,Connection connection)
        {
            // Each Reserve call adds one mark and each Unreserve call removes one, so the calls
            // are meant to be balanced in pairs.
            connection.CallNone(
                true,"DCObject","unreserve",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "copy".

        /// <summary>Creates a duplicate of the source collection (add "Copy of" in the front of it's name) on the same level as it. Indexation card, right scheme is also cloned.</summary>
        public static MCode Copy(MCode tmpthisinstance,MDCObjectPosition position,Connection connection)
        {
            MCode result = new MCode();

            // The copy is placed at the given position and its name is prefixed by the server. The
            // returned code identifies the new object, not the source.
            connection.CallSingle(
                true,"DCObject","copy",
                new string[]{"objid","position"},
                new Type[]{typeof(MCode),typeof(MDCObjectPosition)},
                new IMessage[]{tmpthisinstance,position},
                result
            );

            return result;
        }

        #endregion

        #region Operation "move".

        /// <summary>Move the object to reposition it in the parent indexation scheme.</summary>
        public static void Move(MCode tmpthisinstance,MDCObjectPosition position,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","move",
                new string[]{"objid","position"},
                new Type[]{typeof(MCode),typeof(MDCObjectPosition)},
                new IMessage[]{tmpthisinstance,position}
            );
        }

        #endregion

        #region Operation "logicalDelete".

        /// <summary>Logically deletes the object (means moves it into the "delete people rubbish" smart rubbish).</summary>
        public static void LogicalDelete(MCode tmpthisinstance,Connection connection)
        {
            // A logical delete can be reversed with LogicalUndelete. Delete and PrivilegeDelete
            // are separate operations.
            connection.CallNone(
                true,"DCObject","logicalDelete",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "logicalUndelete".

        /// <summary>Logically undeletes an object (means removes it from the "delete people rubbish" smart rubbish).</summary>
        public static void LogicalUndelete(MCode tmpthisinstance,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","logicalUndelete",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "delete".

        /// <summary>Delete the object.</summary>
        public static void Delete(MCode tmpthisinstance,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","delete",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "privilegeDelete".

        /// <summary>Delete the object using a specific privilege.</summary>
        public static void PrivilegeDelete(MCode tmpthisinstance,MDCObjectPrivilegeDeleteData reason,Connection connection)
        {
            // The reason data travels with the request. Use this call instead of Delete when a
            // specific privilege is needed for the deletion.
            connection.CallNone(
                true,"DCObject","privilegeDelete",
                new string[]{"objid","reason"},
                new Type[]{typeof(MCode),typeof(MDCObjectPrivilegeDeleteData)},
                new IMessage[]{tmpthisinstance,reason}
            );
        }

        #endregion

        #region Operation "applyEvent".

        /// <summary>Apply an action. This changes the FSM status of the object.</summary>
        public static void ApplyEvent(MCode tmpthisinstance,MFSMEventInstance eventInstance,Connection connection)
        {
            // The event must be one of the codes returned by ListAvailableEvents for this object
            // in its current state. Applying it changes the object's FSM status.
            connection.CallNone(
                true,"DCObject","applyEvent",
                new string[]{"objid","eventInstance"},
                new Type[]{typeof(MCode),typeof(MFSMEventInstance)},
                new IMessage[]{tmpthisinstance,eventInstance}
            );
        }

        #endregion

        #region Operation "listAvailableEvents".

        /// <summary>List the responses available for this object.</summary>
        public static IList<MCode> ListAvailableEvents(MCode tmpthisinstance,Connection connection)
        {
            IList<MCode> result = new List<MCode>();

            connection.CallList(
                true,"DCObject","listAvailableEvents",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance},
                result
            );

            return result;
        }

        #endregion

        #region Operation "reorderChildren".

        /// <summary>Reorder children according to the sequence they are return in the ids argument. Ids argument can be either filtered (ordered subset of children's ids) or exhaustive (contains all the children's ids, with any ordering).</summary>
        public static void ReorderChildren(MCode tmpthisinstance,MCodeList ids,Connection connection)
        {
            // ids may be an ordered subset of the children or a full list of them in any order.
            // The server handles both forms.
            connection.CallNone(
                true,"DCObject","reorderChildren",
                new string[]{"objid","ids"},
                new Type[]{typeof(MCode),typeof(MCodeList)},
                new IMessage[]{tmpthisinstance,ids}
            );
        }

        #endregion

        #region Operation "update".

        /// <summary>Update the object using it's update data.</summary>
        public static void Update(MCode tmpthisinstance,MDCObjectUpdateData data,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","update",
                new string[]{"objid","data"},
                new Type[]{typeof(MCode),typeof(MDCObjectUpdateData)},
                new IMessage[]{tmpthisinstance,data}
            );
        }

        #endregion

        #region Operation "transform".

        /// <summary>Transform the original object (folder or documents only) into a specific object type, thanks to position and transformation definition.</summary>
        public static void Transform(MCode tmpthisinstance,MDCObjectPosition position,MDCObjectTransformationData definition,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","transform",
                new string[]{"objid","position","definition"},
                new Type[]{typeof(MCode),typeof(MDCObjectPosition),typeof(MDCObjectTransformationData)},
                new IMessage[]{tmpthisinstance,position,definition}
            );
        }

        #endregion

        #region Operation "updateBaseProperties".

        /// <summary>Update the object base properties : name, dates, custom url, external id, etc (see MDCObjectBaseProperties).</summary>
        public static void UpdateBaseProperties(MCode tmpthisinstance,MDCObjectBaseProperties props,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","updateBaseProperties",
                new string[]{"objid","props"},
                new Type[]{typeof(MCode),typeof(MDCObjectBaseProperties)},
                new IMessage[]{tmpthisinstance,props}
            );
        }

        #endregion

        #region Operation "updateRetention".

        /// <summary>Update the object's retention.</summary>
        public static void UpdateRetention(MCode tmpthisinstance,MDCObjectRetentionDataUpdate retentionData,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","updateRetention",
                new string[]{"objid","retentionData"},
                new Type[]{typeof(MCode),typeof(MDCObjectRetentionDataUpdate)},
                new IMessage[]{tmpthisinstance,retentionData}
            );
        }

        #endregion

        #region Operation "updateIndexCard".

        /// <summary>Update the object index datas, both on database and object repository.</summary>
        public static void UpdateIndexCard(MCode tmpthisinstance,MIndexCard card,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","updateIndexCard",
                new string[]{"objid","card"},
                new Type[]{typeof(MCode),typeof(MIndexCard)},
                new IMessage[]{tmpthisinstance,card}
            );
        }

        #endregion

        #region Operation "updateIndexCardPart".

        /// <summary>Update part of the object index datas, both on database and object repository.</summary>
        public static void UpdateIndexCardPart(MCode tmpthisinstance,MIndexCard card,Connection connection)
        {
            // This call differs from UpdateIndexCard only in the operation name: it updates part
            // of the index data instead of the whole card.
            connection.CallNone(
                true,"DCObject","updateIndexCardPart",
                new string[]{"objid","card"},
                new Type[]{typeof(MCode),typeof(MIndexCard)},
                new IMessage[]{tmpthisinstance,card}
            );
        }

        #endregion

        #region Operation "updateSecurity".

        /// <summary>Update the object's security.</summary>
        public static void UpdateSecurity(MCode tmpthisinstance,MDCObjectSecurityDataUpdate securityUpdate,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","updateSecurity",
                new string[]{"objid","securityUpdate"},
                new Type[]{typeof(MCode),typeof(MDCObjectSecurityDataUpdate)},
                new IMessage[]{tmpthisinstance,securityUpdate}
            );
        }

        #endregion

        #region Operation "addTextualNote".

        /// <summary>Add a note to the object.</summary>
        public static MCode AddTextualNote(MCode tmpthisinstance,MDCObjectTextualNoteCreateData data,Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                true,"DCObject","addTextualNote",
                new string[]{"objid","data"},
                new Type[]{typeof(MCode),typeof(MDCObjectTextualNoteCreateData)},
                new IMessage[]{tmpthisinstance,data},
                result
            );

            return result;
        }

        #endregion

        #region Operation "addGraphicalNote".

        /// <summary>Add a graphical note.</summary>
        public static MCode AddGraphicalNote(MCode tmpthisinstance,MDCObjectGraphicalNoteCreateData data,Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                true,"DCObject","addGraphicalNote",
                new string[]{"objid","data"},
                new Type[]{typeof(MCode),typeof(MDCObjectGraphicalNoteCreateData)},
                new IMessage[]{tmpthisinstance,data},
                result
            );

            return result;
        }

        #endregion

        #region Operation "updateGraphicalNote".

        /// <summary>Update a graphical note.</summary>
        public static void UpdateGraphicalNote(MCode tmpthisinstance,MDCObjectGraphicalNoteUpdateData data,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","updateGraphicalNote",
                new string[]{"objid","data"},
                new Type[]{typeof(MCode),typeof(MDCObjectGraphicalNoteUpdateData)},
                new IMessage[]{tmpthisinstance,data}
            );
        }

        #endregion

        #region Operation "downloadGraphicalNote".

        /// <summary>Download a Graphical note.</summary>
        public static MDCObjectNoteFullInfo DownloadGraphicalNote(MCode tmpthisinstance,MCode id,Connection connection)
        {
            MDCObjectNoteFullInfo result = new MDCObjectNoteFullInfo();

            connection.CallSingle(
                true,"DCObject","downloadGraphicalNote",
                new string[]{"objid","id"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,id},
                result
            );

            return result;
        }

        #endregion

        #region Operation "deleteNote".

        /// <summary>Remove a note attached to the object.</summary>
        public static void DeleteNote(MCode tmpthisinstance,MCode id,Connection connection)
        {
            // id is the note code returned by AddTextualNote or AddGraphicalNote.
            connection.CallNone(
                true,"DCObject","deleteNote",
                new string[]{"objid","id"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,id}
            );
        }

        #endregion

        #region Operation "getFullLinkInfos".

        /// <summary>Return information about the rich links available for the object. Only the target and links categories are used.</summary>
        public static IList<MDCObjectFullLinkInfo> GetFullLinkInfos(MCode tmpthisinstance,Connection connection)
        {
            IList<MDCObjectFullLinkInfo> result = new List<MDCObjectFullLinkInfo>();

            connection.CallList(
                true,"DCObject","getFullLinkInfos",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance},
                result
            );

            return result;
        }

        #endregion

        #region Operation "addLink".

        /// <summary>Add a new rich link to another objet.</summary>
        public static void AddLink(MCode tmpthisinstance,MCode target,MCode category,Connection connection)
        {
            // A link is identified by the pair of target and category. DeleteLink needs both of
            // them to match.
            connection.CallNone(
                true,"DCObject","addLink",
                new string[]{"objid","target","category"},
                new Type[]{typeof(MCode),typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,target,category}
            );
        }

        #endregion

        #region Operation "deleteLink".

        /// <summary>Remove a rich link. Does nothing if the link does not exists on the target.</summary>
        public static void DeleteLink(MCode tmpthisinstance,MCode target,MCode category,Connection connection)
        {
            // Removing a link that does not exist does nothing, so this call can be repeated
            // without harm.
            connection.CallNone(
                true,"DCObject","deleteLink",
                new string[]{"objid","target","category"},
                new Type[]{typeof(MCode),typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,target,category}
            );
        }

        #endregion

        #region Operation "markAsRead".

        /// <summary>Mark the object as "read" by the url user.</summary>
        public static void MarkAsRead(MCode tmpthisinstance,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","markAsRead",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "askFullTextReindexing".

        /// <summary>Ask for a restart of the full text indexing operation.</summary>
        public static void AskFullTextReindexing(MCode tmpthisinstance,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","askFullTextReindexing",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "askRenditionRecomputation".

        /// <summary>Ask for a restart of the rendition computation operation.</summary>
        public static void AskRenditionRecomputation(MCode tmpthisinstance,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","askRenditionRecomputation",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "addVersion".

        /// <summary>Add a version to the object.</summary>
        public static MCode AddVersion(MCode tmpthisinstance,MDCObjectVersionCreateData data,Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                true,"DCObject","addVersion",
                new string[]{"objid","data"},
                new Type[]{typeof(MCode),typeof(MDCObjectVersionCreateData)},
                new IMessage[]{tmpthisinstance,data},
                result
            );

            return result;
        }

        #endregion

        #region Operation "replaceVersion".

        /// <summary>Replace one version by another.</summary>
        public static MCode ReplaceVersion(MCode tmpthisinstance,MDCObjectVersionReplaceData data,Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                true,"DCObject","replaceVersion",
                new string[]{"objid","data"},
                new Type[]{typeof(MCode),typeof(MDCObjectVersionReplaceData)},
                new IMessage[]{tmpthisinstance,data},
                result
            );

            return result;
        }

        #endregion

        #region Operation "deleteVersion".

        /// <summary>Delete a specific version of the object.</summary>
        public static void DeleteVersion(MCode tmpthisinstance,MCode version,Connection connection)
        {
            // version is a code returned by AddVersion or ReplaceVersion.
            connection.CallNone(
                true,"DCObject","deleteVersion",
                new string[]{"objid","version"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,version}
            );
        }

        #endregion

        #region Operation "downloadVersion".

        /// <summary>Downloads a version of the object.</summary>
        public static MDCObjectFullVersionInfo DownloadVersion(MCode tmpthisinstance,MCode version,Connection connection)
        {
            MDCObjectFullVersionInfo result = new MDCObjectFullVersionInfo();

            connection.CallSingle(
                true,"DCObject","downloadVersion",
                new string[]{"objid","version"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,version},
                result
            );

            return result;
        }

        #endregion

        #region Operation "setRendition".

        /// <summary>Set a version as rendition.</summary>
        public static MCode SetRendition(MCode tmpthisinstance,MDCObjectRenditionCreateData data,Connection connection)
        {
            MCode result = new MCode();

            connection.CallSingle(
                true,"DCObject","setRendition",
                new string[]{"objid","data"},
                new Type[]{typeof(MCode),typeof(MDCObjectRenditionCreateData)},
                new IMessage[]{tmpthisinstance,data},
                result
            );

            return result;
        }

        #endregion

        #region Operation "deleteRendition".

        /// <summary>Remove a version from rendition.</summary>
        public static void DeleteRendition(MCode tmpthisinstance,MCode rendition,Connection connection)
        {
            // rendition is the code returned by SetRendition.
            connection.CallNone(
                true,"DCObject","deleteRendition",
                new string[]{"objid","rendition"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,rendition}
            );
        }

        #endregion

        #region Operation "downloadRendition".

        /// <summary>Downloads the rendition from a version.</summary>
        public static MDCObjectFullRenditionInfo DownloadRendition(MCode tmpthisinstance,MCode rendition,Connection connection)
        {
            MDCObjectFullRenditionInfo result = new MDCObjectFullRenditionInfo();

            connection.CallSingle(
                true,"DCObject","downloadRendition",
                new string[]{"objid","rendition"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,rendition},
                result
            );

            return result;
        }

        #endregion

        #region Operation "subscribe".

        /// <summary>Add a subscriber to the object.</summary>
        public static void Subscribe(MCode tmpthisinstance,MCode user,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","subscribe",
                new string[]{"objid","user"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,user}
            );
        }

        #endregion

        #region Operation "unsubscribe".

        /// <summary>Remove a subscriber to the object.</summary>
        public static void Unsubscribe(MCode tmpthisinstance,MCode user,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","unsubscribe",
                new string[]{"objid","user"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,user}
            );
        }

        #endregion

        #region Operation "isSubscriber".

        /// <summary>Verify if the given user is subscriber on the object.</summary>
        public static MBool IsSubscriber(MCode tmpthisinstance,MCode user,Connection connection)
        {
            MBool result = new MBool();

            // The server answers through the MBool filled in here.
            connection.CallSingle(
                true,"DCObject","isSubscriber",
                new string[]{"objid","user"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,user},
                result
            );

            return result;
        }

        #endregion

        #region Operation "askLTATransfer".

        /// <summary>Ask the server to locate the target object's LTA (against its id) and ask for a new Transfer of it's content. It is a no-return operation.</summary>
        public static void AskLTATransfer(MCode tmpthisinstance,Connection connection)
        {
            // Nothing comes back from this request. Its outcome is only visible on the server
            // side.
            connection.CallNone(
                true,"DCObject","askLTATransfer",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "askLTACheck".

        /// <summary>Ask an integrity check on the LTAs related to the object. LTA Integrity check writes a log message in case of error.</summary>
        public static void AskLTACheck(MCode tmpthisinstance,Connection connection)
        {
            connection.CallNone(
                true,"DCObject","askLTACheck",
                new string[]{"objid"},
                new Type[]{typeof(MCode)},
                new IMessage[]{tmpthisinstance}
            );
        }

        #endregion

        #region Operation "replace".

        /// <summary>Replace all references linked to the old object.</summary>
        public static void Replace(MCode tmpthisinstance,MCode replacement,Connection connection)
        {
            // References to this object are redirected to the replacement. Objects redirected this
            // way can later be found through SearchIdOfReplacements.
            connection.CallNone(
                true,"DCObject","replace",
                new string[]{"objid","replacement"},
                new Type[]{typeof(MCode),typeof(MCode)},
                new IMessage[]{tmpthisinstance,replacement}
            );
        }

        #endregion
    }
}
