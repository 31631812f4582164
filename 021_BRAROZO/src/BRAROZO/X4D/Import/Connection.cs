/*
 * Opens and closes this process's link to DCore through the controller shared in
 * Globals.mController. ConnectToDCore reads the role and map id from the command line into static
 * fields. Connect then builds the registry profile path from the role and reads which connector
 * that profile uses. It attaches the controller with a new Import tool object and event listener,
 * and connects for the map id. Callers poll Connected and DisconnectRequested, and Disconnect
 * tears the link down and clears the shared controller.
 */
using System;

using Microsoft.Win32;
using BRAROZO.X4D.Import.Common;
using Zendelor.Import.Interop;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.Import
{
    class Connection : MarshalByRefObject
    {
        /// <summary>
        /// Registry path prefix with a leading backslash; Connect strips that backslash so
        /// Registry.GetValue gets a path starting with the hive name.
        /// </summary>
        internal const string mDCoreProfile = "\\HKEY_LOCAL_MACHINE\\Software\\Zendelor\\Jalnevo\\DCore\\Profiles\\";
        internal static string mRole;
        private static DCoreEventsListener Listen2DCoreEvents = null;
        /// <summary>
        /// Map id from the command line, -1 when none; after a successful Connect it holds the
        /// controller's instance id instead.
        /// </summary>
        private static int mMapId = -1;
        internal static bool mTerminate = false;
        /// <summary>
        /// Set by Connect when the profile's connector is the file system connector; Program then
        /// skips the remote listener and the message queue.
        /// </summary>
        internal static bool useFileSystem = false;

        public static int MapId
        {
            get
            {
                return mMapId;
            }
        }

        internal static Zendelor.Import.Interop.Import ScriptImportTools;

        /// <summary>
        /// Takes /role= (exact case) and /mapid= (any case) from the full command line, each value
        /// ending at the next space: "/mapid=12 /role=Export" gives role Export and map id 12. On
        /// an exception it also tries Disconnect, swallowing its errors, and returns false.
        /// </summary>
        internal static bool ConnectToDCore(string[] args)
        {
            try
            {
                Logging.LogDebug("starting, cmdline: " + Environment.CommandLine);

                int pos;
                if (Environment.CommandLine.IndexOf("/role=") > -1)
                {
                    pos = Environment.CommandLine.IndexOf("/role=");
                    mRole = Environment.CommandLine.Substring(pos + 6);
                    pos = mRole.IndexOf(" ");
                    if (pos > -1)
                        mRole = mRole.Substring(0, pos);
                }
                else
                    mRole = "Import";

                if (Environment.CommandLine.ToLower().IndexOf("/mapid=") > -1)
                {
                    pos = Environment.CommandLine.ToLower().IndexOf("/mapid=");
                    string sMapId = Environment.CommandLine.Substring(pos + 7);
                    pos = sMapId.IndexOf(" ");
                    if (pos > -1)
                        sMapId = sMapId.Substring(0, pos);

                    // A value such as "/mapid=abc" is logged and replaced by -1.
                    if (int.TryParse(sMapId, out mMapId) == false)
                    {
                        Logging.LogError("Illegal mMapId = " + sMapId + " using default");
                        mMapId = -1;
                    }
                }
                else
                    mMapId = -1;

                if (!Connect())
                {
                    Logging.LogError("Can not connect to WOM, exit Import");
                    return false;
                }

                return true;
            }
            catch (Exception e)
            {
                Logging.LogError(e.Message + Environment.NewLine);
            }

            try
            {
                Disconnect();
            }
            catch (Exception)
            { }
            return false;
        }

        /// <summary>
        /// True only when controller and connector exist and the handle is positive; a handle of 0
        /// or -1 counts as not connected.
        /// </summary>
        internal static bool Connected
        {
            get
            {
                if (Globals.mController != null)
                if (Globals.mController.Connector != null)
                    if (Globals.mController.Connector.ConnectionHandle > 0)
                        return true;
                return false; 
            }
        }

        /// <summary>
        /// A missing connection counts as a stop request, so the main loop ends once the link is
        /// gone; an error while asking also ends it and drops the controller reference.
        /// </summary>
        internal static bool DisconnectRequested
        {
            get
            {
                try
                {
                    if (Connected)
                        return Globals.mController.DisconnectRequested;
                    else
                        return true;
                }
                catch (Exception e)
                {
                    Logging.LogError("Connect: Error " + e.Message + Environment.NewLine + e.StackTrace);
                    Globals.mController = null;
                    return true;
                }
            }
        }

        /// <summary>
        /// Returns the text after /profile= up to the next space, or "Profile_WOM" when the option
        /// is absent or empty; spaces around the equals sign are allowed, so "/profile = Test x"
        /// yields "Test".
        /// </summary>
        private static string GetProfileStringPart(string Role)
        {
            string RetVal = "Profile_WOM";
            string CL = Environment.CommandLine;
            if (!CL.ToLower().Replace(" ", "").Contains("/profile="))
                return RetVal;
            int pos = CL.IndexOf("/profile");
            if (pos < 0)
                return RetVal;
            pos += 8;
            CL = CL.Substring(pos).Trim();
            if (CL.Substring(0, 1) != "=")
                return RetVal;
            CL = CL.Substring(1);
            if (string.IsNullOrEmpty(CL))
                return RetVal;
            CL = CL.Trim();
            if (string.IsNullOrEmpty(CL))
                return RetVal;
            pos = CL.IndexOf(' ');
            if (pos < 0)
                return CL;
            return CL.Substring(0, pos);
        }

        private static string GetProfileString(string Role)
        {
            // E.g. role "Import" without /profile gives
            // "\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Import\Profile_WOM".
            return mDCoreProfile + Role + "\\" + GetProfileStringPart(Role);
        }

        /// <summary>
        /// Returns at once if already connected. Otherwise it creates the controller, reads the
        /// Connector value of the profile key, attaches, connects for mMapId and adopts the
        /// instance id. Any failure, including a missing Connector value whose null result cannot
        /// be turned into a string, is logged and gives false.
        /// </summary>
        internal static bool Connect()
        {
            if (Connected)
                return true;

            try
            {
                string RoleFu, ProfileString;

                if (mRole != null)
                {
                    RoleFu = mRole;
                    if (string.IsNullOrEmpty(RoleFu))
                        RoleFu = "Import";
                }
                else
                {
                    RoleFu = "Import";
                }

                Globals.mController = new Zendelor.DCore.Interop.ControllerClass();

                ProfileString = GetProfileString(RoleFu);
                string con = ProfileString + "\\ConnectorProfile";
                string SCon = Microsoft.Win32.Registry.GetValue(ProfileString.Substring(1), "Connector", null).ToString();

                useFileSystem = (SCon == "ConnectorFS.Connector");

                // Needs Program.Remote to exist already, since the import tools are built around
                // it.
                ScriptImportTools = new Zendelor.Import.Interop.Import(Program.Remote);

                Logging.LogAlways("Attach by profile " + ProfileString);
                Listen2DCoreEvents = new DCoreEventsListener();
                Globals.mController.Attach(ProfileString, ScriptImportTools, Listen2DCoreEvents);
                Logging.LogAlways("Attached, " + 
                    (string)Globals.mController.Connector.get_ExtendedProperty("ConnectorType") + " V" +
                    (string)Globals.mController.Connector.get_ExtendedProperty("ConnectorVersion"));
                Globals.mController.Connect(mMapId);
                mMapId = Globals.mController.Config.InstanceId;
                Globals.mController.LogMessage(ELogMsgSource.Import, ELogMsgCategory.Normal, "Import", "Connect",
                    "Connected, ConnId=" + Globals.mController.Connector.ConnectionHandle + ", MapId=" + mMapId);
            }
            catch (Exception e)
            {
                Logging.LogError("Error " + e.Message + Environment.NewLine + e.StackTrace);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Disconnects only when the handle is not -1 and detaches whenever a connector exists; the
        /// shared controller is nulled on both the normal and the error path, so Connected reports
        /// false afterwards.
        /// </summary>
        internal static void Disconnect()
        {
            try
            {
                ScriptImportTools.Dispose();

                if (Globals.mController != null)
                {
                    if (Globals.mController.Connector != null)
                    {
                        if (Globals.mController.Connector.ConnectionHandle != -1)
                        {
                            Globals.mController.Disconnect();
                        }
                        Globals.mController.Detach();
                    }
                }
                Globals.mController = null;
            }
            catch (Exception e)
            {
                Logging.LogError("Error " + e.Message + Environment.NewLine + e.StackTrace);
                Globals.mController = null;
            }
        }
    }
}
