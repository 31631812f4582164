/*
 * Gives the voting result serializer its default reader and writer, creating a fresh BaseReader or
 * BaseWriter for each operation.
 */
#pragma warning disable 1591

namespace Zendelor.XClassify.CLIX.Config.VotingResultSerializer {
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System.Xml;
    
    
    internal abstract class VotingResultSerializerBase : System.Xml.Serialization.XmlSerializer {
        
        /// <summary>
        /// Each call creates a new reader, so no parsing state carries over between calls.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new VotingResultSerializer.BaseReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new VotingResultSerializer.BaseWriter();
        }
    }
}

#pragma warning restore 1591
