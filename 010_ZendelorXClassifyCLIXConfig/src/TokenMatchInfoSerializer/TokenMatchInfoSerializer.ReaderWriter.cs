/*
 * Attaches deserialization events to the token match info reader and gives its writer a typed
 * entry point. TokenMatchInfoReader overrides the per-type read methods for TokenMatchInfo,
 * XTokens, XToken, Match, MatchFragment, Words, WordToken and BoundingBox. In each, the base
 * method builds the object and the matching handler, if any, receives it before it is returned.
 * Each handler lives in its own private delegate field, changed only through the event's
 * synchronized add and remove accessors. Read starts at the top-level read method, and
 * TokenMatchInfoWriter.Write forwards to the top-level write method in the same way.
 */
#pragma warning disable 1591

namespace Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer {
    using System;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using Zendelor.XClassify.CLIX.Config.TokenMatchInfo;
    
    
    /// <summary>
    /// Lets a caller observe each object of the token match tree as soon as the base reader
    /// finishes it.
    /// </summary>
    internal class TokenMatchInfoReader : TokenMatchInfoSerializer.BaseReader {
        
        /// <summary>
        /// Each field stays null until its event gets a subscriber and returns to null after the
        /// last one is removed; the Read overrides check for null before invoking it.
        /// </summary>
        private TokenMatchInfoDeserializedHandler TokenMatchInfoDeserializedHandlerDelegate;
        
        private XTokensDeserializedHandler XTokensDeserializedHandlerDelegate;
        
        private XTokenDeserializedHandler XTokenDeserializedHandlerDelegate;
        
        private MatchDeserializedHandler MatchDeserializedHandlerDelegate;
        
        private MatchFragmentDeserializedHandler MatchFragmentDeserializedHandlerDelegate;
        
        private WordsDeserializedHandler WordsDeserializedHandlerDelegate;
        
        private WordTokenDeserializedHandler WordTokenDeserializedHandlerDelegate;

        private BoundingBoxDeserializedHandler BoundingBoxDeserializedHandlerDelegate;
        
