/*
 * Bit flags for token-type behaviour; each member has its own bit, so they combine with OR.
 */
using System;

namespace Zendelor.XClassify.CLIX.Config.XToken {
    [Flags]
    public enum XTokenTypeBehaviourOptions {
        None = 0x0,
        GeneratesXTokens = 0x1,
        DependsOnUniverse = 0x2,
        XTokensCreatable = 0x4
    }
}
