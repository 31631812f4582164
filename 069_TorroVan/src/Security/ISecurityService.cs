using TorroVan.Messages;
using TorroVan.Services;

namespace TorroVan.Security
{
	/// <summary>
	/// Permission checks for the current user. Check* methods enforce access, and Has* methods
	/// return the result as a bool instead.
	/// </summary>
	public interface ISecurityService : IService
	{
		///<summary>
		///Forbid anonymous access
		///</summary>
		void ForbidAnonymousAccess();

		///<summary>
		///Forbid non dbsa access
		///</summary>
		void ForbidNonDbsaAccess();

		///<summary>
		///Check right on a static list of resources
		///</summary>
		void CheckPermission(BaseRight right, BaseResource resource, MCode ObjectType);

		///<summary>
		///Check rights on an object including input filtering
		///</summary>
		void CheckPermissionOnObject(MDCObjectShortInfo info, BaseRight right, BaseResource resource, MCode ObjectType);

		///<summary>
		///Check right from the static or dynamic right list on a given object type as input (no acl-node matching)
		///</summary>
		bool HasPermission(BaseRight right, BaseResource resource, MCode ObjectType);

		///<summary>
		///Check right from the static or dynamic right list on a given object as input
		///</summary>
		bool HasPermissionOnObject(MDCObjectShortInfo info, BaseRight right, BaseResource resource, MCode ObjectType);

		///<summary>
		///Check right from the static or dynamic base right list on a given object as input
		///</summary>
		bool HasBasePermissionOnObject(MDCObjectShortInfo info, BaseRight right);

		///<summary>
		/// Check user permission based on cached user and group roles. Used in filtering context with
		/// optimization by caching acl.
		/// </summary>
		bool HasPermissionOptimized(BaseRight right, BaseResource ressource, MCode objectType, MAccessControlListData data, bool isAnonymous, System.Collections.Generic.IList<string> userRoles, System.Collections.Generic.IList<string> groupRoles);

		///<summary>
		/// Resolve user roles for current user (as team/process mapping to server user/groups)
		///</summary>
		System.Collections.Generic.IList<string> ResolveUserRolesForCurrentUser(MAccessControlListInstanceInfo aclInstanceInfo);

		///<summary>
		/// Resolve group roles for current user (as team/process mapping to server user/groups)
		///</summary>
		System.Collections.Generic.IList<string> ResolveGroupRolesForCurrentUser(MAccessControlListInstanceInfo aclInstanceInfo);

		///<summary>
		/// Check if current user is a member of server user group.
		///</summary>
		bool IsCurrentUserMemberOfGroup(MCode group);
	}
}
