/*
 * Holds shared constants that name reserved items: object types, link categories, built-in users
 * and groups, field type codes, object, task and object-type field codes, and the keys and values
 * of search and left panel states. Most values are MCode instances, while the field types and
 * panel states are plain strings. Several arrays gather a group so callers can test membership or
 * loop over it. Every member is static, so all code reads the same instances. The MCode fields,
 * the panel strings and the page size are not readonly and can be reassigned at run time.
 */
using System;
using TorroVan.Messages;

namespace TorroVan.Tools
{
    public class ReservedObjects
    {
        /// <summary>
        /// The constructor is private, so no instance can be made from outside, and members are
        /// reached through the class name.
        /// </summary>
        private ReservedObjects()
        {
        }

        /// <summary>
        /// These fields are public and not readonly. An assignment anywhere replaces the instance
        /// for every later reader, but an array built from them below keeps the instance it saw
        /// when the class was initialized.
        /// </summary>
        public static MCode RESERVED_OBJECT_TYPE_TREEVIEW_ROOT = new MCode("TR");
        public static MCode RESERVED_OBJECT_TYPE_HOME_DIRECTORY_ROOT = new MCode("HDR");
        public static MCode RESERVED_OBJECT_TYPE_HOME_DIRECTORY = new MCode("HD");
        public static MCode RESERVED_OBJECT_TYPE_FAVORITE_ROOT_FOLDER = new MCode("FRF");
        public static MCode RESERVED_OBJECT_TYPE_FAVORITE_FOLDER = new MCode("FF");
        public static MCode RESERVED_OBJECT_TYPE_FAVORITE = new MCode("FAVORITE");
        public static MCode RESERVED_OBJECT_TYPE_PREDEFINED_QUERIES_ROOT = new MCode("PQR");

        public static MCode RESERVED_LINK_CATEGORY_HIERACHICAL = new MCode("DCHierarchical");
        public static MCode RESERVED_LINK_CATEGORY_HIERARCHICAL_SHORTCUT = new MCode("DCHierarchicalShortcut");

        public static MCode RESERVED_USER_GROUP_ADMINISTRATOR = new MCode("ADMIN");
        public static MCode RESERVED_USER_SYSTEM_ADMINISTRATOR = new MCode("sa");
        public static MCode RESERVED_USER_DATABASES_SYSTEM_ADMINISTRATOR = new MCode("dbsa");

        public static MCode RESERVED_ACCESS_CONTROL_LIST_NONE = new MCode("NONE");

        /// <summary>
        /// Field type codes are readonly strings, unlike the MCode fields above, so they cannot be
        /// reassigned after class initialization; their text is what the membership array below
        /// holds.
        /// </summary>
        public static readonly String RESERVED_FIELD_TYPE_CHAR = "CHAR";
        public static readonly String RESERVED_FIELD_TYPE_I18N_VARCHAR = "NCHAR";
        public static readonly String RESERVED_FIELD_TYPE_VARCHAR = "VCHAR";
        public static readonly String RESERVED_FIELD_TYPE_TEXT = "TEXT";
        public static readonly String RESERVED_FIELD_TYPE_SMALL_INTEGER = "SINT";
        public static readonly String RESERVED_FIELD_TYPE_LARGE_INTEGER = "LINT";
        public static readonly String RESERVED_FIELD_TYPE_DOUBLE = "DOUBLE";
        public static readonly String RESERVED_FIELD_TYPE_BOOLEAN = "BOOL";
        public static readonly String RESERVED_FIELD_TYPE_DATETIME = "DATETIME";
        public static readonly String RESERVED_FIELD_TYPE_DATE = "DATE";
        public static readonly String RESERVED_FIELD_TYPE_TIME = "TIME";
        public static readonly String RESERVED_FIELD_TYPE_AUTHORITY_LIST = "AUTH";
        public static readonly String RESERVED_FIELD_TYPE_USER = "USER";
        public static readonly String RESERVED_FIELD_TYPE_USER_GROUP = "UGRP";
        public static readonly String RESERVED_FIELD_TYPE_THESAURUS = "THES";
        public static readonly String RESERVED_FIELD_TYPE_HYPERLINK = "URL";
        public static readonly String RESERVED_FIELD_TYPE_EMAIL = "MAIL";
        public static readonly String RESERVED_FIELD_TYPE_OBJECT_TYPE = "OTY";
        public static readonly String RESERVED_FIELD_TYPE_EXTERNAL_TABLE_LIST = "EXT";
        public static readonly String RESERVED_FIELD_TYPE_BIGDECIMAL = "BIGDECIMAL";
        public static readonly String RESERVED_FIELD_TYPE_OBJECT_REFERENCE = "OREF";
        /// <summary>
        /// Static initializers run in text order, so every field type must stay declared above the
        /// array that follows; a field moved below it would be null inside the array.
        /// </summary>
        public static readonly String RESERVED_FIELD_TYPE_PASSWORD = "PSWD";

