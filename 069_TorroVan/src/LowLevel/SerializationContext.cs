using System.Xml;
using System.Collections;
using TorroVan.Types;
using Newtonsoft.Json;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// This class contains the data to serialize into an XML file
    /// </summary>
    public class SerializationContext
    {

        /// <summary>
        /// The XML writer to use
        /// </summary>
        public XmlTextWriter XmlTextWriter;

        /// <summary>
        /// The JSON writer to use
        /// </summary>
        public JsonTextWriter JsonTextWriter;

        /// <summary>
        /// The list of attachments (files) in the structure
        /// </summary>
        private Hashtable hashTable;

        /// <summary>
        /// Creates a new serialization context
        /// </summary>
        /// <param name="xmlTextWriter">the XML writer to use</param>
        public SerializationContext(XmlTextWriter xmlTextWriter)
        {
            this.XmlTextWriter = xmlTextWriter;
            this.hashTable = new Hashtable();
        }

        /// <summary>
        /// Creates a new serialization context
        /// </summary>
        /// <param name="jsonTextWriter">the JSON writer to use</param>
        public SerializationContext(JsonTextWriter jsonTextWriter)
        {
            this.JsonTextWriter = jsonTextWriter;
            this.hashTable = new Hashtable();
        }

        /// <summary>
        /// Adds a binary data to the attachment list. A unique id is returned. Use this id in the RemoteReference
        /// class to hash the real attachment data.
        /// </summary>
        /// <param name="binaryData"></param>
        /// <returns></returns>
        public int AddAttachment(BinaryData binaryData)
        {
            int id = hashTable.Count + 1;
            hashTable.Add(id, binaryData);
            return id;
        }

        /// <summary>
        /// Returns the list of attachments referenced in the structure
        /// </summary>
        /// <returns></returns>
        public Hashtable GetAttachments()
        {
            return hashTable;
        }

    }

}
