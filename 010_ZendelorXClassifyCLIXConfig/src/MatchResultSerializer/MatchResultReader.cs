/*
 * Extends the MatchResult reader with three events. They fire after the base reader has parsed a
 * MatchResult, a MatchItem or a Classifier. Each override calls the base method first and only
 * then raises its event, so a handler receives the object in its finished state. Because the
 * events are raised during parsing, handlers must be attached before Read is called to see
 * anything.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {
	using System.Xml.Serialization;
	using System.Runtime.CompilerServices;
	using Zendelor.XClassify.CLIX.Config.MatchResult;

    internal class MatchResultReader : MatchResultSerializer.BaseReader {

        public MatchResultReader() {
        }

        public event MatchResultDeserializedHandler MatchResultDeserialized;

        public event MatchItemDeserializedHandler MatchItemDeserialized;

        public event ClassifierDeserializedHandler ClassifierDeserialized;
        
        protected override Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult Read4_MatchResult(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = base.Read4_MatchResult(isNullable, checkType);
            // Copying the event to a local before the null check avoids a null call if a handler
            // is removed on another thread in between.
            MatchResultDeserializedHandler matchResultDeserialized = this.MatchResultDeserialized;
            if (matchResultDeserialized!= null) {
                matchResultDeserialized(matchResult);
            }
            return matchResult;
        }
        
        /// <summary>
        /// Runs each time the base reader parses a MatchItem, so this event can fire many times
        /// during one Read.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem Read2_MatchItem(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem matchItem = base.Read2_MatchItem(isNullable, checkType);
            MatchItemDeserializedHandler matchItemDeserialized = this.MatchItemDeserialized;
            if (matchItemDeserialized!= null) {
                matchItemDeserialized(matchItem);
            }
            return matchItem;
        }
        
        /// <summary>
        /// Runs each time the base reader parses a Classifier.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.MatchResult.Classifier Read3_Classifier(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.MatchResult.Classifier classifier = base.Read3_Classifier(isNullable, checkType);
            ClassifierDeserializedHandler classifierDeserialized = this.ClassifierDeserialized;
            if (classifierDeserialized!= null) {
                classifierDeserialized(classifier);
            }
            return classifier;
        }
        
        /// <summary>
        /// Parses the whole document from its top-level element through Read5_MatchResult and casts
        /// the result to MatchResult.
        /// </summary>
        internal Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult Read() {
            return ((Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)(this.Read5_MatchResult()));
        }
    }
}
