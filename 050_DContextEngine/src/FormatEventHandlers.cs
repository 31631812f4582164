/*
 * Declares two delegate types hidden from COM, one carrying PreFormatArgs and one carrying
 * ValueFormatArgs.
 */
using System.Runtime.InteropServices;

namespace DContextEngine
{
    [ComVisible(false)]
    public delegate void PreFormatEventHandler(object sender, PreFormatArgs e);

    [ComVisible(false)]
    public delegate void ValueFormatEventHandler(object sender, ValueFormatArgs e);
}
