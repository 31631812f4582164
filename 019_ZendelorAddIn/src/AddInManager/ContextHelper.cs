using System;
using System.Linq;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// This class allows VSTA addins to get the DCore COM objects behind their field objects.
    /// </summary>
    public class ContextHelper
    {
        /// <summary>
        /// Construction throws unless Access matches the expected keyword exactly, with an ordinal,
        /// case-sensitive comparison.
        /// </summary>
        public ContextHelper(String Access)
        {
            if (Access != "ContextMagicKeyWord0815")
                throw new Exception("Access is not granted");
        }

        /// <summary>
        /// Gets the COM field from vsta field.
        /// </summary>
        /// <param name="field">The VSTA field for which you want the DCore COM object</param>
        /// <returns>DCore COM Object</returns>
        [CLSCompliantAttribute(false)]
        public Zendelor.DRID.Interop.IField GetCOMFieldFromVSTAField(Zendelor.AddIn.DRID.Field field)
        {
            // Returns the field's internal COM object directly, so changes made through it affect
            // the same engine field.
            return field.m_InternalDerivedCOMObject;
        }
    }
}
