/*
 * Wraps the protected Write5_MatchResult in an internal, typed Write so callers can serialize a
 * MatchResult directly with this writer.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {
	using System.Xml.Serialization;
	using System.Runtime.CompilerServices;
	using Zendelor.XClassify.CLIX.Config.MatchResult;

    internal class MatchResultWriter : MatchResultSerializer.BaseWriter {
        
        internal void Write(Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult value) {
            this.Write5_MatchResult(value);
        }
    }
}
