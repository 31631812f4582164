/*
 * Describes the "Layout" token type to the XToken configuration framework.
 * LayoutXTokenTypeDescriptor reports its name, display name, fingerprint input type, complexity
 * and behaviour flags, and hands out a LayoutXTokenDescriptor built once in its constructor. That
 * descriptor reports the same name with fixed design and match option values. All values are
 * constants, so every instance reports the same data.
 */
using System;

using Zendelor.XClassify.CLIX;
using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX {
    public class LayoutXTokenTypeDescriptor : Zendelor.XClassify.CLIX.Config.XToken.IXTokenTypeDescriptor {

        /// <summary>
        /// Created in the constructor and never replaced, so GetXTokenDescriptor returns the same
        /// instance on each call.
        /// </summary>
        private LayoutXTokenDescriptor _xtDescriptor;

        public string Name {
            get {
                return "Layout";
            }
        }

        public string DisplayName {
            get {
                return "Fingerprint XToken engine";
            }
        }
        
        public Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeInputDataTypes InputDataTypes {
            get {
                return Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeInputDataTypes.Fingerprint;
            }
        }

        public int Complexity {
            get {
                return 200;
            }
        }

        public Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeBehaviourOptions BehaviourOptions {
            get {
                // Combines the three flags with bitwise OR into one value.
                return (Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeBehaviourOptions.GeneratesXTokens | Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeBehaviourOptions.XTokensCreatable | Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeBehaviourOptions.DependsOnUniverse);
            }
        }

        public Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeDesignOptions DesignOptions {
            get {
                return (Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeDesignOptions)1;
            }
        }

        public Zendelor.XClassify.CLIX.Config.XToken.IXTokenDescriptor GetXTokenDescriptor() {
            return this._xtDescriptor;
        }

		public object GetConfigurationDialog() {
			throw new Exception("The method or operation is not implemented.");
		}

        public LayoutXTokenTypeDescriptor() {
            this._xtDescriptor = new LayoutXTokenDescriptor();
        }
    }

    /// <summary>
    /// Carries no state; each property returns a constant.
    /// </summary>
    public class LayoutXTokenDescriptor : Zendelor.XClassify.CLIX.Config.XToken.IXTokenDescriptor {

        public string Name {
            get {
                return "Layout";
            }
        }

        public Zendelor.XClassify.CLIX.Config.XToken.XTokenDesignOptions DesignOptions {
            get {
                return (Zendelor.XClassify.CLIX.Config.XToken.XTokenDesignOptions)1;
            }
        }

        public Zendelor.XClassify.CLIX.Config.XToken.XTokenMatchOptions MatchOptions {
            get {
                return (Zendelor.XClassify.CLIX.Config.XToken.XTokenMatchOptions)2;
            }
        }
    }
}
