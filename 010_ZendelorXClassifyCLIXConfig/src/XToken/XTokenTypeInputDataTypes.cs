/*
 * Bit flags for the input kinds a token type takes; for example, Image|Fingerprint is 0x4|0x8 =
 * 0xC.
 */
using System;

namespace Zendelor.XClassify.CLIX.Config.XToken {
    [Flags]
    public enum XTokenTypeInputDataTypes {
        None = 0,
        CustomAttributes = 0x1,
        ImageAttributes = 0x2,
        Image = 0x4,
        Fingerprint = 0x8,
        Freetext = 0x10
    }
}
