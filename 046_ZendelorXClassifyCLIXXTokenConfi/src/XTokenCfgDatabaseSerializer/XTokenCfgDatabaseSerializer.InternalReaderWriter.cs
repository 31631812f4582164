namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer {
    using System.Xml.Serialization;
    using System;
    using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase;
    using Zendelor.XClassify.CLIX.XTokenConfig;
    /// <summary>
    ///<para>This class is not intended to be used directly from source code.
    ///Instead, the C# xsd tool utility generates a class that derives from this
    ///and that does the reading, writing and type mapping. The source code for
    ///the derived class is typically compiled into a separate assembly
    ///which can be distributed and installed by a setup program.
    ///</para>
    ///<para>
    ///If the Xml schema changes, all derived classes should be regenerated.
    /// </para>
    /// <para>
    ///The xsd command line tool can be used as follows:
    /// </para>
    /// <para>
    /// (1) Generate the C# source code:
    /// </para>
    /// <para>
    /// C:\>xsd.exe mydata.xsd /c /l:c# /nologo /n:mynamespace
    /// </para>
    /// <para>
    /// where mydata.xsd contains the Xml schema for your data.
    /// </para>
    /// <para>
    /// (2) Compile the code for stand alone assembly:
    /// </para>
    /// <para>
    /// C:\>csc.exe /t:library /debug- /o mydata.serializer.dll mydata.cs
    /// </para>
    /// <para>
    /// when compiling the stand alone assembley, remove the /debug- switch to debug
    /// your serializer assembly.
    /// </para>
    /// </summary>

    internal class XTokenCfgDatabaseWriter : Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer.BaseWriter {

        /// <summary>
        /// Writes the whole database by passing it to the base writer's top-level routine; no
        /// events are raised on the write side.
        /// </summary>
        internal void Write(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase value) {
            Write9_XTokenCfgDatabase(value);
        }
    }

    /// <summary>
    /// Each override below calls the base read routine first and raises its event only after that
    /// routine returns, so a handler always receives the object in its read state.
    /// </summary>
    internal class XTokenCfgDatabaseReader : Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer.BaseReader {

        public event XTokenCfgDatabaseDeserializedHandler XTokenCfgDatabaseDeserialized;

        public event GeometryDeserializedHandler GeometryDeserialized;

        public event RangeDeserializedHandler RangeDeserialized;

        public event RectangleDeserializedHandler RectangleDeserialized;

        public event MapColumnDeserializedHandler MapColumnDeserialized;

        public event ColumnDeserializedHandler ColumnDeserialized;

        public event QualityDeserializedHandler QualityDeserialized;

        /// <summary>
        /// Raised for the root object after all of its nested parts have been read, so the
        /// geometry, range, rectangle, column and quality events for a document fire before this
        /// one.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase Read8_XTokenCfgDatabase(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase o = base.Read8_XTokenCfgDatabase(isNullable, checkType);
            // An event with no subscribers is null, so the check avoids a NullReferenceException
            // when nobody listens.
            if (this.XTokenCfgDatabaseDeserialized != null) {
                // The handler may receive null when the element is nil or absent and isNullable
                // allows it; handlers must cope with that.
                this.XTokenCfgDatabaseDeserialized(o);
            }
            return o;
        }

        /// <summary>
        /// Fires once per Geometry element read, so a database with many geometries raises it many
        /// times during one Read call.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry Read7_Geometry(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry o = base.Read7_Geometry(isNullable, checkType);
            if (this.GeometryDeserialized != null) {
                this.GeometryDeserialized(o);
            }
            return o;
        }

        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range Read6_Range(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range o = base.Read6_Range(isNullable, checkType);
            if (this.RangeDeserialized != null) {
                this.RangeDeserialized(o);
            }
            return o;
        }

        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle Read5_Rectangle(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle o = base.Read5_Rectangle(isNullable, checkType);
            if (this.RectangleDeserialized != null) {
                this.RectangleDeserialized(o);
            }
            return o;
        }

        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn Read4_MapColumn(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn o = base.Read4_MapColumn(isNullable, checkType);
            if (this.MapColumnDeserialized != null) {
                this.MapColumnDeserialized(o);
            }
            return o;
        }

        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column Read3_Column(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column o = base.Read3_Column(isNullable, checkType);
            if (this.ColumnDeserialized != null) {
                this.ColumnDeserialized(o);
            }
            return o;
        }

        /// <summary>
        /// Quality is read from a string rather than an element, so this fires for every text value
        /// parsed as a Quality.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality Read1_Quality(string s) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality o = base.Read1_Quality(s);
            if (this.QualityDeserialized != null) {
                this.QualityDeserialized(o);
            }
            return o;
        }

        /// <summary>
        /// The cast is needed because the base top-level routine returns object; it is the entry
        /// point that drives every Read override above.
        /// </summary>
        internal Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase Read() {
            return ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase)(this.Read9_XTokenCfgDatabase()));
        }
    }
}
