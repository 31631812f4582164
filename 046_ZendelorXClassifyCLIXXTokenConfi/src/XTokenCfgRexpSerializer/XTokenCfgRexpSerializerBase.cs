namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexpSerializer {
    using System.Xml.Serialization;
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
    internal abstract class XTokenCfgRexpSerializerBase : System.Xml.Serialization.XmlSerializer {
        /// <summary>
        /// Pattern settings are read by the base reader directly, with no override that raises
        /// events as the database reader does.
        /// </summary>
        protected override XmlSerializationReader CreateReader() {
            return new XTokenCfgRexpSerializer.BaseReader();
        }
        /// <summary>
        /// Each call builds a new writer, so no writer state carries over between Serialize calls.
        /// </summary>
        protected override XmlSerializationWriter CreateWriter() {
            return new XTokenCfgRexpSerializer.BaseWriter();
        }
    }
}
