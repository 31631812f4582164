/*
 * Exposes a token's name and its design and match settings, read-only.
 */
namespace Zendelor.XClassify.CLIX.Config.XToken {
    public interface IXTokenDescriptor {
        string Name { get; }

        XTokenDesignOptions DesignOptions { get; }

        XTokenMatchOptions MatchOptions { get; }
    }
}