        /// <summary>
        /// The handler runs after the base read returns, so it never sees a partly filled
        /// TokenMatchInfo. With several subscribers they run in subscription order, and an
        /// exception from one stops the read.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo Read9_TokenMatchInfo(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo o = base.Read9_TokenMatchInfo(isNullable, checkType);
            if ((this.TokenMatchInfoDeserializedHandlerDelegate != null)) {
                this.TokenMatchInfoDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        /// <summary>
        /// Same order as above: the XTokens object is complete before its handler runs.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.XTokens Read8_XTokens(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.XTokens o = base.Read8_XTokens(isNullable, checkType);
            if ((this.XTokensDeserializedHandlerDelegate != null)) {
                this.XTokensDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        /// <summary>
        /// The handler gets the same instance that is returned, so any change it makes to the
        /// XToken reaches the caller.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.XToken Read7_XToken(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.XToken o = base.Read7_XToken(isNullable, checkType);
            if ((this.XTokenDeserializedHandlerDelegate != null)) {
                this.XTokenDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.Match Read6_Match(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.Match o = base.Read6_Match(isNullable, checkType);
            if ((this.MatchDeserializedHandlerDelegate != null)) {
                this.MatchDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        /// <summary>
        /// MatchFragment follows the same pattern: the base read runs first, then the optional
        /// handler.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.MatchFragment Read5_MatchFragment(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.MatchFragment o = base.Read5_MatchFragment(isNullable, checkType);
            if ((this.MatchFragmentDeserializedHandlerDelegate != null)) {
                this.MatchFragmentDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.Words Read4_Words(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.Words o = base.Read4_Words(isNullable, checkType);
            if ((this.WordsDeserializedHandlerDelegate != null)) {
                this.WordsDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.WordToken Read3_WordToken(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.WordToken o = base.Read3_WordToken(isNullable, checkType);
            if ((this.WordTokenDeserializedHandlerDelegate != null)) {
                this.WordTokenDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        /// <summary>
        /// A BoundingBox subscriber runs once for each BoundingBox that the base reader builds
        /// through this method.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.TokenMatchInfo.BoundingBox Read2_BoundingBox(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.TokenMatchInfo.BoundingBox o = base.Read2_BoundingBox(isNullable, checkType);
            if ((this.BoundingBoxDeserializedHandlerDelegate != null))
            {
                this.BoundingBoxDeserializedHandlerDelegate(o);
            }
            return o;
        }
        
        /// <summary>
        /// Starts at the top-level method rather than at Read9_TokenMatchInfo and casts its object
        /// result back to TokenMatchInfo.
        /// </summary>
        internal Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo Read() {
            return ((Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo)(this.Read10_TokenMatchInfo()));
        }
        
        /// <summary>
        /// Add and remove lock on this reader instance, so concurrent subscriptions are each kept;
        /// Delegate.Combine with a null field yields just the new handler.
        /// </summary>
        public event TokenMatchInfoDeserializedHandler TokenMatchInfoDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.TokenMatchInfoDeserializedHandlerDelegate = ((TokenMatchInfoDeserializedHandler)(System.Delegate.Combine(this.TokenMatchInfoDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.TokenMatchInfoDeserializedHandlerDelegate = ((TokenMatchInfoDeserializedHandler)(System.Delegate.Remove(this.TokenMatchInfoDeserializedHandlerDelegate, value)));
            }
        }
        
        public event XTokensDeserializedHandler XTokensDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.XTokensDeserializedHandlerDelegate = ((XTokensDeserializedHandler)(System.Delegate.Combine(this.XTokensDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.XTokensDeserializedHandlerDelegate = ((XTokensDeserializedHandler)(System.Delegate.Remove(this.XTokensDeserializedHandlerDelegate, value)));
            }
        }
        
        public event XTokenDeserializedHandler XTokenDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.XTokenDeserializedHandlerDelegate = ((XTokenDeserializedHandler)(System.Delegate.Combine(this.XTokenDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.XTokenDeserializedHandlerDelegate = ((XTokenDeserializedHandler)(System.Delegate.Remove(this.XTokenDeserializedHandlerDelegate, value)));
            }
        }
        
        public event MatchDeserializedHandler MatchDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.MatchDeserializedHandlerDelegate = ((MatchDeserializedHandler)(System.Delegate.Combine(this.MatchDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.MatchDeserializedHandlerDelegate = ((MatchDeserializedHandler)(System.Delegate.Remove(this.MatchDeserializedHandlerDelegate, value)));
            }
        }
        
        public event MatchFragmentDeserializedHandler MatchFragmentDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.MatchFragmentDeserializedHandlerDelegate = ((MatchFragmentDeserializedHandler)(System.Delegate.Combine(this.MatchFragmentDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.MatchFragmentDeserializedHandlerDelegate = ((MatchFragmentDeserializedHandler)(System.Delegate.Remove(this.MatchFragmentDeserializedHandlerDelegate, value)));
            }
        }
        
        public event WordsDeserializedHandler WordsDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.WordsDeserializedHandlerDelegate = ((WordsDeserializedHandler)(System.Delegate.Combine(this.WordsDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.WordsDeserializedHandlerDelegate = ((WordsDeserializedHandler)(System.Delegate.Remove(this.WordsDeserializedHandlerDelegate, value)));
            }
        }
        
        public event WordTokenDeserializedHandler WordTokenDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.WordTokenDeserializedHandlerDelegate = ((WordTokenDeserializedHandler)(System.Delegate.Combine(this.WordTokenDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.WordTokenDeserializedHandlerDelegate = ((WordTokenDeserializedHandler)(System.Delegate.Remove(this.WordTokenDeserializedHandlerDelegate, value)));
            }
        }
        
        /// <summary>
        /// Uses the same locking and the same Combine and Remove pattern as the events above.
        /// </summary>
        public event BoundingBoxDeserializedHandler BoundingBoxDeserialized
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.BoundingBoxDeserializedHandlerDelegate = ((BoundingBoxDeserializedHandler)(System.Delegate.Combine(this.BoundingBoxDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.BoundingBoxDeserializedHandlerDelegate = ((BoundingBoxDeserializedHandler)(System.Delegate.Remove(this.BoundingBoxDeserializedHandlerDelegate, value)));
            }
        }
    }
    
    /// <summary>
    /// Typed front end for callers that hold a TokenMatchInfo and want the top-level write
    /// directly.
    /// </summary>
    internal class TokenMatchInfoWriter : TokenMatchInfoSerializer.BaseWriter {
        
        internal void Write(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo value) {
            this.Write10_TokenMatchInfo(value);
        }
    }
}

#pragma warning restore 1591
