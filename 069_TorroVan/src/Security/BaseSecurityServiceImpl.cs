/*
 * Decides whether the current session may use a right on a resource. It checks either globally,
 * from the security rules on the user and the user's groups, or per object, from the entries of
 * the object's access control list. The acting identity is the on-behalf-of user when the session
 * names one, otherwise the logged-in user. Every check comes down to EvalRuleAgainstRight, where a
 * denied or unset permission counts the same as no rule, so any single grant along the path allows
 * the action. Object checks fall back to the global rules when no ACL entry grants.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TorroVan.Messages;
using TorroVan.Services;
using TorroVan.Services.API;
using TorroVan.LowLevel;
using TorroVan.Tools;

namespace TorroVan.Security
{
    public class BaseSecurityServiceImpl : ISecurityService
    {
        /// <summary>
        /// The service reads session information from this connection on every call rather than
        /// caching it.
        /// </summary>
        private Connection dcc;
        private IAccessControlListService accessControlListService;
        private IUserGroupService userGroupService;
        private IUserService userService;
        private IDCObjectTypeService objectTypeService;

        public BaseSecurityServiceImpl(Connection dcc, IAccessControlListService accessControlListService, IUserGroupService userGroupService, IUserService userService, IDCObjectTypeService objectTypeService)
        {
            this.dcc = dcc;
            this.accessControlListService = accessControlListService;
            this.userGroupService = userGroupService;
            this.userService = userService;
            this.objectTypeService = objectTypeService;
        }

        /// <summary>
        /// Throws the message key when the session is anonymous and returns normally otherwise.
        /// </summary>
        public void ForbidAnonymousAccess()
        {
            if (dcc.GetSessionInformation().IsAnonymous())
            {
                throw new BadAPIUsageServiceException("blmsg.security.notanonymous");
            }
        }

        /// <summary>
        /// Passes only when the session is logged on to the admin database, regardless of security
        /// rules or the reserved administrator user.
        /// </summary>
        public void ForbidNonDbsaAccess()
        {
            if (!dcc.GetSessionInformation().isLoggedOnAdminDatabase())
            {
                throw new BadAPIUsageServiceException("blmsg.security.notdbsa");
            }
        }

        /// <summary>
        /// Throws the access-denied message key whenever HasPermission returns false. The object
        /// type is passed through for rules scoped to an object class or type.
        /// </summary>
        public void CheckPermission(BaseRight right, BaseResource ressource, MCode objectType)
        {
            if (!this.HasPermission(right, ressource, objectType))
            {
                throw new BadAPIUsageServiceException("blmsg.security.accesdenied");
            }
        }

        public void CheckPermissionOnObject(MDCObjectShortInfo oi, BaseRight right, BaseResource ressource, MCode objectType)
        {
            if (!this.HasPermissionOnObject(oi, right, ressource, objectType))
            {
                throw new BadAPIUsageServiceException("blmsg.security.accesdenied");
            }
        }

        /// <summary>
        /// Works in three stages. The reserved system administrator is always allowed. Next the
        /// user's own rules are checked, returning at the first grant. Last come the rules of each
        /// group. A deny scores the same as no match, so a user-level deny does not block a group
        /// grant: user rules deny READ, a group grants it, and the result is true.
        /// </summary>
        public Boolean HasPermission(BaseRight right, BaseResource resource, MCode objectType)
        {
            // Uses the on-behalf-of user when the session names one, otherwise the logged-in user.
            // A null user is refused just below.
            MUserInfo currentUser = String.IsNullOrEmpty(dcc.GetSessionInformation().getOnBehalfOf()) ? userService.LoadCurrentUser() : userService.Load(new MCode(dcc.GetSessionInformation().getOnBehalfOf()));
            if (currentUser == null)
            {
                return false;
            }
            if (currentUser.Code.Code.Equals(ReservedObjects.RESERVED_USER_SYSTEM_ADMINISTRATOR.Code))
            {
                return true;
            }
            Boolean result = this.EvalListOfRulesAgainstRight(currentUser.Data.SecurityRules, right, resource, objectType);
            if (result)
            {
                return result;
            }
            // result is false on entry to this loop, and CombineGDU acts as a logical OR. So
            // result turns true once any group grants, yet every remaining group is still loaded
            // and evaluated.
            Boolean userGroupsResult = false;
            MUserGroupInfo ug;
            foreach (MCode userGroup in currentUser.Data.UserGroups)
            {
                ug = userGroupService.Load(userGroup);
                userGroupsResult = this.EvalListOfRulesAgainstRight(ug.Data.SecurityRules, right, resource, objectType);
                result = this.CombineGDU(result, userGroupsResult);
            }
            if (result)
            {
                return result;
            }
            return false;
        }

        /// <summary>
        /// Loads the object's ACL instance and the ACL it points to. It then resolves the role
        /// codes that the instance gives to the user and to the user's groups, and hands all of
        /// these to HasPermissionOptimized.
        /// </summary>
        public Boolean HasPermissionOnObject(MDCObjectShortInfo oi, BaseRight right, BaseResource ressource, MCode objectType)
        {
            MAccessControlListInstanceInfo aclInstanceInfo = accessControlListService.LoadInstance(oi.AclInstance);
            MAccessControlListInfo aclInfo = accessControlListService.Load(aclInstanceInfo.Acl);
            Boolean userIsAnonymous = dcc.GetSessionInformation().IsAnonymous();
            IList<String> userRoles = this.ResolveUserRolesForCurrentUser(aclInstanceInfo);
            IList<String> groupRoles = this.ResolveGroupRolesForCurrentUser(aclInstanceInfo);
            return HasPermissionOptimized(right, ressource, objectType, aclInfo, userIsAnonymous, userRoles, groupRoles);
        }

        /// <summary>
        /// Checks the right against the OBJECTS resource, using the object's own type.
        /// </summary>
        public Boolean HasBasePermissionOnObject(MDCObjectShortInfo shortInfo, BaseRight right)
        {
            return this.HasPermissionOnObject(shortInfo, right, BaseResource.OBJECTS, shortInfo.Properties.ObjectType);
        }

        /// <summary>
        /// Takes preloaded ACL data and role lists, so a caller can reuse them for several rights.
        /// Each granting entry is credited to the first matching category, in the order user,
        /// group, user role, group role. World entries are credited separately and also count for
        /// anonymous sessions. A category can only turn true on a grant, so the result is true if
        /// any applicable entry grants; otherwise it comes from HasPermission.
        /// </summary>
        public Boolean HasPermissionOptimized(BaseRight right, BaseResource resource, MCode objectType, MAccessControlListData data, Boolean isAnonymous, IList<String> userRoles, IList<String> groupRoles)
        {
            String currentUserCode = String.IsNullOrEmpty(dcc.GetSessionInformation().getOnBehalfOf()) ? dcc.GetSessionInformation().getLogin() : dcc.GetSessionInformation().getOnBehalfOf();
            Boolean resultByUser = false;
            Boolean resultByGroup = false;
            Boolean resultByUserRole = false;
            Boolean resultByGroupRole = false;
            Boolean resultByWorld = false;
            Boolean atLeastOne;
            foreach (MAccessControlListEntryData entry in data.Entries)
            {
                // An entry that does not cover the resource, or does not grant the right, is
                // skipped, so a deny entry never cancels a grant from another entry.
                atLeastOne = this.EvalRuleAgainstRight(entry, right, resource, objectType);
                if (atLeastOne)
                {
                    // Anonymous sessions skip user, group and role entries; only world entries
                    // apply to them.
                    if (!isAnonymous)
                    {
                        if (entry.Type.Equals(MAccessControlListEntryData.TYPE_USER) && currentUserCode.Equals(entry.User.Code))
                        {
                            resultByUser = this.CombineGDU(resultByUser, atLeastOne);
                        }
                        else if (entry.Type.Equals(MAccessControlListEntryData.TYPE_USER_GROUP) && this.IsCurrentUserMemberOfGroup(entry.Group))
                        {
                            resultByGroup = this.CombineGDU(resultByGroup, atLeastOne);
                        }
                        else if (entry.Type.Equals(MAccessControlListEntryData.TYPE_ROLE) && userRoles.Contains(entry.Role.Code))
                        {
                            resultByUserRole = this.CombineGDU(resultByUserRole, atLeastOne);
                        }
                        else if (entry.Type.Equals(MAccessControlListEntryData.TYPE_ROLE) && groupRoles.Contains(entry.Role.Code))
                        {
                            resultByGroupRole = this.CombineGDU(resultByGroupRole, atLeastOne);
                        }
                    }
                    if (entry.Type.Equals(MAccessControlListEntryData.TYPE_WORLD))
                    {
                        resultByWorld = this.CombineGDU(resultByWorld, atLeastOne);
                    }
                }
            }
            // The order of these checks chooses which category answers, but each can only be true
            // here, so the outcome is the same whichever one answers.
            if (!isAnonymous)
            {
                if (resultByUser)
                {
                    return resultByUser;
                }
                if (resultByGroup)
                {
                    return resultByGroup;
                }
                if (resultByUserRole)
                {
                    return resultByUserRole;
                }
                if (resultByGroupRole)
                {
                    return resultByGroupRole;
                }
            }
            if (resultByWorld)
            {
                return resultByWorld;
            }
            // When no ACL entry grants, this falls back to the global rules, which also lets the
            // reserved system administrator through.
            return this.HasPermission(right, resource, objectType);
        }

        /// <summary>
        /// Roles the ACL instance assigns directly to the current user (the acting-for user if set).
        /// An anonymous session always gets an empty list.
        /// </summary>
        public IList<String> ResolveUserRolesForCurrentUser(MAccessControlListInstanceInfo aclInstanceInfo)
        {
            IList<String> result = new List<String>();
            if (dcc.GetSessionInformation().IsAnonymous())
            {
                return result;
            }
            foreach (MAccessControlListRoleInstance role in aclInstanceInfo.Roles)
            {
                // Matches role instances bound to a user against the acting identity's code;
                // instances with no User are skipped. A role code may be added more than once,
                // which is harmless because callers only test Contains.
                if (role.User != null && role.User.Code.Equals(String.IsNullOrEmpty(dcc.GetSessionInformation().getOnBehalfOf()) ? dcc.GetSessionInformation().getLogin() : dcc.GetSessionInformation().getOnBehalfOf()))
                {
                    result.Add(role.Role.Code);
                }
            }
            return result;
        }

        /// <summary>
        /// Collects the role codes that the ACL instance assigns to groups the acting user belongs
        /// to; the list is empty for anonymous sessions. Each group-bound role calls
        /// IsCurrentUserMemberOfGroup, which loads the user again.
        /// </summary>
        public IList<String> ResolveGroupRolesForCurrentUser(MAccessControlListInstanceInfo aclInstanceInfo)
        {
            IList<String> result = new List<String>();
            if (dcc.GetSessionInformation().IsAnonymous())
            {
                return result;
            }
            foreach (MAccessControlListRoleInstance role in aclInstanceInfo.Roles)
            {
                if (role.Group != null && this.IsCurrentUserMemberOfGroup(role.Group))
                {
                    result.Add(role.Role.Code);
                }
            }
            return result;
        }

        /// <summary>
        /// Compares group codes by string value against the acting user's group list, which is
        /// loaded afresh on every call.
        /// </summary>
        public Boolean IsCurrentUserMemberOfGroup(MCode group)
        {
            MUserInfo currentUser = String.IsNullOrEmpty(dcc.GetSessionInformation().getOnBehalfOf()) ? userService.LoadCurrentUser() : userService.Load(new MCode(dcc.GetSessionInformation().getOnBehalfOf()));
            foreach (MCode userGroup in currentUser.Data.UserGroups)
            {
                if (userGroup.Code.Equals(group.Code))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Amounts to a logical OR: false with false gives false, and every pair containing true
        /// gives true.
        /// </summary>
        private Boolean CombineGDU(Boolean a, Boolean b)
        {
            if (!a)
            {
                return b;
            }
            if (!b)
            {
                return a;
            }
            if (a) return b;
            return false;
        }

        /// <summary>
        /// Returns true at the first rule that covers the resource and grants the right. An empty
        /// list, or rules that only deny or leave the right unset, give false, so rule order does
        /// not change the result.
        /// </summary>
        private Boolean EvalListOfRulesAgainstRight(IList<MSecurityRule> rules, BaseRight right, BaseResource resource, MCode objectType)
        {
            Boolean atLeastOne = false;
            foreach (MSecurityRule rule in rules)
            {
                atLeastOne = this.EvalRuleAgainstRight(rule, right, resource, objectType);
                if (atLeastOne)
                {
                    return atLeastOne;
                }
            }
            return false;
        }

        /// <summary>
        /// Coverage is tested first, so a rule outside the resource returns false even for a right
        /// this method does not recognise.
        /// </summary>
        private Boolean EvalRuleAgainstRight(MSecurityRule rule, BaseRight right, BaseResource resource, MCode objectType)
        {
            if (!this.IsRuleCoveringResource(rule, resource, objectType))
            {
                return false;
            }
            MPermission p = null;
            // Rights are matched by reference against the shared BaseRight fields. A right built
            // separately with the same code falls through to the exception.
            if (right == BaseRight.CREATE)
            {
                p = rule.CreatePermission;
            }
            else if (right == BaseRight.READ)
            {
                p = rule.ReadPermission;
            }
            else if (right == BaseRight.UPDATE)
            {
                p = rule.UpdatePermission;
            }
            else if (right == BaseRight.DELETE)
            {
                p = rule.DeletePermission;
            }
            else if (right == BaseRight.MOVE)
            {
                p = rule.MovePermission;
            }
            else if (right == BaseRight.EXECUTE)
            {
                p = rule.ExecutePermission;
            }
            else
            {
                throw new BadAPIUsageServiceException("blmsg.right.notexist");
            }
            // Only an explicit grant allows. Deny and unset both give false, and callers cannot
            // tell the two apart.
            if (p.Value.Equals(MPermission.VALUE_GRANT))
            {
                return true;
            }
            else if (p.Value.Equals(MPermission.VALUE_DENY))
            {
                return false;
            }
            return false; // unset
        }

        /// <summary>
        /// Handles these selection modes: all resources, all non-object resources, or one named
        /// non-object resource. The other modes cover object resources, optionally narrowed to one
        /// resource code, then scoped to all objects, one object class or one object type.
        /// </summary>
        private Boolean IsRuleCoveringResource(MSecurityRule rule, BaseResource resource, MCode objectType)
        {
            int selection = rule.ResourceSelection;
            if (selection == MSecurityRule.RESOURCESELECTION_ALL_RESOURCES)
            {
                return true;
            }
            // A resource counts as object-related when its code starts with "OBJ". This split
            // decides which selection modes can match it.
            Boolean isResourceOnObject = resource.Code.StartsWith("OBJ");
            if (selection == MSecurityRule.RESOURCESELECTION_ALL_ADMIN_RESOURCES)
            {
                return !isResourceOnObject;
            }
            if (selection == MSecurityRule.RESOURCESELECTION_ADMIN_RESOURCE)
            {
                if (isResourceOnObject)
                {
                    return false;
                }
                return rule.Resource.Equals(resource.Code);
            }
            if (!isResourceOnObject)
            {
                return false;
            }
            // For the object modes, a rule with a null Resource covers every object resource;
            // otherwise the codes must match.
            if (rule.Resource != null && !rule.Resource.Equals(resource.Code))
            {
                return false;
            }
            if (selection == MSecurityRule.RESOURCESELECTION_OBJECT_RESOURCES)
            {
                return true;
            }
            if (selection == MSecurityRule.RESOURCESELECTION_OBJECT_CLASS_RESOURCES)
            {
                // Rules scoped to a class load the object type on every evaluation to read its
                // class, then compare class codes by string value.
                MDCObjectTypeInfo oti = objectTypeService.Load(objectType);
                return rule.ObjectClass.Code.Equals(oti.ObjectClass.Code);
            }
            if (selection == MSecurityRule.RESOURCESELECTION_OBJECT_TYPE_RESOURCES)
            {
                return rule.ObjectType.Code.Equals(objectType.Code);
            }
            // A selection value outside the known modes throws rather than counting as a
            // non-match.
            throw new BadAPIUsageServiceException("blmsg.ressource.notexist");
        }

    }
}
