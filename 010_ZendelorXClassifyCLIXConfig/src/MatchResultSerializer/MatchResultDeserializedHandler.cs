/*
 * Signature for callbacks that MatchResultReader gives the parsed MatchResult.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {
	using Zendelor.XClassify.CLIX.Config.MatchResult;

    internal delegate void MatchResultDeserializedHandler(MatchResult matchResult);
}