        /// <summary>
        /// This list holds every field type declared above, each once, for membership tests.
        /// </summary>
        public static readonly String[] RESERVED_FIELD_TYPEALL_TYPE = {
            RESERVED_FIELD_TYPE_CHAR , RESERVED_FIELD_TYPE_I18N_VARCHAR , RESERVED_FIELD_TYPE_TEXT , RESERVED_FIELD_TYPE_VARCHAR , RESERVED_FIELD_TYPE_SMALL_INTEGER , RESERVED_FIELD_TYPE_LARGE_INTEGER , RESERVED_FIELD_TYPE_DOUBLE , RESERVED_FIELD_TYPE_BOOLEAN , RESERVED_FIELD_TYPE_DATETIME , RESERVED_FIELD_TYPE_DATE , RESERVED_FIELD_TYPE_TIME , RESERVED_FIELD_TYPE_AUTHORITY_LIST , RESERVED_FIELD_TYPE_USER , RESERVED_FIELD_TYPE_USER_GROUP , RESERVED_FIELD_TYPE_THESAURUS , RESERVED_FIELD_TYPE_HYPERLINK , RESERVED_FIELD_TYPE_EMAIL , RESERVED_FIELD_TYPE_OBJECT_TYPE , RESERVED_FIELD_TYPE_EXTERNAL_TABLE_LIST , RESERVED_FIELD_TYPE_BIGDECIMAL , RESERVED_FIELD_TYPE_OBJECT_REFERENCE , RESERVED_FIELD_TYPE_PASSWORD
        };

        public static MCode RESERVED_INDEX_MODEL_OBJECT = new MCode("OBJECT");
        public static MCode RESERVED_INDEX_MODEL_OBJECT_TYPE = new MCode("OBJECT_TYPE");
        /// <summary>
        /// Object field codes wrap their text in double underscores; code compares against them by
        /// the exact strings shown.
        /// </summary>
        public static MCode RESERVED_OBJECT_FIELD_ID = new MCode("__ID__");
        public static MCode RESERVED_OBJECT_FIELD_STATE = new MCode("__STATE__");
        public static MCode RESERVED_OBJECT_FIELD_TYPE = new MCode("__TYPE__");
        public static MCode RESERVED_OBJECT_FIELD_DECORATION = new MCode("__DECORATION__");
        public static MCode RESERVED_OBJECT_FIELD_DESCRIPTION = new MCode("__DESCRIPTION__");
        public static MCode RESERVED_OBJECT_FIELD_CREATION_DATE = new MCode("__CREATION_DATE__");
        public static MCode RESERVED_OBJECT_FIELD_CREATION_USER = new MCode("__CREATION_USER__");
        public static MCode RESERVED_OBJECT_FIELD_LAST_UPDATE_DATE = new MCode("__LAST_UPDATE_DATE__");
        public static MCode RESERVED_OBJECT_FIELD_LAST_UPDATE_USER = new MCode("__LAST_UPDATE_USER__");
        public static MCode RESERVED_OBJECT_FIELD_RESERVATION_DATE = new MCode("__RESERVATION_DATE__");
        public static MCode RESERVED_OBJECT_FIELD_RESERVATION_USER = new MCode("__RESERVATION_USER__");
        public static MCode RESERVED_OBJECT_FIELD_DELETION_DATE = new MCode("__DELETION_DATE__");
        public static MCode RESERVED_OBJECT_FIELD_DELETION_USER = new MCode("__DELETION_USER__");
        public static MCode RESERVED_OBJECT_FIELD_UNREAD = new MCode("__UNREAD__");
        /// <summary>
        /// SavedQueryTools.InitializeSorting uses this code as the ascending sort field for types
        /// whose children are custom ordered.
        /// </summary>
        public static MCode RESERVED_OBJECT_FIELD_ORDER_IN_PARENT = new MCode("__ORDER_IN_PARENT__");
        public static MCode RESERVED_OBJECT_FIELD_FULLTEXT_RANKING = new MCode("__FT_RANKING__");
        public static MCode RESERVED_OBJECT_FIELD_FULLTEXT_HTML_SNIPPET = new MCode("__FT_HTML__");
        public static MCode RESERVED_OBJECT_FIELD_ANCESTORS = new MCode("__ANCESTORS__");
        public static MCode RESERVED_OBJECT_FIELD_INDEXATION_MODEL = new MCode("__INDEXATION_MODEL__");

