/*
 * Defines a fixed catalogue of resource kinds that security rules refer to. Each kind is a shared
 * instance holding a code taken from an MSecurityRule constant. GetFromCode turns a stored code
 * back into the shared instance by scanning ALL, and OBJECT_TYPE_RELATED groups the resources that
 * concern objects. Instances carry no other state, so rule matching depends only on the code
 * string.
 */
using System;
using TorroVan.Messages;

namespace TorroVan.Security
{
    public class BaseResource
    {
        /// <summary>
        /// Set once by the constructor and never changed. The security service matches rules
        /// against this string, not against the instance.
        /// </summary>
        private string code;

        public string Code
        {
            get { return code; }
        }

        /// <summary>
        /// Scans ALL and returns the first instance whose code is equal by string value. An
        /// instance made with the public constructor but not listed in ALL is never found here. An
        /// unmatched code raises a plain Exception naming the code; it never returns null.
        /// </summary>
        public static BaseResource GetFromCode(string code)
        {
            foreach (BaseResource br in BaseResource.ALL)
            {
                if (br.Code == code)
                {
                    return br;
                }
            }
            throw new Exception("Unknown base resource '" + code + "'");
        }

        /// <summary>
        /// Each of these is created once, during type initialization, from the matching
        /// MSecurityRule constant.
        /// </summary>
        public static readonly BaseResource DATABASES = new BaseResource(MSecurityRule.RESOURCE_DATABASES);
        public static readonly BaseResource SPACES = new BaseResource(MSecurityRule.RESOURCE_SPACES);
        public static readonly BaseResource USERS = new BaseResource(MSecurityRule.RESOURCE_USERS);
        public static readonly BaseResource USER_GROUPS = new BaseResource(MSecurityRule.RESOURCE_USER_GROUPS);
        public static readonly BaseResource ACCESS_CONTROL_LISTS = new BaseResource(MSecurityRule.RESOURCE_ACCESS_CONTROL_LISTS);
        public static readonly BaseResource OBJECT_TYPES = new BaseResource(MSecurityRule.RESOURCE_OBJECT_TYPES);
        public static readonly BaseResource INDEX_MODELS = new BaseResource(MSecurityRule.RESOURCE_INDEX_MODELS);
        public static readonly BaseResource INDEXES = new BaseResource(MSecurityRule.RESOURCE_INDEXES);
        public static readonly BaseResource RENDITIONS = new BaseResource(MSecurityRule.RESOURCE_RENDITIONS);
        public static readonly BaseResource AUTHORITY_LISTS = new BaseResource(MSecurityRule.RESOURCE_AUTHORITY_LISTS);
        public static readonly BaseResource LINK_CATEGORIES = new BaseResource(MSecurityRule.RESOURCE_LINK_CATEGORIES);
        public static readonly BaseResource THESAURI = new BaseResource(MSecurityRule.RESOURCE_THESAURI);
        public static readonly BaseResource TASK_TYPES = new BaseResource(MSecurityRule.RESOURCE_TASK_TYPES);
        public static readonly BaseResource LOGS = new BaseResource(MSecurityRule.RESOURCE_LOGS);
        public static readonly BaseResource RESERVATIONS = new BaseResource(MSecurityRule.RESOURCE_RESERVATIONS);
        public static readonly BaseResource IMPORTS = new BaseResource(MSecurityRule.RESOURCE_IMPORTS);
        public static readonly BaseResource JOBS = new BaseResource(MSecurityRule.RESOURCE_JOBS);
        public static readonly BaseResource BARCODES = new BaseResource(MSecurityRule.RESOURCE_BARCODES);

        public static readonly BaseResource OBJECTS = new BaseResource(MSecurityRule.RESOURCE_OBJECTS);
        public static readonly BaseResource ACLS_ON_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_ACLS_ON_OBJECTS);
        public static readonly BaseResource INDEX_CARDS_OF_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_INDEX_CARDS_OF_OBJECTS);
        public static readonly BaseResource LINKS_BETWEEN_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_LINKS_BETWEEN_OBJECTS);
        public static readonly BaseResource LOGS_ON_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_LOGS_ON_OBJECTS);
        public static readonly BaseResource NOTES_ON_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_NOTES_ON_OBJECTS);
        public static readonly BaseResource NOTIFICATIONS_ON_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_NOTIFICATIONS_ON_OBJECTS);
        public static readonly BaseResource TASKS_ON_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_TASKS_ON_OBJECTS);
        public static readonly BaseResource VERSIONS_OF_OBJECTS = new BaseResource(MSecurityRule.RESOURCE_VERSIONS_OF_OBJECTS);

        /// <summary>
        /// Lists all 27 instances declared above. Static initializers run in textual order, so this
        /// array must stay below every field it names; moved above them, it would hold null
        /// entries. A new resource must be added here too, or GetFromCode will reject its code.
        /// </summary>
        public static readonly BaseResource[] ALL = new BaseResource[] { DATABASES, SPACES, USERS, USER_GROUPS, ACCESS_CONTROL_LISTS, BARCODES,
            OBJECT_TYPES, INDEX_MODELS, INDEXES, AUTHORITY_LISTS, LINK_CATEGORIES, TASK_TYPES, THESAURI, LOGS, RESERVATIONS, IMPORTS, JOBS,
            OBJECTS, ACLS_ON_OBJECTS, RENDITIONS, INDEX_CARDS_OF_OBJECTS, LINKS_BETWEEN_OBJECTS, LOGS_ON_OBJECTS,
            NOTES_ON_OBJECTS, NOTIFICATIONS_ON_OBJECTS, TASKS_ON_OBJECTS, VERSIONS_OF_OBJECTS };

        /// <summary>
        /// Holds the nine object-related resources. RENDITIONS sits among them in ALL but is not
        /// part of this group.
        /// </summary>
        public static readonly BaseResource[] OBJECT_TYPE_RELATED = new BaseResource[] {OBJECTS, ACLS_ON_OBJECTS, INDEX_CARDS_OF_OBJECTS,
    LINKS_BETWEEN_OBJECTS, LOGS_ON_OBJECTS, NOTES_ON_OBJECTS, NOTIFICATIONS_ON_OBJECTS, TASKS_ON_OBJECTS, VERSIONS_OF_OBJECTS};

        /// <summary>
        /// Accepts any code, including null, without checking it.
        /// </summary>
        public BaseResource(string code)
        {
            this.code = code;
        }
    }
}
