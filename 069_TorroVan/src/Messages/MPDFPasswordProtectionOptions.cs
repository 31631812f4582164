/*
 * Holds two strings, a password and an encryption strength, and converts them to and from XML and
 * JSON under the names encryptionPassword and encryptionStrength. The write methods place both
 * values inside an element or object named by the caller or by the class name, adding an sdstype
 * marker when the runtime type differs from the expected one. The read methods go through the
 * children or properties and assign each field by name. The strength constants are published here,
 * but nothing in this class compares EncryptionStrength with them.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


///<summary>
/// MPDFPasswordProtectionOptions
///</summary>
namespace TorroVan.Messages
{
    using Tools = ZalmeZa.Tools;
      [Serializable]
      public class MPDFPasswordProtectionOptions : IMessage
      {
            public static readonly string ENCRYPTIONSTRENGTH_BITS_128 = "128";
            public static readonly string ENCRYPTIONSTRENGTH_BITS_40 = "40";
            /// <summary>
            /// Lists both strength values, 128 first. Nothing here checks EncryptionStrength
            /// against this list, so any string read from XML or JSON is accepted.
            /// </summary>
            public static readonly string[] ALL_ENCRYPTIONSTRENGTH = new string[] { ENCRYPTIONSTRENGTH_BITS_128, ENCRYPTIONSTRENGTH_BITS_40 }; 
            /// <summary>
            /// Both fields are null until assigned or read.
            /// </summary>
            public string EncryptionPassword;
            public string EncryptionStrength;
            public MPDFPasswordProtectionOptions () : base()
            {
                  InitializeSpecificFields();
            }

            /// <summary>
            /// Only an interface is inherited, so base() is the object constructor. Strings are
            /// immutable, so copying the references already makes the copy independent.
            /// </summary>
            public MPDFPasswordProtectionOptions (MPDFPasswordProtectionOptions toCopy) : base()
            {
			EncryptionPassword = toCopy.EncryptionPassword;
			EncryptionStrength = toCopy.EncryptionStrength;
            }

            /// <summary>
            /// InitializeSpecificFields is empty, so Initialize leaves both fields unchanged.
            /// </summary>
            public virtual void Initialize()
            {
                  InitializeSpecificFields();
            }

            private void InitializeSpecificFields()
            {
            }

            #region XML Deserialization
            public virtual void ReadFromXML(DeserializationContext context)
            {
                  // A container at depth 1 gives upperDepth 2: only elements at depth 2 are
                  // matched, and reading a node at depth 1 or less, the end tag, stops the loop.
                  int upperDepth = context.XmlTextReader.Depth + 1;
                  if (context.XmlTextReader.IsEmptyElement)
                  {
                        // We can make no progress as there is nothing inside the element, thus we should stop here
                        return;
                  }

                  do
                  {
                        context.XmlTextReader.Read();
                        if (context.XmlTextReader.Depth == upperDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                        {
                              // The child's tag name is the error context while the child is
                              // handled, so a warning names it.
                              context.ErrorBag.PushContext(context.XmlTextReader.Name);
                              if (!ReadFromXMLElem(context))
                              {
                                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

                              }
                              context.ErrorBag.PopContext();
                        }
                        else if (context.XmlTextReader.Depth < upperDepth) break;
                  }while (true);
            }

            /// <summary>
            /// No base reader exists to try first, so unmatched names go straight to false.
            /// </summary>
            protected virtual bool ReadFromXMLElem(DeserializationContext context)
            {
                  switch (context.XmlTextReader.Name)
                  {
                      case "encryptionPassword":
                      {
                             // Both fields use the mandatory-string reader, matching the
                             // mandatory-string writers used below.
                             EncryptionPassword = Tools.XMLTools.ReadMandatoryStringInElement(context);
                            return true;
                      }
                      case "encryptionStrength":
                      {
                             EncryptionStrength = Tools.XMLTools.ReadMandatoryStringInElement(context);
                            return true;
                      }
                  }

                  return false;
            }
            #endregion

            #region XML Serialization
            public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                  if (rootTagOverride != null)
                  {
                        context.XmlTextWriter.WriteStartElement(rootTagOverride);
                  }
                  else
                  {
                        context.XmlTextWriter.WriteStartElement("MPDFPasswordProtectionOptions");
                  }
                  // sdstype records the subclass name only when the instance is written where
                  // another type is expected; a null defaultType writes none.
                  if (null != defaultType && !defaultType.Equals(GetType()))
                  {
                        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
                  }

                  WriteToXMLElem(context);

                  context.XmlTextWriter.WriteEndElement();
            }

            protected virtual void WriteToXMLElem(SerializationContext context)
            {
				// The password goes out as a plain string value like any other field.
				Tools.XMLTools.WriteMandatoryStringInElement(EncryptionPassword, context, "encryptionPassword");
				Tools.XMLTools.WriteMandatoryStringInElement(EncryptionStrength, context, "encryptionStrength");
            }
            #endregion

            #region JSON Serialization
            /// <summary>
            /// The unnamed overload, for array items; the next overload writes a property name
            /// first.
            /// </summary>
            public virtual void WriteToJSON(SerializationContext context, Type defaultType)
            {
                  context.JsonTextWriter.WriteStartObject();
                  if (null != defaultType && !defaultType.Equals(GetType()))
                  {
                        context.JsonTextWriter.WritePropertyName("sdstype");
                        context.JsonTextWriter.WriteValue(GetType().Name);
                  }

                  WriteToJSONElem(context);

                  context.JsonTextWriter.WriteEndObject();
            }

            public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                  if (rootTagOverride != null)
                  {
                        context.JsonTextWriter.WritePropertyName(rootTagOverride);
                  }
                  else
                  {
                        context.JsonTextWriter.WritePropertyName("MPDFPasswordProtectionOptions");
                  }
                  context.JsonTextWriter.WriteStartObject();
                  if (null != defaultType && !defaultType.Equals(GetType()))
                  {
                        context.JsonTextWriter.WritePropertyName("sdstype");
                        context.JsonTextWriter.WriteValue(GetType().Name);
                  }

                  WriteToJSONElem(context);

                  context.JsonTextWriter.WriteEndObject();
            }

            protected virtual void WriteToJSONElem(SerializationContext context)
            {
				Tools.JSONTools.WriteMandatoryStringInElement(EncryptionPassword, context, "encryptionPassword");
				Tools.JSONTools.WriteMandatoryStringInElement(EncryptionStrength, context, "encryptionStrength");
            }
            #endregion

            #region JSON Deserialization
            /// <summary>
            /// Ends at the EndObject of this object; unknown properties are skipped whole so a
            /// nested object in them cannot stop the loop early.
            /// </summary>
            public virtual void ReadFromJSON(DeserializationContext context)
            {
                  while (context.JsonTextReader.TokenType != JsonToken.EndObject)
                  {
                        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                        {
                              if (!ReadFromJSONElem(context))
                              {
                                    context.JsonTextReader.Skip();
                              }

                        }
                        // Each pass moves one token; only property-name tokens are dispatched.
                        context.JsonTextReader.Read();
                  }
            }

            protected virtual bool ReadFromJSONElem(DeserializationContext context)
            {
                  // The current token is a property name, so Value is its text.
                  switch (context.JsonTextReader.Value.ToString())
                  {
                      case "encryptionPassword":
                      {
                             EncryptionPassword = Tools.JSONTools.ReadMandatoryStringInElement(context);
                            return true;
                      }
                      case "encryptionStrength":
                      {
                             EncryptionStrength = Tools.JSONTools.ReadMandatoryStringInElement(context);
                            return true;
                      }
                  }

                  // False tells ReadFromJSON to skip the value.
                  return false;
            }
            #endregion
      }
}
