/*
 * Lets the user pick image files through the standard Win32 open-file dialog. Chosen paths go into
 * ImagePaths only when the dialog returns true. The start folder falls back to the data directory
 * when none is stored or the stored one no longer exists.
 */
using System.IO;
using IPSxControls.Dialog;
using IPSxControls;
using IPSxCore;
using Microsoft.Win32;
using WPFLocalizeExtension.Engine;
using System.Windows;

namespace IPSxDesigner
{
    public class ImagesPickerDialog
    {
        public string[] ImagePaths { get; private set; }
        public string InitialPath
        {
            get { return initialPath ?? SystemVariables.GetDataDir(); }
            set { initialPath = value; }
        }
        private string initialPath = null;

        public bool? ShowDialog(Window owner = null, bool multiSelect = true)
        {
            // A stored folder that no longer exists is cleared so that InitialPath falls back to
            // SystemVariables.GetDataDir(); a null path also fails Directory.Exists and stays
            // null.
            if (!Directory.Exists(initialPath))
                initialPath = null;

            var dlg = new OpenFileDialog {Title = Babl.GetString("SelectImages"), Filter = Image.Filter, FilterIndex = 0};

            if (Directory.Exists(InitialPath))
                dlg.InitialDirectory = InitialPath;

            dlg.Multiselect = multiSelect;

            bool? result;
            if ((result = dlg.ShowDialog()) == true)
                ImagePaths = dlg.FileNames;

            return result;
        }
    }
}
