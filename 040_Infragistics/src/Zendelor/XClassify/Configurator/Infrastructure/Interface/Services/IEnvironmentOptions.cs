/*
 * Exposes environment facts: whether a unit test is running, several shell and project
 * directories, the build stamp and date, and the main Form. It also has settable flags for app
 * closing, Wom and DCore connection possibility, and unattended execution.
 */
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IEnvironmentOptions
    {
        bool UnitTestRunning { get; }
        bool AppClosing { get; set; }
        string ShellExeLocation { get; }
        string ShellStartDir { get; }
        string DefaultProjectDir { get; }
        string ShellLogDir { get; }
        string InstanceTempDir { get; }
        string VersionBuildStamp { get; }
        string VersionBuildDate { get; }
        Form MainForm { get; }
        
        bool IsWomConnectionPossible { get; set; }
        bool IsDCoreConnectionPossible { get; set; }

        bool UnattendedExecution { get; set; } 
    }
}
