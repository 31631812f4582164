/*
 * Adds per-type notification hooks to the barcode config reader and gives the writer a thin entry
 * point. XTokenCfgBarcodeReader overrides each type-specific read method of BaseReader. Each
 * override lets the base method produce the object, passes it to any handlers subscribed to the
 * matching event, then returns it unchanged. Handlers live in private delegate fields that only
 * the event accessors change and only the overrides invoke. Read and Write start a whole-document
 * read or write through the base classes' top-level methods.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcodeSerializer
{
    using System;
    using System.Xml.Serialization;
    using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode;

    /// <summary>
    /// Each handler type serves one object type the reader reports, and receives the value exactly
    /// as the matching read override returns it.
    /// </summary>
    internal delegate void XTokenCfgBarcodeDeserializedHandler(XTokenCfgBarcode value);
    
    internal delegate void ColumnDeserializedHandler(Column value);
    
    internal delegate void MapColumnDeserializedHandler(MapColumn value);
    
    internal delegate void RectangleDeserializedHandler(Rectangle value);
    
    internal delegate void RangeDeserializedHandler(Range value);
    
    internal delegate void GeometryDeserializedHandler(Geometry value);

    internal class XTokenCfgBarcodeReader : XTokenCfgBarcodeSerializer.BaseReader
    {
        /// <summary>
        /// Backing field for the XTokenCfgBarcodeDeserialized event. It is null while nobody is
        /// subscribed, which the overrides test before invoking it.
        /// </summary>
        private XTokenCfgBarcodeDeserializedHandler XTokenCfgBarcodeDeserializedHandlerDelegate;
        
        private GeometryDeserializedHandler GeometryDeserializedHandlerDelegate;
        
        private RangeDeserializedHandler RangeDeserializedHandlerDelegate;
        
        private RectangleDeserializedHandler RectangleDeserializedHandlerDelegate;
        
        private MapColumnDeserializedHandler MapColumnDeserializedHandlerDelegate;
        
        private ColumnDeserializedHandler ColumnDeserializedHandlerDelegate;
        
        protected override XTokenCfgBarcode Read7_XTokenCfgBarcode(bool isNullable, bool checkType)
        {
            // The base read runs first, so a handler only sees the result of a base read that has
            // returned. An exception from the base read propagates before any handler is called.
            XTokenCfgBarcode object_ = base.Read7_XTokenCfgBarcode(isNullable, checkType);
            // The field is copied to a local before the null test, so a remove on another thread
            // between the test and the call cannot leave the call with a null delegate. The
            // handlers invoked are those subscribed at this moment.
            XTokenCfgBarcodeDeserializedHandler handler = this.XTokenCfgBarcodeDeserializedHandlerDelegate;
            if ((handler != null)) {
                // The value is passed as returned, so when the base returns null a handler
                // receives null. Handler exceptions are not caught and abort the read.
                handler(object_);
            }

            return object_;
        }
        
        /// <summary>
        /// Follows the same steps as Read7_XTokenCfgBarcode: base read, snapshot of the handler
        /// field, optional call, value returned unchanged.
        /// </summary>
        protected override Geometry Read6_Geometry(bool isNullable, bool checkType)
        {
            Geometry object_ = base.Read6_Geometry(isNullable, checkType);
            GeometryDeserializedHandler handler = this.GeometryDeserializedHandlerDelegate;
            if ((handler != null)) {
                handler(object_);
            }

            return object_;
        }
        
        protected override Range Read5_Range(bool isNullable, bool checkType)
        {
            Range object_ = base.Read5_Range(isNullable, checkType);
            RangeDeserializedHandler handler = this.RangeDeserializedHandlerDelegate;
            if ((handler != null)) {
                handler(object_);
            }

            return object_;
        }
        
        protected override Rectangle Read4_Rectangle(bool isNullable, bool checkType)
        {
            Rectangle object_ = base.Read4_Rectangle(isNullable, checkType);
            RectangleDeserializedHandler handler = this.RectangleDeserializedHandlerDelegate;
            if ((handler != null)) {
                handler(object_);
            }

            return object_;
        }
        
        protected override MapColumn Read3_MapColumn(bool isNullable, bool checkType)
        {
            MapColumn object_ = base.Read3_MapColumn(isNullable, checkType);
            MapColumnDeserializedHandler handler = this.MapColumnDeserializedHandlerDelegate;
            if ((handler != null)) {
                handler(object_);
            }

            return object_;
        }
        
        protected override Column Read2_Column(bool isNullable, bool checkType)
        {
            Column object_ = base.Read2_Column(isNullable, checkType);
            ColumnDeserializedHandler handler = this.ColumnDeserializedHandlerDelegate;
            if ((handler != null)) {
                handler(object_);
            }

            return object_;
        }

        /// <summary>
        /// Runs the top-level Read8 method for a whole document and casts its object result. A null
        /// result passes through the cast, while a result of any other type throws
        /// InvalidCastException.
        /// </summary>
        internal XTokenCfgBarcode Read()
        {
            return ((XTokenCfgBarcode)(Read8_XTokenCfgBarcode()));
        }
        
        /// <summary>
        /// The accessors are synchronized, which locks on this reader instance, so concurrent add
        /// and remove calls cannot lose an update to the multicast delegate. Raising the event
        /// takes no lock.
        /// </summary>
        public event XTokenCfgBarcodeDeserializedHandler XTokenCfgBarcodeDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.XTokenCfgBarcodeDeserializedHandlerDelegate += value;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.XTokenCfgBarcodeDeserializedHandlerDelegate -= value;
            }
        }
        
        public event GeometryDeserializedHandler GeometryDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.GeometryDeserializedHandlerDelegate += value;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.GeometryDeserializedHandlerDelegate -= value;
            }
        }
        
        public event RangeDeserializedHandler RangeDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.RangeDeserializedHandlerDelegate += value;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.RangeDeserializedHandlerDelegate -= value;
            }
        }
        
        public event RectangleDeserializedHandler RectangleDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.RectangleDeserializedHandlerDelegate += value;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.RectangleDeserializedHandlerDelegate -= value;
            }
        }
        
        public event MapColumnDeserializedHandler MapColumnDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.MapColumnDeserializedHandlerDelegate += value;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.MapColumnDeserializedHandlerDelegate -= value;
            }
        }
        
        public event ColumnDeserializedHandler ColumnDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.ColumnDeserializedHandlerDelegate += value;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.ColumnDeserializedHandlerDelegate -= value;
            }
        }
    }

    /// <summary>
    /// Writer counterpart that adds no hooks; Write forwards the value to BaseWriter's top-level
    /// Write8 method.
    /// </summary>
    internal class XTokenCfgBarcodeWriter : XTokenCfgBarcodeSerializer.BaseWriter
    {
        internal void Write(XTokenCfgBarcode value)
        {
            Write8_XTokenCfgBarcode(value);
        }
    }
}
