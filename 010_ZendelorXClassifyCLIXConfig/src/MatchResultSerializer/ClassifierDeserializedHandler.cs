/*
 * Signature for callbacks that MatchResultReader gives each parsed Classifier.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {
	using Zendelor.XClassify.CLIX.Config.MatchResult;

    internal delegate void ClassifierDeserializedHandler(Classifier classifier);
}
