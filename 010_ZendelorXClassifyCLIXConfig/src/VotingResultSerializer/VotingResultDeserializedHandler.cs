/*
 * Declares a void callback taking one VotingResult; the full name keeps it from resolving to the
 * same-named namespace.
 */
using Zendelor.XClassify.CLIX.Config.VotingResult;
namespace Zendelor.XClassify.CLIX.Config.VotingResultSerializer {
    public delegate void VotingResultDeserializedHandler(Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult votingResult);
}
