/*
 * Builds the FTP output API for COM callers on the base output API, using an FTP Config. It shows
 * the setup dialog and turns down signals with a warning.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;
using DrareNo;
using DrareNo.Base;

namespace DrareNo.FTP
{
    [ClassInterface(ClassInterfaceType.None)]
    public class OutputApi : Base.OutputBaseApi
    {
        public OutputApi()
            : base(new Config(), "a6ea83ac-ff4b-4fd5-84f1-30f15b63f2d8")
        {
        }

        /// <summary>
        /// Returns false without showing the dialog when the API is not initialised, and true only
        /// when the dialog closes with OK.
        /// </summary>
        public override bool Setup()
        {
            Application.EnableVisualStyles();

            if (!IsInitialized())
            {
                return false;
            }

            DlgSetup setup = new DlgSetup();
            setup.Init((Config)Config);
            return setup.ShowDialog() == DialogResult.OK;
        }

        /// <summary>
        /// Warns NotSupported but still returns true, so the call does not count as a failure.
        /// </summary>
        public override bool AddSignal(string currentType, string currentName)
        {
            Config.Warn(ErrorCode.NotSupported, "Not supported", "FTP.OutputApi.AddSignal:: AddSignal is not supported", null);
            return true;
        }
    }
}
