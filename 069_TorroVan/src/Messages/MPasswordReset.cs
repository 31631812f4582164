/*
 * Carries a mail string and a nested MCode named database, and converts them to and from XML and
 * JSON. Mail uses the mandatory-string helpers. Database is written through the message helpers
 * with MCode as the expected type and read back through ReadCompatibleObject, then cast to MCode.
 * The copy constructor builds a new MCode of the source's runtime type, so the copy holds its own
 * nested object.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


///<summary>
/// MPasswordReset
///</summary>
namespace TorroVan.Messages
{
    using Tools = ZalmeZa.Tools;
      [Serializable]
      public class MPasswordReset : IMessage
      {
            /// <summary>
            /// Read and written only through the mandatory-string helpers.
            /// </summary>
            public string Mail;
            /// <summary>
            /// Null until assigned or read; the cast on reading also accepts a subclass of MCode.
            /// </summary>
            public MCode Database;
            public MPasswordReset () : base()
            {
                  InitializeSpecificFields();
            }

            public MPasswordReset (MPasswordReset toCopy) : base()
            {
			Mail = toCopy.Mail;
			// Activator.CreateInstance calls the runtime type's constructor that takes the source,
			// so a subclass is copied as that subclass; a null source value stays null, and a type
			// lacking such a constructor makes this throw.
			Database =  toCopy.Database != null ? (MCode)Activator.CreateInstance(toCopy.Database.GetType(), toCopy.Database) : null;
            }

            /// <summary>
            /// InitializeSpecificFields is empty, so Initialize changes neither field.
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
                  // A container at depth 1 gives upperDepth 2; elements at depth 2 are dispatched,
                  // and the end tag at depth 1 ends the loop.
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
                              // The tag name frames any error reported for this child and is
                              // popped once the child is handled.
                              context.ErrorBag.PushContext(context.XmlTextReader.Name);
                              if (!ReadFromXMLElem(context))
                              {
                                    // Unknown tags produce a warning, not a failure.
                                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

                              }
                              context.ErrorBag.PopContext();
                        }
                        else if (context.XmlTextReader.Depth < upperDepth) break;
                  }while (true);
            }

            protected virtual bool ReadFromXMLElem(DeserializationContext context)
            {
                  switch (context.XmlTextReader.Name)
                  {
                      case "mail":
                      {
                             Mail = Tools.XMLTools.ReadMandatoryStringInElement(context);
                            return true;
                      }
                      case "database":
                      {
                             // A null result stays null; an object that is not an MCode makes the
                             // cast throw InvalidCastException.
                             Database = (TorroVan.Messages.MCode) Tools.XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));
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
                        context.XmlTextWriter.WriteStartElement("MPasswordReset");
                  }
                  // sdstype is written only when the runtime type differs from a non-null
                  // defaultType.
                  if (null != defaultType && !defaultType.Equals(GetType()))
                  {
                        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
                  }

                  WriteToXMLElem(context);

                  context.XmlTextWriter.WriteEndElement();
            }

            protected virtual void WriteToXMLElem(SerializationContext context)
            {
				Tools.XMLTools.WriteMandatoryStringInElement(Mail, context, "mail");
				// Passes MCode as the expected type, the same type the readers cast to.
				Tools.XMLTools.WriteMessageInElement(Database, context, "database", typeof(TorroVan.Messages.MCode));
            }
            #endregion

            #region JSON Serialization
            /// <summary>
            /// The unnamed form for array items; the overload below adds a property name before the
            /// object.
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
                        context.JsonTextWriter.WritePropertyName("MPasswordReset");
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
				Tools.JSONTools.WriteMandatoryStringInElement(Mail, context, "mail");
				Tools.JSONTools.WriteMessageInElement(Database, context, "database", typeof(TorroVan.Messages.MCode));
            }
            #endregion

            #region JSON Deserialization
            /// <summary>
            /// Stops at the EndObject of this object; an unknown property's value is skipped whole
            /// so a nested object cannot end the loop early.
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
                        // Moves one token per pass; only property names are dispatched.
                        context.JsonTextReader.Read();
                  }
            }

            protected virtual bool ReadFromJSONElem(DeserializationContext context)
            {
                  // The current token is a property name, so Value is that name.
                  switch (context.JsonTextReader.Value.ToString())
                  {
                      case "mail":
                      {
                             Mail = Tools.JSONTools.ReadMandatoryStringInElement(context);
                            return true;
                      }
                      case "database":
                      {
							// Moves the reader from the property name onto the value before
							// ReadCompatibleObject runs, as MOverviewCreateData does for
							// encryptionOptions.
							context.JsonTextReader.Read();
                             Database = (TorroVan.Messages.MCode) Tools.JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));
                            return true;
                      }
                  }

                  // False makes ReadFromJSON skip the value of this property.
                  return false;
            }
            #endregion
      }
}
