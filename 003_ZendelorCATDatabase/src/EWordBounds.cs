/*
 * Bit flags picking which word bounds to ignore; both together give 3.
 */
using System;

namespace Zendelor.CAT.Database
{
    [Flags]
    public enum EWordBounds
    {
        /// <summary>
        /// Zero, so no bound is ignored.
        /// </summary>
        RespectBoth = 0, 
        IgnoreStop = 1, 
        IgnoreStart = 2,
        None = RespectBoth,
    }
}
