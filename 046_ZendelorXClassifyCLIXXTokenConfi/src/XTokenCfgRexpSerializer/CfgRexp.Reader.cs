/*
 * Extends the base XmlSerializer reader for XTokenCfgRexp documents so callers can observe each
 * object as it is read. Every ReadN override lets the base method build the object, passes the
 * result to the matching event's handlers, and then returns it unchanged. Handlers therefore run
 * synchronously whenever the base reader invokes these virtual methods. Handler lists sit in
 * private delegate fields whose add and remove accessors lock the reader instance. Read is the
 * entry point: it calls the top-level read step and casts the result to XTokenCfgRexp.
 */
using System;
using System.Xml.Serialization;
using System.Runtime.CompilerServices;

using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexpSerializer {
    /// <summary>
    /// Internal, so only this assembly can create one and subscribe to its events.
    /// </summary>
    internal class XTokenCfgRexpReader : XTokenCfgRexpSerializer.BaseReader {
        
        /// <summary>
        /// Holds the combined handlers for XTokenCfgRexpDeserialized, and null means none are
        /// attached. It is an explicit field because the event below supplies its own accessors.
        /// </summary>
        private XTokenCfgRexpDeserializedHandler XTokenCfgRexpDeserializedDelegate;
        public event XTokenCfgRexpDeserializedHandler XTokenCfgRexpDeserialized {
            // Synchronized locks on the reader instance, so concurrent subscriptions on one reader
            // cannot lose a handler while the delegate is recombined.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                XTokenCfgRexpDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                XTokenCfgRexpDeserializedDelegate -= value;
            }
        }
        
        /// <summary>
        /// Same pattern as above: one private delegate field and a locked add and remove pair per
        /// event, here for IgnoreChars objects.
        /// </summary>
        private IgnoreCharsDeserializedHandler IgnoreCharsDeserializedDelegate;
        public event IgnoreCharsDeserializedHandler IgnoreCharsDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                IgnoreCharsDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                IgnoreCharsDeserializedDelegate -= value;
            }
        }
        
        private IgnoreBlanksDeserializedHandler IgnoreBlanksDeserializedDelegate;
        public event IgnoreBlanksDeserializedHandler IgnoreBlanksDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                IgnoreBlanksDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                IgnoreBlanksDeserializedDelegate -= value;
            }
        }
        
        private IgnoreCaseDeserializedHandler IgnoreCaseDeserializedDelegate;
        public event IgnoreCaseDeserializedHandler IgnoreCaseDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                IgnoreCaseDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                IgnoreCaseDeserializedDelegate -= value;
            }
        }
        
        private MaxPercentDeserializedHandler MaxPercentDeserializedDelegate;
        public event MaxPercentDeserializedHandler MaxPercentDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                MaxPercentDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                MaxPercentDeserializedDelegate -= value;
            }
        }
        
        private MaxLocDistDeserializedHandler MaxLocDistDeserializedDelegate;
        public event MaxLocDistDeserializedHandler MaxLocDistDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                MaxLocDistDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                MaxLocDistDeserializedDelegate -= value;
            }
        }
        
        private MaxDistDeserializedHandler MaxDistDeserializedDelegate;
        public event MaxDistDeserializedHandler MaxDistDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                MaxDistDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                MaxDistDeserializedDelegate -= value;
            }
        }
        
        private MaxMatchesDeserializedHandler MaxMatchesDeserializedDelegate;
        public event MaxMatchesDeserializedHandler MaxMatchesDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                MaxMatchesDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                MaxMatchesDeserializedDelegate -= value;
            }
        }
        
        private PageBoundDeserializedHandler PageBoundDeserializedDelegate;
        public event PageBoundDeserializedHandler PageBoundDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                PageBoundDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                PageBoundDeserializedDelegate -= value;
            }
        }
        
        private StartPageDeserializedHandler StartPageDeserializedDelegate;
        public event StartPageDeserializedHandler StartPageDeserialized {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                StartPageDeserializedDelegate += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                StartPageDeserializedDelegate -= value;
            }
        }

        /// <summary>
        /// Overrides the base step that builds the XTokenCfgRexp root object; the event fires only
        /// after the base call returns.
        /// </summary>
        protected override XTokenCfgRexp.XTokenCfgRexp Read11_XTokenCfgRexp(bool isNullable, bool checkType) {
            XTokenCfgRexp.XTokenCfgRexp ret;
            ret = base.Read11_XTokenCfgRexp(isNullable, checkType);
            // Copying the field to a local before the null test means a handler removed on another
            // thread between the test and the call cannot turn the call into a null dereference.
            XTokenCfgRexpDeserializedHandler XTokenCfgRexpDeserializedDelegateCopy;
            XTokenCfgRexpDeserializedDelegateCopy = this.XTokenCfgRexpDeserializedDelegate;
            // With no subscribers the result is returned untouched; an exception thrown by a
            // handler propagates out of the read.
            if ((XTokenCfgRexpDeserializedDelegateCopy != null)) {
                XTokenCfgRexpDeserializedDelegateCopy(ret);
            }
            // The same instance the handlers received is returned, so changes a handler makes to
            // it are kept in the result.
            return ret;
        }
        
        /// <summary>
        /// Same sequence for IgnoreChars: base read, copy of the handler list, optional
        /// notification, then return.
        /// </summary>
        protected override IgnoreChars Read10_IgnoreChars(bool isNullable, bool checkType) {
            IgnoreChars ret;
            ret = base.Read10_IgnoreChars(isNullable, checkType);
            IgnoreCharsDeserializedHandler IgnoreCharsDeserializedDelegateCopy;
            IgnoreCharsDeserializedDelegateCopy = this.IgnoreCharsDeserializedDelegate;
            if ((IgnoreCharsDeserializedDelegateCopy != null)) {
                IgnoreCharsDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        protected override IgnoreBlanks Read9_IgnoreBlanks(bool isNullable, bool checkType) {
            IgnoreBlanks ret;
            ret = base.Read9_IgnoreBlanks(isNullable, checkType);
            IgnoreBlanksDeserializedHandler IgnoreBlanksDeserializedDelegateCopy;
            IgnoreBlanksDeserializedDelegateCopy = this.IgnoreBlanksDeserializedDelegate;
            if ((IgnoreBlanksDeserializedDelegateCopy != null)) {
                IgnoreBlanksDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        protected override IgnoreCase Read8_IgnoreCase(bool isNullable, bool checkType) {
            IgnoreCase ret;
            ret = base.Read8_IgnoreCase(isNullable, checkType);
            IgnoreCaseDeserializedHandler IgnoreCaseDeserializedDelegateCopy;
            IgnoreCaseDeserializedDelegateCopy = this.IgnoreCaseDeserializedDelegate;
            if ((IgnoreCaseDeserializedDelegateCopy != null)) {
                IgnoreCaseDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        /// <summary>
        /// Handlers get whatever the base returned, null included, so a handler must check the
        /// argument before using it.
        /// </summary>
        protected override MaxPercent Read7_MaxPercent(bool isNullable, bool checkType) {
            MaxPercent ret;
            ret = base.Read7_MaxPercent(isNullable, checkType);
            MaxPercentDeserializedHandler MaxPercentDeserializedDelegateCopy;
            MaxPercentDeserializedDelegateCopy = this.MaxPercentDeserializedDelegate;
            if ((MaxPercentDeserializedDelegateCopy != null)) {
                MaxPercentDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        protected override MaxLocDist Read6_MaxLocDist(bool isNullable, bool checkType) {
            MaxLocDist ret;
            ret = base.Read6_MaxLocDist(isNullable, checkType);
            MaxLocDistDeserializedHandler MaxLocDistDeserializedDelegateCopy;
            MaxLocDistDeserializedDelegateCopy = this.MaxLocDistDeserializedDelegate;
            if ((MaxLocDistDeserializedDelegateCopy != null)) {
                MaxLocDistDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        protected override MaxDist Read5_MaxDist(bool isNullable, bool checkType) {
            MaxDist ret;
            ret = base.Read5_MaxDist(isNullable, checkType);
            MaxDistDeserializedHandler MaxDistDeserializedDelegateCopy;
            MaxDistDeserializedDelegateCopy = this.MaxDistDeserializedDelegate;
            if ((MaxDistDeserializedDelegateCopy != null)) {
                MaxDistDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        /// <summary>
        /// Fires MaxMatchesDeserialized with the object; the isNullable and checkType arguments
        /// pass straight to the base unchanged.
        /// </summary>
        protected override MaxMatches Read4_MaxMatches(bool isNullable, bool checkType) {
            MaxMatches ret;
            ret = base.Read4_MaxMatches(isNullable, checkType);
            MaxMatchesDeserializedHandler MaxMatchesDeserializedDelegateCopy;
            MaxMatchesDeserializedDelegateCopy = this.MaxMatchesDeserializedDelegate;
            if ((MaxMatchesDeserializedDelegateCopy != null)) {
                MaxMatchesDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        /// <summary>
        /// If several PageBound handlers are attached, they run in subscription order on the thread
        /// doing the read.
        /// </summary>
        protected override PageBound Read3_PageBound(bool isNullable, bool checkType) {
            PageBound ret;
            ret = base.Read3_PageBound(isNullable, checkType);
            PageBoundDeserializedHandler PageBoundDeserializedDelegateCopy;
            PageBoundDeserializedDelegateCopy = this.PageBoundDeserializedDelegate;
            if ((PageBoundDeserializedDelegateCopy != null)) {
                PageBoundDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        /// <summary>
        /// The last of the per-type hooks, for StartPage objects.
        /// </summary>
        protected override StartPage Read2_StartPage(bool isNullable, bool checkType) {
            StartPage ret;
            ret = base.Read2_StartPage(isNullable, checkType);
            StartPageDeserializedHandler StartPageDeserializedDelegateCopy;
            StartPageDeserializedDelegateCopy = this.StartPageDeserializedDelegate;
            if ((StartPageDeserializedDelegateCopy != null)) {
                StartPageDeserializedDelegateCopy(ret);
            }
            return ret;
        }
        
        /// <summary>
        /// Read12_XTokenCfgRexp returns object. The cast throws InvalidCastException if it yields
        /// any other type, while a null result passes through as null.
        /// </summary>
        internal XTokenCfgRexp.XTokenCfgRexp Read() {
            Object o;
            o = Read12_XTokenCfgRexp();
            return ((XTokenCfgRexp.XTokenCfgRexp)(o));
        }
    }
}
