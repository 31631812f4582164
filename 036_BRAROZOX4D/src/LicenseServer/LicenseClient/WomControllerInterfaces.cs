// The host contract of the WomController (declared nowhere in the repo): only what LicenseClient uses.
namespace BRAROZO.X4D.WomController.Interfaces
{
    public enum ModuleFeature
    {
        None = 0,
    }

    /// <summary>
    /// Each category is its own bit, so several combine into one mask, such as Warning | Exception
    /// = 24. All sets every bit except the sign bit.
    /// </summary>
    public enum ELogMsgCategory
    {
        None = 0,
        Init = 1,
        Config = 2,
        Modules = 4,
        Warning = 8,
        Exception = 16,
        All = 0x7fffffff,
    }

    public interface IHost
    {
        void LogMessage(ELogMsgCategory category, string module, string source, string message);
        /// <summary>
        /// Returns a combined mask of categories, not a single category.
        /// </summary>
        ELogMsgCategory GetLoggingMask();
        void ExecuteCommand(string command);
    }

    public interface IModule
    {
        bool SupportsFeature(ModuleFeature feature);
        string GetVersionInfo();
        void SetHost(IHost host);
        void DisposeModule();
        void SetConnectionId(int connId);
        void SetLogFolder(string logFolderPath);
        void SetDataFolder(string dataFolderPath);
    }
}
