/*
 * Flag set for token design settings: None is zero, Configurable one bit.
 */
using System;

namespace Zendelor.XClassify.CLIX.Config.XToken {
    [Flags]
    public enum XTokenDesignOptions {
        None = 0x0,
        Configurable = 0x1
    }
}
