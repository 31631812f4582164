/*
 * Declares one method through which an implementer receives log message strings.
 */
using System.Windows;
using BRAROZO.X4D.Import.XImportExtension;

namespace BRAROZO.X4D.Import.Common
{
    public interface ITalk
    {
        void SendLogMessage(string Msg);        
    }

}
