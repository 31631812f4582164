/*
 * Carries the parameters of a login (user, password, database, language and an on-behalf-of user)
 * and converts them to and from XML and JSON. WriteToXML and the JSON writers open the element or
 * object, add an sdstype marker when the runtime type differs from the expected one, and call the
 * matching Elem method for the fields. ReadFromXML and ReadFromJSON loop over the children and
 * send each name to the matching Elem reader. That reader returns whether it recognized the name,
 * which decides between a warning or skip and normal progress.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;

namespace TorroVan.Messages {
    /// <summary>
    /// The parameters of a login 
    /// </summary>
    [Serializable]
    public class MLogin : IMessage {


        /// <summary>
        /// User to login
        /// </summary>
        public MCode User;

        /// <summary>
        /// Password
        /// </summary>
        public String Password;

        /// <summary>
        /// Database name
        /// </summary>
        public MCode Database;

        /// <summary>
        /// Language
        /// </summary>
        public String Language;

        /// <summary>
        /// User on behalf of whom the login is done 
        /// </summary>
        public MCode OnBehalfOf;

        /// <summary>
        /// Default constructor of MLogin.
        /// </summary>
        public MLogin() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Value copy constructor of MLogin.
        /// </summary>
        /// <param name="toCopy"> object to be copied </param>
        public MLogin(MLogin toCopy) {
            // User, Database and OnBehalfOf are each copied through their runtime type's
            // one-argument constructor, keeping any MCode subclass. Null stays null.
            User = (toCopy.User != null) ? (MCode) Activator.CreateInstance(toCopy.User.GetType(), toCopy.User) : null;
            // String fields are assigned directly, since strings cannot be changed in place.
            Password = toCopy.Password;
            Database = (toCopy.Database != null) ? (MCode) Activator.CreateInstance(toCopy.Database.GetType(), toCopy.Database) : null;
            Language = toCopy.Language;
            OnBehalfOf = (toCopy.OnBehalfOf != null) ? (MCode) Activator.CreateInstance(toCopy.OnBehalfOf.GetType(), toCopy.OnBehalfOf) : null;
        }

        /// <summary>
        /// Method Initialize
        /// </summary>
        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        /// <inheritdoc/>
        public virtual void ReadFromXML(DeserializationContext context) {
            // Only elements exactly one level below the current one are dispatched. For a root at
            // depth 0, that means depth 1.
            int depth = context.XmlTextReader.Depth + 1;
            // An empty element has no children and no end tag, so returning here keeps the reader
            // from moving onto the next node.
            if (context.XmlTextReader.IsEmptyElement) {

                return;
            }

            while (true) {
                context.XmlTextReader.Read();
                // The tag name is pushed as the error context, so an unknown-tag warning is
                // recorded under that name.
                if (context.XmlTextReader.Depth==depth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth<depth) {
                    // Stops on the first node shallower than the children, usually this element's
                    // end tag.
                    break;
                }
            }
        }

        /// <inheritdoc/>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {

            // Names must match exactly, including case, so "onbehalfof" is treated as unknown.
            switch (context.XmlTextReader.Name) {
                case "user":
                    User = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "password":
                    // Password uses the mandatory string reader, while language below uses the
                    // optional one.
                    Password = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "database":
                    Database = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "language":
                    Language = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "onBehalfOf":
                    OnBehalfOf = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
            }

            return false; // Tag not Found
        }

        /// <inheritdoc/>
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType) {
            // A non-null rootTagOverride replaces the default "MLogin" element name. The sdstype
            // check below is unaffected by it.
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MLogin"); // Default tag name
            }

            // The runtime type name is written only when a non-null defaultType differs from it.
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <inheritdoc/>
        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMessageInElement(User, context, "user", typeof(MCode));
            // Password goes through the mandatory string writer and language through the optional
            // one, mirroring the read side.
            XMLTools.WriteMandatoryStringInElement(Password, context, "password");
            XMLTools.WriteMessageInElement(Database, context, "database", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(Language, context, "language");
            XMLTools.WriteMessageInElement(OnBehalfOf, context, "onBehalfOf", typeof(MCode));
        }

        /// <inheritdoc/>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
            // Writes an unnamed object. The overload taking rootTagOverride first writes a
            // property name.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc/>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
                context.JsonTextWriter.WritePropertyName("MLogin"); // Default tag name
            }

            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc/>
        protected virtual void WriteToJSONElem(SerializationContext context) {
            JSONTools.WriteMessageInElement(User, context, "user", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(Password, context, "password");
            JSONTools.WriteMessageInElement(Database, context, "database", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(Language, context, "language");
            JSONTools.WriteMessageInElement(OnBehalfOf, context, "onBehalfOf", typeof(MCode));
        }

        /// <inheritdoc/>
        public virtual void ReadFromJSON(DeserializationContext context) {
            // Runs until this object's closing brace, stepping over tokens that are not property
            // names.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                    if (!ReadFromJSONElem(context)) {
                        // Skip moves past the unknown property's whole value, so the Read that
                        // follows reaches the next property.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <inheritdoc/>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {

            // On a PropertyName token, Value holds the name that is switched on.
            switch (context.JsonTextReader.Value.ToString()) {
                case "user":
                    // Moves onto the value before reading the MCode. The database and onBehalfOf
                    // cases do the same.
                    context.JsonTextReader.Read();
                    User = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "password":
                    // The string helpers are called while the reader is still on the property
                    // name.
                    Password = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "database":
                    context.JsonTextReader.Read();
                    Database = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "language":
                    Language = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "onBehalfOf":
                    context.JsonTextReader.Read();
                    OnBehalfOf = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
            }

            return false;
        }
    }
}
