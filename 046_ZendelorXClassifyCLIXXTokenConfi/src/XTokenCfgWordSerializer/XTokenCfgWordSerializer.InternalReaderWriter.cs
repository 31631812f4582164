/*
 * Extends the base XML reader and writer for XTokenCfgWord so that callers can watch
 * deserialization as it happens. The reader overrides the base's per-type read methods for the
 * word object and its four limit types. Each override lets the base build the object, passes it to
 * any handler subscribed through the matching event, and returns it unchanged. Read starts a
 * whole-document read through the base's top-level method, and the writer's Write forwards to the
 * base's top-level write. Handlers must be subscribed on the reader before Read is called, or they
 * see no objects.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWordSerializer {
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    public delegate void MaxMappedPercentDeserializedHandler(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent p1);
    
    /// <remarks/>
    public delegate void XTokenCfgWordDeserializedHandler(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord p1);
    
    /// <remarks/>
    public delegate void MaxPercentDeserializedHandler(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent p1);
    
    /// <remarks/>
    public delegate void MaxLocDistDeserializedHandler(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist p1);
    
    /// <remarks/>
    public delegate void MaxMappedLocDistDeserializedHandler(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist p1);
    
    /// <remarks/>
    internal class XTokenCfgWordReader : XTokenCfgWordSerializer.BaseReader {
        /// <summary>
        /// Backing delegates for the five events below; each is null while nothing is subscribed,
        /// and the read overrides test for that before invoking.
        /// </summary>
        private XTokenCfgWordDeserializedHandler _xTokenCfgWordDeserialized;
        private MaxMappedPercentDeserializedHandler _maxMappedPercentDeserialized;
        private MaxPercentDeserializedHandler _maxPercentDeserialized;
        private MaxMappedLocDistDeserializedHandler _maxMappedLocDistDeserialized;
        private MaxLocDistDeserializedHandler _maxLocDistDeserialized;
        /// <summary>
        /// Runs the base read with the same isNullable and checkType flags and only adds the
        /// notification step. The handler receives exactly the value the base produced, and that
        /// same value is what this override returns.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord Read6_XTokenCfgWord(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord ret = base.Read6_XTokenCfgWord(isNullable, checkType);
            if ((this._xTokenCfgWordDeserialized != null)) {
                this._xTokenCfgWordDeserialized(ret);
            }
            return ret;
        }
        /// <summary>
        /// Same pattern as Read6_XTokenCfgWord, raising MaxMappedPercentDeserialized.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent Read5_MaxMappedPercent(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent ret = base.Read5_MaxMappedPercent(isNullable, checkType);
            if ((this._maxMappedPercentDeserialized != null)) {
                this._maxMappedPercentDeserialized(ret);
            }
            return ret;
        }
        /// <summary>
        /// Same pattern, raising MaxPercentDeserialized.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent Read4_MaxPercent(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent ret = base.Read4_MaxPercent(isNullable, checkType);
            if ((this._maxPercentDeserialized != null)) {
                this._maxPercentDeserialized(ret);
            }
            return ret;
        }
        /// <summary>
        /// Same pattern, raising MaxMappedLocDistDeserialized.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist Read3_MaxMappedLocDist(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist ret = base.Read3_MaxMappedLocDist(isNullable, checkType);
            if ((this._maxMappedLocDistDeserialized != null)) {
                this._maxMappedLocDistDeserialized(ret);
            }
            return ret;
        }
        /// <summary>
        /// Same pattern, raising MaxLocDistDeserialized.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist Read2_MaxLocDist(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist ret = base.Read2_MaxLocDist(isNullable, checkType);
            if ((this._maxLocDistDeserialized != null)) {
                this._maxLocDistDeserialized(ret);
            }
            return ret;
        }
        /// <summary>
        /// Entry point for a whole document: calls the base's top-level read and casts its object
        /// result back to XTokenCfgWord; a null result passes through the cast as null.
        /// </summary>
        internal Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord Read() {
            return ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord)(this.Read7_XTokenCfgWord()));
        }
        /// <remarks/>
        public event XTokenCfgWordDeserializedHandler XTokenCfgWordDeserialized {
            // Synchronized makes add and remove lock on this reader instance, so two subscriptions
            // cannot interleave and lose one another's combined delegate; every event below uses
            // the same scheme.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // Delegate.Combine appends value to the invocation list, so handlers run in
                // subscription order; combining with a null field simply yields value.
                this._xTokenCfgWordDeserialized = ((XTokenCfgWordDeserializedHandler)(System.Delegate.Combine(this._xTokenCfgWordDeserialized, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Delegate.Remove drops the last occurrence of value; removing the only handler
                // leaves null, which switches notification off again.
                this._xTokenCfgWordDeserialized = ((XTokenCfgWordDeserializedHandler)(System.Delegate.Remove(this._xTokenCfgWordDeserialized, value)));
            }
        }
        /// <remarks/>
        public event MaxMappedPercentDeserializedHandler MaxMappedPercentDeserialized {
            // Each remaining event repeats the same locked Combine and Remove scheme over its own
            // backing field.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this._maxMappedPercentDeserialized = ((MaxMappedPercentDeserializedHandler)(System.Delegate.Combine(this._maxMappedPercentDeserialized, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._maxMappedPercentDeserialized = ((MaxMappedPercentDeserializedHandler)(System.Delegate.Remove(this._maxMappedPercentDeserialized, value)));
            }
        }
        /// <remarks/>
        public event MaxPercentDeserializedHandler MaxPercentDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this._maxPercentDeserialized = ((MaxPercentDeserializedHandler)(System.Delegate.Combine(this._maxPercentDeserialized, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._maxPercentDeserialized = ((MaxPercentDeserializedHandler)(System.Delegate.Remove(this._maxPercentDeserialized, value)));
            }
        }
        /// <remarks/>
        public event MaxMappedLocDistDeserializedHandler MaxMappedLocDistDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this._maxMappedLocDistDeserialized = ((MaxMappedLocDistDeserializedHandler)(System.Delegate.Combine(this._maxMappedLocDistDeserialized, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._maxMappedLocDistDeserialized = ((MaxMappedLocDistDeserializedHandler)(System.Delegate.Remove(this._maxMappedLocDistDeserialized, value)));
            }
        }
        /// <remarks/>
        public event MaxLocDistDeserializedHandler MaxLocDistDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this._maxLocDistDeserialized = ((MaxLocDistDeserializedHandler)(System.Delegate.Combine(this._maxLocDistDeserialized, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._maxLocDistDeserialized = ((MaxLocDistDeserializedHandler)(System.Delegate.Remove(this._maxLocDistDeserialized, value)));
            }
        }
    }
    
    /// <remarks/>
    internal class XTokenCfgWordWriter : XTokenCfgWordSerializer.BaseWriter {
        /// <summary>
        /// Writes value as a complete document through the base's top-level write method, adding
        /// nothing beyond that call.
        /// </summary>
        internal void Write(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord value) {
            this.Write7_XTokenCfgWord(value);
        }
    }
}
