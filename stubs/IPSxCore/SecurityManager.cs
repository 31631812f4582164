// Stands in for the product's missing core IPSxCore: the permissions the signed-in user holds (names such as "Administrate").
using System;
using System.Collections.Generic;
using System.Linq;

namespace IPSxCore
{
    public static partial class SecurityManager
    {
        /// <summary>The current user's permissions, set by the host at sign-in; none until then.</summary>
        public static ISet<string> Permissions { get; } = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public static bool HasPermissions(params string[] names) { return names.All(Permissions.Contains); }
    }

    /// <summary>One permission as a group holds it: granted (Active) or not.</summary>
    public partial class GroupPermission
    {
        public bool Active { get; set; }
        public Guid PermissionId { get; set; }
    }
}