        public static MCode RESERVED_TASK_FIELD_ID = new MCode("__TF_ID__");
        public static MCode RESERVED_TASK_FIELD_STATE = new MCode("__TF_STATE__");
        public static MCode RESERVED_TASK_FIELD_CREATION_DATE = new MCode("__TF_CREATION_DATE__");
        public static MCode RESERVED_TASK_FIELD_CREATION_USER = new MCode("___TF_CREATION_USER__");
        public static MCode RESERVED_TASK_FIELD_OPERATOR = new MCode("__TF_OPERATOR__");
        public static MCode RESERVED_TASK_FIELD_PRIORITY = new MCode("__TF_PRIORITY__");
        public static MCode RESERVED_TASK_FIELD_WORKBASKET = new MCode("__TF_WORKBASKET__");
        public static MCode RESERVED_TASK_FIELD_OPPORTUN_DATE = new MCode("__TF_OPPORTUN_DATE__");
        public static MCode RESERVED_TASK_FIELD_PROGRESSION = new MCode("__TF_PROGRESSION__");
        public static MCode RESERVED_TASK_FIELD_LIMIT1_DATE = new MCode("__TF_LIMIT1_DATE__");
        public static MCode RESERVED_TASK_FIELD_LIMIT2_DATE = new MCode("__TF_LIMIT2_DATE__");
        public static MCode RESERVED_TASK_FIELD_BEGIN_DATE = new MCode("__TF_BEGIN_DATE__");
        public static MCode RESERVED_TASK_FIELD_END_DATE = new MCode("__TF_END_DATE__");

        /// <summary>
        /// Holds all 13 task field codes declared just above, each once and in declaration order.
        /// It stores the MCode references as they stood at initialization, so reassigning one of
        /// those fields later leaves the array unchanged. The array itself is not readonly and can
        /// also be replaced.
        /// </summary>
        public static MCode[] ALL_TASK_FIELDS = {
            RESERVED_TASK_FIELD_ID , RESERVED_TASK_FIELD_STATE , RESERVED_TASK_FIELD_CREATION_DATE , RESERVED_TASK_FIELD_CREATION_USER , RESERVED_TASK_FIELD_OPERATOR , RESERVED_TASK_FIELD_PRIORITY , RESERVED_TASK_FIELD_WORKBASKET , RESERVED_TASK_FIELD_OPPORTUN_DATE , RESERVED_TASK_FIELD_PROGRESSION , RESERVED_TASK_FIELD_LIMIT1_DATE , RESERVED_TASK_FIELD_LIMIT2_DATE , RESERVED_TASK_FIELD_BEGIN_DATE , RESERVED_TASK_FIELD_END_DATE
        };

