/*
 * Carries an old and a new password string and converts them to and from XML and JSON under the
 * names oldPassword and newPassword. In every read and write path, OldPassword goes through the
 * optional-string helpers and NewPassword through the mandatory-string helpers, so only the old
 * password is handled as optional. Reading assigns fields by name from the direct children or
 * properties; writing nests both values inside an element or object named by the caller or by the
 * class name.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


///<summary>
/// MPasswordChange
///</summary>
namespace TorroVan.Messages
{
    using Tools = ZalmeZa.Tools;
      [Serializable]
      public class MPasswordChange : IMessage
      {
            /// <summary>
            /// Handled as optional by all four read and write paths, and stays null when no value
            /// is read.
            /// </summary>
            public string OldPassword;
            /// <summary>
            /// Handled by the mandatory-string helpers in all four read and write paths.
            /// </summary>
            public string NewPassword;
            public MPasswordChange () : base()
            {
                  InitializeSpecificFields();
            }

            /// <summary>
            /// Copies both references; strings are immutable, so the two objects do not affect each
            /// other.
            /// </summary>
            public MPasswordChange (MPasswordChange toCopy) : base()
            {
			OldPassword = toCopy.OldPassword;
			NewPassword = toCopy.NewPassword;
            }

            /// <summary>
            /// InitializeSpecificFields is empty, so neither password is reset here.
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
                  // Only elements one level below the container are matched; the loop ends at the
                  // first node shallower than that, the container's end tag.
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
                              // The tag name is pushed as error context so a warning for this
                              // child carries it, and it is popped afterwards in either case.
                              context.ErrorBag.PushContext(context.XmlTextReader.Name);
                              if (!ReadFromXMLElem(context))
                              {
                                    // An unknown tag is logged as a warning and reading continues.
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
                      case "oldPassword":
                      {
                             // Uses the optional reader, unlike newPassword, matching the optional
                             // writer for this field.
                             OldPassword = Tools.XMLTools.ReadOptionalStringInElement(context);
                            return true;
                      }
                      case "newPassword":
                      {
                             NewPassword = Tools.XMLTools.ReadMandatoryStringInElement(context);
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
                        context.XmlTextWriter.WriteStartElement("MPasswordChange");
                  }
                  // A null defaultType or a matching runtime type leaves out the sdstype
                  // attribute.
                  if (null != defaultType && !defaultType.Equals(GetType()))
                  {
                        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
                  }

                  WriteToXMLElem(context);

                  context.XmlTextWriter.WriteEndElement();
            }

            protected virtual void WriteToXMLElem(SerializationContext context)
            {
				// Written with oldPassword first, then newPassword; the readers match by name, so
				// input order does not matter.
				Tools.XMLTools.WriteOptionalStringInElement(OldPassword, context, "oldPassword");
				Tools.XMLTools.WriteMandatoryStringInElement(NewPassword, context, "newPassword");
            }
            #endregion

            #region JSON Serialization
            /// <summary>
            /// Writes an unnamed object for use as an array item; the overload after it prefixes a
            /// property name.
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
                        context.JsonTextWriter.WritePropertyName("MPasswordChange");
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
				Tools.JSONTools.WriteOptionalStringInElement(OldPassword, context, "oldPassword");
				Tools.JSONTools.WriteMandatoryStringInElement(NewPassword, context, "newPassword");
            }
            #endregion

            #region JSON Deserialization
            /// <summary>
            /// Loops until the EndObject of this object, skipping unknown properties whole so their
            /// nested objects cannot end it.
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
                        context.JsonTextReader.Read();
                  }
            }

            protected virtual bool ReadFromJSONElem(DeserializationContext context)
            {
                  // The current token is a property name, so Value is the name being matched.
                  switch (context.JsonTextReader.Value.ToString())
                  {
                      case "oldPassword":
                      {
                             OldPassword = Tools.JSONTools.ReadOptionalStringInElement(context);
                            return true;
                      }
                      case "newPassword":
                      {
                             NewPassword = Tools.JSONTools.ReadMandatoryStringInElement(context);
                            return true;
                      }
                  }

                  // False makes ReadFromJSON skip the property's value.
                  return false;
            }
            #endregion
      }
}
