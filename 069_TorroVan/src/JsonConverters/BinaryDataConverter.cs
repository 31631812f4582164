/*
 * Replaces each BinaryData value during JSON serialization with a generated part name such as
 * "file1". It records that value's stream, file name and MIME type as a multipart item kept on the
 * converter. The JSON body then carries only these names, and the caller reads Parts afterwards to
 * send the content. Parts pile up across calls, so ClearPartsCollection must run between separate
 * requests.
 */
using System.Collections.Generic;
using System.Linq;
using TorroVan.LowLevel;
using TorroVan.Types;
using Newtonsoft.Json;
using System;
using System.Globalization;
using System.Text;
using System.Web;

namespace TorroVan.JsonConverters
{
    public class BinaryDataConverter : JsonConverter
    {
        /// <summary>
        /// Items are kept in the order they were serialized, and their names stay unique within
        /// this list.
        /// </summary>
        private readonly List<PostMultiPartItem> parts = new List<PostMultiPartItem>();

        public BinaryDataConverter()
        {
            this.EncodingToUse = Encoding.UTF8;
        }

        public BinaryDataConverter(Encoding selectedEncoding)
        {
            this.EncodingToUse = selectedEncoding;
        }

        public Encoding EncodingToUse { get; set; }

        public PostMultiPartItem[] Parts => this.parts.ToArray();

        public void ClearPartsCollection()
        {
            this.parts.Clear();
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {

            PostMultiPartItem part = new PostMultiPartItem();
            BinaryData binData = value as BinaryData;
            if (binData == null)
            {
                return;
            }
            part.Content = binData.GetReadingStream();
            part.FileName = binData.OriginalFileName;
            // The MIME type comes from the file name's extension.
            part.ContentType = MimeMapping.GetMimeMapping(part.FileName);

            int suffix = 1;
            string partName = "file";
            // Picks the lowest free number, ignoring letter case. With "file1" and "FILE2" already
            // present, suffix climbs from 1 to 3 and the part becomes "file3".
            while (this.parts.Any(p => string.Compare(p.Name, $"{partName}{suffix}", true, CultureInfo.InvariantCulture) == 0))
            {
                suffix++;
            }
            part.Name = $"{partName}{suffix}";
            this.parts.Add(part);
            writer.WriteValue(part.Name);
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            throw new NotSupportedException("Reading binary data from JSON is not supported.");
        }

        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(BinaryData);
        }
    }
}