        public static MCode RESERVED_OBJECTTYPE_FIELD_CODE = new MCode("__TYPE_CODE__");
        public static MCode RESERVED_OBJECTTYPE_FIELD_STATE = new MCode("__TYPE_STATE__");
        public static MCode RESERVED_OBJECTTYPE_FIELD_LABEL = new MCode("__TYPE_LABEL__");
        public static MCode RESERVED_OBJECTTYPE_FIELD_DESCRIPTION = new MCode("__TYPE_DESCRIPTION__");
        public static MCode RESERVED_OBJECTTYPE_FIELD_OBJECT_CLASS = new MCode("__TYPE_CLASS__");
        public static MCode RESERVED_OBJECTTYPE_FIELD_INDEXATION_MODEL = new MCode("__TYPE_INDEX_MODEL__");

        public static MCode OBJECT_CLASS_DEFAULT = new MCode("DEFAULT");

        /// <summary>
        /// Page size of 25. It is a mutable static int, so a change here alters the value for every
        /// reader in the process.
        /// </summary>
        public static int DEFAULT_USER_PAGE_SIZE = 25;
        public static MCode DCOBJECT_PANEL_VIEWER = new MCode("viewer");

        /// <summary>
        /// The CLOSED, OPEN and SAVE values differ from the left panel ones by their prefix.
        /// COLLAPSED has the same text as RESERVED_LEFT_PANEL_STATE_COLLAPSED, so that value alone
        /// does not tell which panel it belongs to.
        /// </summary>
        public static String RESERVED_SEARCH_PANEL_STATE_CLOSED = "SP_CLOSED";
        public static String RESERVED_SEARCH_PANEL_STATE_CLOSE_AFTER_SEARCH = "SP_CLOSE_AFTER_SEARCH";
        public static String RESERVED_SEARCH_PANEL_STATE_OPEN = "SP_OPEN";
        public static String RESERVED_SEARCH_PANEL_STATE_SAVE = "SP_SAVE";
        public static String RESERVED_SEARCH_PANEL_STATE_KEY = "SP_MODE";
        public static String RESERVED_SEARCH_PANEL_STATE_COLLAPSED = "COLLAPSED";
        /// <summary>
        /// Lists 4 of the 6 search panel strings; COLLAPSED and the KEY are left out, so a
        /// membership test on this array rejects them. Its members are declared above it, as
        /// text-order static initialization requires.
        /// </summary>
        public static String[] RESERVED_SEARCH_PANEL_STATE_ALL = new String[] { RESERVED_SEARCH_PANEL_STATE_OPEN , RESERVED_SEARCH_PANEL_STATE_CLOSED , RESERVED_SEARCH_PANEL_STATE_CLOSE_AFTER_SEARCH , RESERVED_SEARCH_PANEL_STATE_SAVE };

        public static String RESERVED_LEFT_PANEL_STATE_OPEN = "LP_OPEN";
        public static String RESERVED_LEFT_PANEL_STATE_CLOSED = "LP_CLOSED";
        public static String RESERVED_LEFT_PANEL_STATE_SAVE = "LP_SAVE";
        public static String RESERVED_LEFT_PANEL_STATE_COLLAPSED = "COLLAPSED";
        /// <summary>
        /// Lists 3 of the 5 left panel strings and leaves out COLLAPSED and the KEY. The KEY can
        /// sit below the array only because it is not one of its elements.
        /// </summary>
        public static String[] RESERVED_LEFT_PANEL_STATE_ALL = new String[] { RESERVED_LEFT_PANEL_STATE_OPEN , RESERVED_LEFT_PANEL_STATE_CLOSED , RESERVED_LEFT_PANEL_STATE_SAVE };
        public static String RESERVED_LEFT_PANEL_STATE_KEY = "LP_MODE";

        public static String RESERVED_SEARCH_RESULT_DISPLAY_SIZE_KEY = "SR_DISPLAY_SIZE"; // Search Result Display Size Key

    }
}
