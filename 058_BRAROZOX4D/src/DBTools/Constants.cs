/*
 * Fixed trace and module names plus registry paths. Program joins DCoreProfileRoot with a profile
 * name, whose default equals DCoreProfileWOM, to locate a Worker's profile.
 */
namespace BRAROZO.X4D.DBTools
{
    public static class Constants
    {
        public const string TraceName = "DBMgr";
        public const string ModuleName = "BRAROZOJalnevo DBManager";
        public const string ModuleDescription = "BRAROZOJalnevo DBManager module";

        public const string DCoreProfileBase = @"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\";
        public const string DCoreProfileRoot = @"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\DBManager\";
        public const string DCoreProfileWOM = "DBMgr_WOM";
    }
}
