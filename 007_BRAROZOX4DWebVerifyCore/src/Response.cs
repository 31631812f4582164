/*
 * Builds a single reply body in one of three forms: an XML tree, a byte blob or text. A null
 * ContentType marks the response as empty, and the first write decides which form it takes. After
 * that, CreateXMLElement rejects a non-XML type, and SetBLOB and SetText reject any earlier write,
 * by throwing InvalidDataException. GetBlob turns whichever form was stored into bytes, and
 * ToBase64String encodes those. The response also carries a request id, an error code and a
 * termination flag.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;

namespace BRAROZO.X4D.WebVerify.Core
{
    public class Response
    {
        public const string ContentTypePngImage = "image/png";
        public const string ContentTypeXml = "text/xml";
        private XmlDocument _doc;
        private XmlElement _root;

        public Response(int reqId = -1)
        {
            // CreateXMLElement builds the document only when ContentType is still null. Setting
            // ContentType to text/xml by hand before that first call leaves no document to append
            // to.
            ContentType = null;
            IsTerminationFlagged = false;
            // Without an argument, the request id is -1.
            RequestId = reqId;
        }

        public int RequestId { get; private set; }
        public string ContentType { get; set; }

        private int errorCode;
        public void SetError(int code)
        {
            errorCode = code;
        }

        public int ErrorCode
        {
            get { return errorCode; }
        }

        /// <summary>
        /// Any nonzero code counts as an error, and 0 means success.
        /// </summary>
        public bool IsError
        {
            get { return errorCode != 0; }
        }

        /// <summary>
        /// The first call creates the document, its utf-8 declaration and a "Root" element.
        /// Elements with no parent go under Root, and passing a returned element as parent nests
        /// children beneath it.
        /// </summary>
        public XmlElement CreateXMLElement(string name, XmlElement parent = null)
        {
            if (ContentType == null)
            {
                _doc = new XmlDocument();
                _doc.AppendChild(_doc.CreateXmlDeclaration("1.0", "utf-8", null));
                _root = _doc.CreateElement("Root");
                _doc.AppendChild(_root);
                ContentType = ContentTypeXml;
            }
            else if (ContentType != ContentTypeXml)
            {
                throw new InvalidDataException("you try to mix xml with " + ContentType);
            }
            var el = _doc.CreateElement(name);
            if(parent == null)
            {
                _root.AppendChild(el);
            }
            else
            {
                parent.AppendChild(el);
            }

            return el;
        }

        byte[] _blob;
        string _text;

        /// <summary>
        /// Works only on an empty response. A second call throws even if it uses the same content
        /// type.
        /// </summary>
        public void SetBLOB(byte[] blob, string contentType)
        {
            if (ContentType == null)
            {
                ContentType = contentType;
                _blob = blob;
            }
            else
            {
                throw new InvalidDataException("you try to set a blob into a non-empty Response");
            }
        }

        public void SetText(string text, string contentType)
        {
            if (ContentType == null)
            {
                ContentType = contentType;
                _text = text;
            }
            else
            {
                throw new InvalidDataException("you try to set a blob into a non-empty Response");
            }
        }


        public string ToBase64String()
        {
            return Convert.ToBase64String(GetBlob());
        }

        /// <summary>
        /// Checks in a fixed order: blob, then text, then XML. If nothing was set, it returns an
        /// empty array.
        /// </summary>
        public byte[] GetBlob()
        {
            if (_blob != null)
            {
                return _blob;
            }
            if(_text != null)
            {
                return Encoding.UTF8.GetBytes(_text);
            }
            if(_doc != null)
            {
                var sw = new StringWriter();
                var xw = new XmlTextWriter(sw);
                xw.Formatting = Formatting.Indented;
                _doc.WriteTo(xw);
                return Encoding.UTF8.GetBytes(sw.ToString());
            }
            return new byte[0];
        }

        /// <summary>
        /// The flag can only be set, never cleared.
        /// </summary>
        internal void SetTerminationFlag()
        {
            IsTerminationFlagged = true;
        }

        public bool IsTerminationFlagged { private set; get; }

        /// <summary>
        /// Serializes only the XML document and ignores any blob or text. With no XML created, _doc
        /// is null and this throws.
        /// </summary>
        public override string ToString()
        {
            var sw = new StringWriter();
            var xw = new XmlTextWriter(sw);
            xw.Formatting = Formatting.Indented;
            _doc.WriteTo(xw);
            return sw.ToString();
        }

    }
}
