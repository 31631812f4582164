/*
 * Serializer base whose reader and writer hooks return the BaseReader and BaseWriter types, so
 * serializing through a subclass uses them; warning 1591, about missing XML doc comments, is
 * suppressed here.
 */
#pragma warning disable 1591

namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {
    using System.Xml.Serialization;
    using System.Xml;
    
    internal abstract class MatchResultSerializerBase : System.Xml.Serialization.XmlSerializer {
        
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new MatchResultSerializer.BaseReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new MatchResultSerializer.BaseWriter();
        }
    }
}

#pragma warning restore 1591
