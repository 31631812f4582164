// Stand-in part of the import component's script-object interop (Zendelor.Import.Interop): the image header
// info, PDF render settings and global variables that the add-in wrappers of 019_ZendelorAddIn hold.
using System.Collections.Generic;

namespace Zendelor.Import.Interop
{
    public class InfoFunctions
    {
        public short InfoBits { get; set; }
        public short InfoFormat { get; set; }
    }

    public class PDFProperties
    {
        public int XResolution { get; set; } = 200;
        public int YResolution { get; set; } = 200;
    }

    public class GlobalVariables
    {
        readonly Dictionary<string, object> m_Values = new Dictionary<string, object>();

        public object GetValue(string sValueName)
        {
            object value;
            return m_Values.TryGetValue(sValueName, out value) ? value : null;
        }

        public void SetValue(string sValueName, object ValueContent) { m_Values[sValueName] = ValueContent; }

        public void RemoveValue(string sValueName) { m_Values.Remove(sValueName); }
    }
}
