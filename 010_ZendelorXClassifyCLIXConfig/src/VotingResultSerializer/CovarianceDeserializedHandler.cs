/*
 * Declares a callback type that takes one Covariance and returns nothing.
 */
using Zendelor.XClassify.CLIX.Config.VotingResult;

namespace Zendelor.XClassify.CLIX.Config.VotingResultSerializer {
    public delegate void CovarianceDeserializedHandler(Covariance covariance);
}
