using System.Xml;
using Newtonsoft.Json;
using TorroVan.Types;
using System.Collections;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// This class contains the data to deserialize from a XML file
    /// </summary>
    public class DeserializationContext
    {

        /// <summary>
        /// The reader if reading an XML file
        /// </summary>
        public XmlTextReader XmlTextReader;

        /// <summary>
        /// The reader if reading a JSON file
        /// </summary>
        public JsonTextReader JsonTextReader;

        /// <summary>
        /// The error bag where the errors, warnings, and infbos messages are gathered
        /// </summary>
        public ErrorBag ErrorBag;

        /// <summary>
        /// The attachment (files) that are sent with the message
        /// </summary>
        private Hashtable attachments;

        /// <summary>
        /// Creates a new DeserializationContext
        /// </summary>
        /// <param name="xmlTextReader">the XML reader</param>
        /// <param name="errorBag">where to put the deserialization errors</param>
        public DeserializationContext(XmlTextReader xmlTextReader, ErrorBag errorBag)
        {

            this.XmlTextReader = xmlTextReader;
            this.ErrorBag = errorBag;
            this.attachments = new Hashtable();
        }

        /// <summary>
        /// Creates a new DeserializationContext
        /// </summary>
        /// <param name="jsonTextReader">the JSON reader</param>
        /// <param name="errorBag">where to put the deserialization errors</param>
        public DeserializationContext(JsonTextReader jsonTextReader, ErrorBag errorBag)
        {

            this.JsonTextReader = jsonTextReader;
            this.ErrorBag = errorBag;
            this.attachments = new Hashtable();
        }

        /// <summary>
        /// Adds an attachment to the context. This attachment is identified with a unique hash
        /// and can be referenced in the messages by RemoteReference classes, for data that
        /// are located in binary attachments.
        /// </summary>
        /// <param name="id">the attachment id</param>
        /// <param name="binaryData">the data</param>
        public void AddAttachment(int id, BinaryData binaryData)
        {
            this.attachments.Add(id, binaryData);
        }

        /// <summary>
        /// Retrieves a binary data from the context
        /// </summary>
        /// <param name="id">the id for the needed data</param>
        /// <returns></returns>
        public BinaryData GetAttachment(int id)
        {
            return (BinaryData)this.attachments[id];
        }

    }

}
