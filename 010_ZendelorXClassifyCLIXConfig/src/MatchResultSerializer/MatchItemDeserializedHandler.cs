/*
 * Signature for callbacks that MatchResultReader gives each parsed MatchItem.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {
	using Zendelor.XClassify.CLIX.Config.MatchResult;

    internal delegate void MatchItemDeserializedHandler(MatchItem matchItem);
}
