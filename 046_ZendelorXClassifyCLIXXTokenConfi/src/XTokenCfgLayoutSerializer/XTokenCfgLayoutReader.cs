/*
 * Raises a notification for each layout object as deserialization finishes building it, by
 * subclassing the layout BaseReader. Each of the four read overrides first calls the base read,
 * which consumes the whole element, and then invokes the matching handler with the finished
 * object. The layout read calls the StartPage, PageBound and Mode reads while its own element is
 * still open. So those three events fire first, in the order the children appear, and the
 * XTokenCfgLayoutDeserialized event comes last. The events only fire when this reader is passed to
 * an XTokenCfgLayoutSerializer constructor, so that its CreateReader returns it. Handlers must be
 * attached before deserializing starts.
 */
using System;
using System.Xml.Serialization;


namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayoutSerializer {

    internal class XTokenCfgLayoutReader : XTokenCfgLayoutSerializer.BaseReader {
        
        /// <summary>
        /// Each of these four fields holds the combined delegate list behind one event. It is null
        /// while nobody is subscribed, which is why every read override tests it before invoking.
        /// </summary>
        private XTokenCfgLayoutDeserializedHandler XTokenCfgLayoutDeserializedHandler;
        
        private ModeDeserializedHandler ModeDeserializedHandler;
        
        private PageBoundDeserializedHandler PageBoundDeserializedHandler;
        
        private StartPageDeserializedHandler StartPageDeserializedHandler;
        
        /// <summary>
        /// Runs only after base.Read5_XTokenCfgLayout has consumed the closing tag, so the handler
        /// sees a complete layout whose children have already raised their own events.
        /// </summary>
        protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout Read5_XTokenCfgLayout(bool isNullable, bool checkType) {
            global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout o;
            o = base.Read5_XTokenCfgLayout(isNullable, checkType);
            // An exception thrown by a handler propagates out of this method and ends the whole
            // read, so handlers should not throw for objects they merely inspect.
            if ((this.XTokenCfgLayoutDeserializedHandler != null)) {
                this.XTokenCfgLayoutDeserializedHandler(o);
            }
            return o;
        }
        
        /// <summary>
        /// Same pattern for Mode: when the handler runs, the element's text is already stored in
        /// __Value and its Global attribute is already applied.
        /// </summary>
        protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode Read4_Mode(bool isNullable, bool checkType) {
            global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode o;
            o = base.Read4_Mode(isNullable, checkType);
            if ((this.ModeDeserializedHandler != null)) {
                this.ModeDeserializedHandler(o);
            }
            return o;
        }
        
        /// <summary>
        /// For PageBound and StartPage the handler receives the parsed integer with
        /// __ValueSpecified already set or left false.
        /// </summary>
        protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound Read3_PageBound(bool isNullable, bool checkType) {
            global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound o;
            o = base.Read3_PageBound(isNullable, checkType);
            if ((this.PageBoundDeserializedHandler != null)) {
                this.PageBoundDeserializedHandler(o);
            }
            return o;
        }
        
        protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage Read2_StartPage(bool isNullable, bool checkType) {
            global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage o;
            o = base.Read2_StartPage(isNullable, checkType);
            if ((this.StartPageDeserializedHandler != null)) {
                this.StartPageDeserializedHandler(o);
            }
            return o;
        }
        
        /// <summary>
        /// Goes through the base entry point, so it yields null when the reader is not on an
        /// element and throws when the root has another name or namespace.
        /// </summary>
        internal global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout Read() {
            return ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout)(this.Read6_XTokenCfgLayout()));
        }
        
        public event XTokenCfgLayoutDeserializedHandler XTokenCfgLayoutDeserialized {
            // The Synchronized attribute locks the instance during add and remove, so two
            // concurrent subscriptions cannot overwrite each other's combined delegate.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.XTokenCfgLayoutDeserializedHandler = ((XTokenCfgLayoutDeserializedHandler)(System.Delegate.Combine(this.XTokenCfgLayoutDeserializedHandler, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.XTokenCfgLayoutDeserializedHandler = ((XTokenCfgLayoutDeserializedHandler)(System.Delegate.Remove(this.XTokenCfgLayoutDeserializedHandler, value)));
            }
        }
        
        public event ModeDeserializedHandler ModeDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.ModeDeserializedHandler = ((ModeDeserializedHandler)(System.Delegate.Combine(this.ModeDeserializedHandler, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.ModeDeserializedHandler = ((ModeDeserializedHandler)(System.Delegate.Remove(this.ModeDeserializedHandler, value)));
            }
        }
        
        public event PageBoundDeserializedHandler PageBoundDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.PageBoundDeserializedHandler = ((PageBoundDeserializedHandler)(System.Delegate.Combine(this.PageBoundDeserializedHandler, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.PageBoundDeserializedHandler = ((PageBoundDeserializedHandler)(System.Delegate.Remove(this.PageBoundDeserializedHandler, value)));
            }
        }
        
        public event StartPageDeserializedHandler StartPageDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.StartPageDeserializedHandler = ((StartPageDeserializedHandler)(System.Delegate.Combine(this.StartPageDeserializedHandler, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.StartPageDeserializedHandler = ((StartPageDeserializedHandler)(System.Delegate.Remove(this.StartPageDeserializedHandler, value)));
            }
        }
    }
}
