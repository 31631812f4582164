// Stand-in for the xpdf core's GlobalParams (settings read from the PdfParams folder; it keeps the settings ConvertToPs sets) and Error (message output).
using System;
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("BRAROZO.X4D.PdfLib")]

namespace BRAROZO.X4D.PdfLib
{
    internal class GlobalParams
    {
        internal enum PSLevel { psLevel1, psLevel1Sep, psLevel2, psLevel2Sep, psLevel3, psLevel3Sep }

        internal static GlobalParams globalParams;

        private readonly string configPath;
        private int psPaperWidth = 595, psPaperHeight = 842;
        private bool psCrop = true, psExpandSmaller, psShrinkLarger = true, psCenter = true, psDuplex, psPreload, errQuiet;
        private bool psEmbedType1 = true, psEmbedTrueType = true, psEmbedCIDPostScript = true, psEmbedCIDTrueType = true;
        private PSLevel psLevel = PSLevel.psLevel2;
        private string textEncoding = "Latin1";

        /// <summary>
        /// Only the path is kept and no settings are read from it, whereas xpdf's GlobalParams
        /// parses its configuration file when it is constructed.
        /// </summary>
        internal GlobalParams(string path) { configPath = path; }

        /// <summary>
        /// Paper names match in any letter case here, whereas xpdf compares them exactly, so there
        /// only "A4" and "A3" are accepted for those sizes.
        /// </summary>
        internal bool setPSPaperSize(string size)
        {
            switch ((size ?? "").ToLowerInvariant())
            {
                case "match": psPaperWidth = psPaperHeight = -1; return true;
                case "letter": psPaperWidth = 612; psPaperHeight = 792; return true;
                case "legal": psPaperWidth = 612; psPaperHeight = 1008; return true;
                case "a4": psPaperWidth = 595; psPaperHeight = 842; return true;
                case "a3": psPaperWidth = 842; psPaperHeight = 1190; return true;
                default: return false;
            }
        }
        internal void setPSPaperWidth(int width) { psPaperWidth = width; }
        internal void setPSPaperHeight(int height) { psPaperHeight = height; }
        internal int getPSPaperWidth() { return psPaperWidth; }
        internal int getPSPaperHeight() { return psPaperHeight; }
        internal void setPSCrop(bool crop) { psCrop = crop; }
        internal bool getPSCrop() { return psCrop; }
        internal void setPSExpandSmaller(bool b) { psExpandSmaller = b; }
        internal void setPSShrinkLarger(bool b) { psShrinkLarger = b; }
        internal void setPSCenter(bool b) { psCenter = b; }
        internal void setPSDuplex(bool b) { psDuplex = b; }
        internal void setPSLevel(PSLevel level) { psLevel = level; }
        internal PSLevel getPSLevel() { return psLevel; }
        internal void setPSEmbedType1(bool b) { psEmbedType1 = b; }
        internal void setPSEmbedTrueType(bool b) { psEmbedTrueType = b; }
        internal void setPSEmbedCIDPostScript(bool b) { psEmbedCIDPostScript = b; }
        internal void setPSEmbedCIDTrueType(bool b) { psEmbedCIDTrueType = b; }
        internal void setPSPreload(bool b) { psPreload = b; }
        internal void setErrQuiet(bool b) { errQuiet = b; }
        internal bool getErrQuiet() { return errQuiet; }

        // The base-14 fonts come from PdfPig's own font tables, so there is nothing to set up.
        internal void setupBaseFonts(string dir) { }

        internal void setTextEncoding(string name) { textEncoding = name; }

        // The encoding named by setTextEncoding, or null when this machine does not know it.
        internal System.Text.Encoding getTextEncoding()
        {
            try { return System.Text.Encoding.GetEncoding(textEncoding == "Latin1" ? "ISO-8859-1" : textEncoding); }
            catch (ArgumentException) { return null; }
        }
    }

    internal class Error
    {
        internal enum ErrorCategory { errSyntaxWarning, errSyntaxError, errConfig, errCommandLine, errIO, errNotAllowed, errUnimplemented, errInternal }

        /// <summary>
        /// Prints the enum name as the category and takes no format arguments, whereas xpdf's
        /// error() formats its message printf-style and prints a readable category label.
        /// </summary>
        internal static void error(ErrorCategory category, long pos, string msg)
        {
            if (GlobalParams.globalParams != null && GlobalParams.globalParams.getErrQuiet()) return;
            Console.Error.WriteLine(pos >= 0 ? string.Format("{0} ({1}): {2}", category, pos, msg) : string.Format("{0}: {1}", category, msg));
        }
    }
}
