/*
 * Defines the six operations a permission can concern, each a shared instance with a one-letter
 * code. It also holds a table of which operations apply to each resource kind. The table is keyed
 * by BaseResource codes and filled in the static constructor, so first use of this type also
 * initializes BaseResource. The security service compares rights by instance identity, so callers
 * should take rights from these fields or from GetFromCode rather than constructing new ones.
 */
using System;
using System.Collections.Generic;
using TorroVan.Messages;

namespace TorroVan.Security
{
    public class BaseRight
    {
        /// <summary>
        /// The single-letter codes must stay distinct, because GetFromCode returns the first match
        /// in ALL.
        /// </summary>
        public static readonly BaseRight CREATE = new BaseRight("C");
        public static readonly BaseRight READ = new BaseRight("R");
        public static readonly BaseRight UPDATE = new BaseRight("U");
        public static readonly BaseRight DELETE = new BaseRight("D");
        public static readonly BaseRight MOVE = new BaseRight("M");
        public static readonly BaseRight EXECUTE = new BaseRight("E");

        /// <summary>
        /// Lists every declared right; its order only affects the scan in GetFromCode.
        /// </summary>
        public static readonly BaseRight[] ALL = new BaseRight[] { CREATE, READ, UPDATE, DELETE, MOVE, EXECUTE };

        /// <summary>
        /// Maps a resource code to the operations meaningful for that resource. The static
        /// constructor below fills it with one entry for each resource in BaseResource.ALL. Looking
        /// up an absent code with the indexer throws KeyNotFoundException.
        /// </summary>
        public static readonly Dictionary<string, BaseRight[]> RIGHTS_FOR_RESSOURCES = new Dictionary<string, BaseRight[]>();
        /// <summary>
        /// Runs after the field initializers above, so ALL and the dictionary already exist when it
        /// starts. Dictionary.Add throws on a repeated key, so two resources sharing a code would
        /// make this type fail to initialize with a TypeInitializationException.
        /// </summary>
        static BaseRight()
        {
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.DATABASES.Code, new BaseRight[]{BaseRight.READ, BaseRight.UPDATE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.SPACES.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.USERS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.USER_GROUPS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.ACCESS_CONTROL_LISTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.BARCODES.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.THESAURI.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.INDEX_MODELS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.INDEXES.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.RENDITIONS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.AUTHORITY_LISTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.LINK_CATEGORIES.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.TASK_TYPES.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	// LOGS is offered no CREATE, and RESERVATIONS on the next line is offered no READ.
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.LOGS.Code, new BaseRight[]{BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.RESERVATIONS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.UPDATE, BaseRight.DELETE});
        	// IMPORTS and JOBS are the only resources offered EXECUTE.
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.IMPORTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE, BaseRight.EXECUTE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.JOBS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE, BaseRight.EXECUTE});
        	
        	// OBJECTS is the only resource offered MOVE.
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.OBJECTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE, BaseRight.MOVE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.ACLS_ON_OBJECTS.Code, new BaseRight[]{BaseRight.READ, BaseRight.UPDATE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.INDEX_CARDS_OF_OBJECTS.Code, new BaseRight[]{BaseRight.READ, BaseRight.UPDATE});
        	// Links between objects and logs on objects are offered no UPDATE.
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.LINKS_BETWEEN_OBJECTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.LOGS_ON_OBJECTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.NOTES_ON_OBJECTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.NOTIFICATIONS_ON_OBJECTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.OBJECT_TYPES.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.TASKS_ON_OBJECTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        	RIGHTS_FOR_RESSOURCES.Add(BaseResource.VERSIONS_OF_OBJECTS.Code, new BaseRight[]{BaseRight.CREATE, BaseRight.READ, BaseRight.UPDATE, BaseRight.DELETE});
        }

        private string code;

        public string Code
        {
            get { return code; }
        }

        /// <summary>
        /// Uses the same lookup as BaseResource.GetFromCode: case-sensitive string equality over
        /// ALL, first match wins, and an unknown code throws a plain Exception. Returning the
        /// shared instance matters, because EvalRuleAgainstRight in the security service tests
        /// rights with ==, which is reference equality for this class.
        /// </summary>
        public static BaseRight GetFromCode(string code)
        {
            foreach (BaseRight br in BaseRight.ALL)
            {
                if (br.Code == code)
                {
                    return br;
                }
            }
            throw new Exception("Unknown base right '" + code + "'");
        }

        /// <summary>
        /// A new instance with an existing code is a different object from the field, so
        /// EvalRuleAgainstRight treats it as an unknown right.
        /// </summary>
        public BaseRight(string code)
        {
            this.code = code;
        }
    }

}
