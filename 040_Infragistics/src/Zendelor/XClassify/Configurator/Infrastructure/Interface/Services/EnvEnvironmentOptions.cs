/*
 * Environment values for the running shell, kept in public fields: strings default to empty, flags
 * to false, and MainForm to null. Explicit IEnvironmentOptions members return the fields. Most of
 * them are read-only through the interface. AppClosing, IsWomConnectionPossible,
 * IsDCoreConnectionPossible and UnattendedExecution also have setters that write the same field,
 * so code holding only the interface can change those four.
 */
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public class EnvEnvironmentOptions
        : IEnvironmentOptions
    {
        // ---------------------------------------------------------

        public bool UnitTestRunning = false;
        public bool AppClosing = false;
        public string ShellExeLocation = string.Empty;
        public string ShellStartDir = string.Empty;
        public string DefaultProjectDir = string.Empty;
        public string ShellLogDir = string.Empty;
        public string InstanceTempDir = string.Empty;
        public string VersionBuildStamp = string.Empty;
        public string VersionBuildDate = string.Empty;
        /// <summary>
        /// This has no default value and stays null until assigned, so readers through
        /// IEnvironmentOptions.MainForm must allow for null.
        /// </summary>
        public Form MainForm;
        public bool IsWomConnectionPossible = false;
        public bool IsDCoreConnectionPossible = false;
        public bool UnattendedExecution = false;

        // ---------------------------------------------------------

        bool IEnvironmentOptions.UnitTestRunning
        {
            get { return UnitTestRunning; }
        }

        bool IEnvironmentOptions.AppClosing
        {
            get { return AppClosing; }
            // Writing through the interface changes this public field directly, so the class view
            // and the interface view never differ.
            set { AppClosing = value; }
        }

        string IEnvironmentOptions.ShellExeLocation
        {
            get { return ShellExeLocation; }
        }

        string IEnvironmentOptions.ShellStartDir
        {
            get { return ShellStartDir; }
        }

        string IEnvironmentOptions.DefaultProjectDir
        {
            get { return DefaultProjectDir; }
        }

        string IEnvironmentOptions.ShellLogDir
        {
            get { return ShellLogDir; }
        }

        string IEnvironmentOptions.InstanceTempDir
        {
            get { return InstanceTempDir; }
        }

        string IEnvironmentOptions.VersionBuildStamp
        {
            get { return VersionBuildStamp; }
        }

        string IEnvironmentOptions.VersionBuildDate
        {
            get { return VersionBuildDate; }
        }

        Form IEnvironmentOptions.MainForm
        {
            get { return MainForm; }
        }

        bool IEnvironmentOptions.IsWomConnectionPossible
        {
            get { return IsWomConnectionPossible; }
            // Like AppClosing and the two flags after it, this is the same field as the public
            // one, so a write through either view is seen in both.
            set { IsWomConnectionPossible = value; }
        }

        bool IEnvironmentOptions.IsDCoreConnectionPossible
        {
            get { return IsDCoreConnectionPossible; }
            set { IsDCoreConnectionPossible = value; }
        }

        bool IEnvironmentOptions.UnattendedExecution
        {
            get { return UnattendedExecution; }
            set { UnattendedExecution = value; }
        }

        // ---------------------------------------------------------
    }
}
