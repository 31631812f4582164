/*
 * Builds a security service whose four dependent services are each wrapped in their presentation
 * counterparts, so the base implementation works through those wrappers rather than through the
 * given services directly.
 */
using TorroVan.Messages;
using TorroVan.LowLevel;
using TorroVan.Security;

namespace TorroVan.Services.Cache
{
	public class PresentationSecurityService : BaseSecurityServiceImpl
	{
		public PresentationSecurityService(Connection dcc, IAccessControlListService accessControlListService, IUserGroupService userGroupService, IUserService userService, IDCObjectTypeService objectTypeService)
			: base(dcc, 
					new PresentationAccessControlListService(accessControlListService), 
					new PresentationUserGroupService(userGroupService), 
					new PresentationUserService(userService), 
					new PresentationDCObjectTypeService(objectTypeService))
		{

		}
	}
}
