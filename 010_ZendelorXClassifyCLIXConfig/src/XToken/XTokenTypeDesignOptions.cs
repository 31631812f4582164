/*
 * Bit flags for token-type design settings, combinable with bitwise OR.
 */
using System;

namespace Zendelor.XClassify.CLIX.Config.XToken {
    [Flags]
    public enum XTokenTypeDesignOptions {
        None = 0x0,
        Configurable = 0x1,
        HasOwnConfigurationDialog = 0x2

    }
}
