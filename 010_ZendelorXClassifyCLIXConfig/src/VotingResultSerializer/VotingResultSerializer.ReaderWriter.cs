/*
 * Extends the voting-result reader and writer. The reader raises an event as each VotingResult,
 * Classifier, Class and Covariance object is read, and the writer exposes one call that writes a
 * whole VotingResult. Each override lets the base method build the object first and only then
 * passes it to subscribers, so handlers receive the object exactly as the base returned it.
 */
#pragma warning disable 1591

namespace Zendelor.XClassify.CLIX.Config.VotingResultSerializer {
    using System.Xml.Serialization;
    
    internal class VotingResultReader : VotingResultSerializer.BaseReader {
        
        public event VotingResultDeserializedHandler VotingResultDeserialized;
        
        public event ClassifierDeserializedHandler ClassifierDeserialized;
        
        public event ClassDeserializedHandler ClassDeserialized;
        
        public event CovarianceDeserializedHandler CovarianceDeserialized;
        
        protected override Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult Read5_VotingResult(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult o = base.Read5_VotingResult(isNullable, checkType);
            // The delegate is copied to a local before the null check, so an unsubscribe on
            // another thread between the check and the call cannot leave a null to invoke; with no
            // subscribers the object is simply returned.
            VotingResultDeserializedHandler handler = this.VotingResultDeserialized;
            if ((handler != null)) {
                handler(o);
            }
            return o;
        }
        
        protected override Zendelor.XClassify.CLIX.Config.VotingResult.Classifier Read4_Classifier(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.VotingResult.Classifier o = base.Read4_Classifier(isNullable, checkType);
            ClassifierDeserializedHandler handler = this.ClassifierDeserialized;
            if ((handler != null)) {
                handler(o);
            }
            return o;
        }
        
        protected override Zendelor.XClassify.CLIX.Config.VotingResult.Class Read3_Class(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.VotingResult.Class o = base.Read3_Class(isNullable, checkType);
            ClassDeserializedHandler handler = this.ClassDeserialized;
            if ((handler != null)) {
                handler(o);
            }
            return o;
        }
        
        protected override Zendelor.XClassify.CLIX.Config.VotingResult.Covariance Read2_Covariance(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.VotingResult.Covariance o = base.Read2_Covariance(isNullable, checkType);
            CovarianceDeserializedHandler handler = this.CovarianceDeserialized;
            if ((handler != null)) {
                handler(o);
            }
            return o;
        }
        
        /// <summary>
        /// Entry point: calls Read6_VotingResult and casts its result to VotingResult, which throws
        /// InvalidCastException if the result is some other type.
        /// </summary>
        internal Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult Read() {
            return ((Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult)(this.Read6_VotingResult()));
        }
    }
    
    internal class VotingResultWriter : VotingResultSerializer.BaseWriter {
        
        /// <summary>
        /// Serializes the given VotingResult through Write6_VotingResult.
        /// </summary>
        internal void Write(Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult value) {
            this.Write6_VotingResult(value);
        }
    }
}

#pragma warning restore 1591
