// The start of the free-text viewer, which is in no folder: it keeps the command line for Form1 and shows it.
using System;
using System.Windows.Forms;

namespace FreeTextView
{
    static class Program
    {
        /// <summary>The command line: the files to open (a TIFF, a document free text .dft or a page free text .pft).</summary>
        public static string[] Args = new string[0];

        [STAThread]
        static void Main(string[] args)
        {
            Args = args;
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1());
        }
    }
}
