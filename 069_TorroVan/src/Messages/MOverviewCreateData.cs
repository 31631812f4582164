/*
 * Carries the settings of an overview-creation request on top of the inherited extraction request
 * data, and converts them to and from XML and JSON. Each write path emits the inherited members
 * first and then this class's own, nested inside an element or object whose name the caller may
 * override. Each read path loops over the children or properties and hands every name to
 * ReadFromXMLElem or ReadFromJSONElem, which try the base class before the names here. The copy
 * constructor gives the copy its own code list, which holds the same MCode items, and its own
 * options object.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


///<summary>
/// MOverviewCreateData
///</summary>
namespace TorroVan.Messages
{
    using Tools = ZalmeZa.Tools;
      [Serializable]
      public class MOverviewCreateData : TorroVan.Messages.MExtractionCreateData
      {
            /// <summary>
            /// Starts as an empty list, not null: the readers fill this existing instance and the
            /// writers enumerate it directly.
            /// </summary>
            public IList<TorroVan.Messages.MCode> Codes = new List<TorroVan.Messages.MCode>();
            /// <summary>
            /// This flag and the four after it are false on a new instance and are always written,
            /// in both formats, through the mandatory-bool helpers.
            /// </summary>
            public bool Group;
            public bool SkipBlankValues;
            public bool GenerateOverview;
            public bool GenerateContent;
            public bool GenerateChildren;
            /// <summary>
            /// Null until assigned or read, and the copy constructor keeps it null when the
            /// source's is null.
            /// </summary>
            public TorroVan.Messages.MPDFPasswordProtectionOptions EncryptionOptions;
            /// <summary>
            /// Null means no limit value was given; it is read and written only through the
            /// optional-int helpers.
            /// </summary>
            public int? PageLimit;
            public MOverviewCreateData () : base()
            {
                  InitializeSpecificFields();
            }

            /// <summary>
            /// base(toCopy) copies the inherited fields before this class's fields are copied.
            /// </summary>
            public MOverviewCreateData (MOverviewCreateData toCopy) : base(toCopy)
            {
			// A new list holding the same MCode references: adding or removing codes on the copy
			// leaves the source's list unchanged, but a change made inside a shared MCode shows in
			// both.
			Codes = new List<TorroVan.Messages.MCode>(toCopy.Codes);
			Group = toCopy.Group;
			SkipBlankValues = toCopy.SkipBlankValues;
			GenerateOverview = toCopy.GenerateOverview;
			GenerateContent = toCopy.GenerateContent;
			GenerateChildren = toCopy.GenerateChildren;
			// Activator.CreateInstance calls the runtime type's constructor that takes the source
			// object, so a subclass instance is copied as that subclass; if the runtime type has
			// no such constructor, the call throws.
			EncryptionOptions =  toCopy.EncryptionOptions != null ? (TorroVan.Messages.MPDFPasswordProtectionOptions)Activator.CreateInstance(toCopy.EncryptionOptions.GetType(), toCopy.EncryptionOptions) : null;
			PageLimit = toCopy.PageLimit;
            }

            /// <summary>
            /// InitializeSpecificFields has no body, so this runs only the base initialization and
            /// leaves this class's fields as they are.
            /// </summary>
            public override void Initialize()
            {
                  base.Initialize();
                  InitializeSpecificFields();
            }

            private void InitializeSpecificFields()
            {
            }

            #region XML Deserialization
            public override void ReadFromXML(DeserializationContext context)
            {
                  // The container sits at the reader's current depth, so its direct children are
                  // one level deeper: a container at depth 2 gives upperDepth 3, and only elements
                  // at depth 3 are dispatched.
                  int upperDepth = context.XmlTextReader.Depth + 1;
                  if (context.XmlTextReader.IsEmptyElement)
                  {
                        // We can make no progress as there is nothing inside the element, thus we should stop here
                        return;
                  }

                  do
                  {
                        // Advances one node per pass; deeper nodes and non-element nodes are
                        // passed over, and the first node shallower than upperDepth, the
                        // container's end tag, ends the loop.
                        context.XmlTextReader.Read();
                        if (context.XmlTextReader.Depth == upperDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                        {
                              // The tag name is pushed as error context so anything reported while
                              // reading this child names it, and it is popped again whether the
                              // tag matched or not.
                              context.ErrorBag.PushContext(context.XmlTextReader.Name);
                              if (!ReadFromXMLElem(context))
                              {
                                    // An unrecognised tag only adds a warning; reading goes on
                                    // with the next node.
                                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

                              }
                              context.ErrorBag.PopContext();
                        }
                        else if (context.XmlTextReader.Depth < upperDepth) break;
                  }while (true);
            }

            protected override bool ReadFromXMLElem(DeserializationContext context)
            {
                  // Inherited members are tried first, so a tag the base class handles never
                  // reaches the names below.
                  if (base.ReadFromXMLElem(context)) return true;

                  switch (context.XmlTextReader.Name)
                  {
                      case "codes":
                      {
                             // Each child named code is read with MCode as the expected type and
                             // added to the existing Codes list.
                             ListTools<TorroVan.Messages.MCode>.ReadListInElement(Codes, context, "code", typeof(TorroVan.Messages.MCode));
                            return true;
                      }
                      case "group":
                      {
                             // Each flag tag is read with the mandatory-bool helper, matching the
                             // writer used for it.
                             Group = Tools.XMLTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "skipBlankValues":
                      {
                             SkipBlankValues = Tools.XMLTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "generateOverview":
                      {
                             GenerateOverview = Tools.XMLTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "generateContent":
                      {
                             GenerateContent = Tools.XMLTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "generateChildren":
                      {
                             GenerateChildren = Tools.XMLTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "encryptionOptions":
                      {
                             // The value from ReadCompatibleObject is cast to the declared options
                             // type; a null stays null, and an object of an unrelated type makes
                             // the cast throw InvalidCastException.
                             EncryptionOptions = (TorroVan.Messages.MPDFPasswordProtectionOptions) Tools.XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MPDFPasswordProtectionOptions));
                            return true;
                      }
                      case "pageLimit":
                      {
                             // Uses the optional-int reader to match the optional-int writer, so
                             // PageLimit may come back null.
                             PageLimit = Tools.XMLTools.ReadOptionalIntInElement(context);
                            return true;
                      }
                  }

                  // False sends ReadFromXML down its unknown-tag warning path.
                  return false;

            }
            #endregion

            #region XML Serialization
            public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                  // A caller may choose the element name, as the codes loop does with code;
                  // otherwise the class name is the tag.
                  if (rootTagOverride != null)
                  {
                        context.XmlTextWriter.WriteStartElement(rootTagOverride);
                  }
                  else
                  {
                        context.XmlTextWriter.WriteStartElement("MOverviewCreateData");
                  }
                  // The sdstype attribute records the runtime type name only when the caller
                  // expected another type; a null defaultType or an exact match writes no
                  // attribute.
                  if (null != defaultType && !defaultType.Equals(GetType()))
                  {
                        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
                  }

                  // All fields go between this start tag and the matching end tag below, so
                  // WriteToXMLElem must not close the element itself.
                  WriteToXMLElem(context);

                  context.XmlTextWriter.WriteEndElement();
            }

            protected override void WriteToXMLElem(SerializationContext context)
            {
                  // Base fields are written first, and this class's fields follow in a fixed
                  // order.
                  base.WriteToXMLElem(context);

				// The codes wrapper is always written, empty when the list has no items, with one
				// code child per item.
				context.XmlTextWriter.WriteStartElement("codes");
				foreach (TorroVan.Messages.MCode item in Codes)
				{
					// Each item is written with MCode as the expected type.
					item.WriteToXML(context, "code", typeof(TorroVan.Messages.MCode));
				}
				context.XmlTextWriter.WriteEndElement();
				Tools.XMLTools.WriteMandatoryBoolInElement(Group, context, "group");
				Tools.XMLTools.WriteMandatoryBoolInElement(SkipBlankValues, context, "skipBlankValues");
				Tools.XMLTools.WriteMandatoryBoolInElement(GenerateOverview, context, "generateOverview");
				Tools.XMLTools.WriteMandatoryBoolInElement(GenerateContent, context, "generateContent");
				Tools.XMLTools.WriteMandatoryBoolInElement(GenerateChildren, context, "generateChildren");
				// EncryptionOptions is handed over even when null; what is written for null is up
				// to WriteMessageInElement.
				Tools.XMLTools.WriteMessageInElement(EncryptionOptions, context, "encryptionOptions", typeof(TorroVan.Messages.MPDFPasswordProtectionOptions));
				Tools.XMLTools.WriteOptionalIntInElement(PageLimit, context, "pageLimit");
            }
            #endregion

            #region JSON Serialization
            /// <summary>
            /// Writes an unnamed object, the form used for array items such as the codes entries
            /// below.
            /// </summary>
            public override void WriteToJSON(SerializationContext context, Type defaultType)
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

            /// <summary>
            /// Same content as the overload above, but preceded by a property name, for use as a
            /// member of an enclosing object.
            /// </summary>
            public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                  if (rootTagOverride != null)
                  {
                        context.JsonTextWriter.WritePropertyName(rootTagOverride);
                  }
                  else
                  {
                        context.JsonTextWriter.WritePropertyName("MOverviewCreateData");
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

            protected override void WriteToJSONElem(SerializationContext context)
            {
                  base.WriteToJSONElem(context);

				// codes is always written as an array, which is empty when the list is.
				context.JsonTextWriter.WritePropertyName("codes");
				context.JsonTextWriter.WriteStartArray();
				foreach (TorroVan.Messages.MCode item in Codes)
				{
					// Items sit inside an array, so the unnamed overload is used.
					item.WriteToJSON(context, typeof(TorroVan.Messages.MCode));
				}
				context.JsonTextWriter.WriteEndArray();
				Tools.JSONTools.WriteMandatoryBoolInElement(Group, context, "group");
				Tools.JSONTools.WriteMandatoryBoolInElement(SkipBlankValues, context, "skipBlankValues");
				Tools.JSONTools.WriteMandatoryBoolInElement(GenerateOverview, context, "generateOverview");
				Tools.JSONTools.WriteMandatoryBoolInElement(GenerateContent, context, "generateContent");
				Tools.JSONTools.WriteMandatoryBoolInElement(GenerateChildren, context, "generateChildren");
				Tools.JSONTools.WriteMessageInElement(EncryptionOptions, context, "encryptionOptions", typeof(TorroVan.Messages.MPDFPasswordProtectionOptions));
				Tools.JSONTools.WriteOptionalIntInElement(PageLimit, context, "pageLimit");
            }
            #endregion

            #region JSON Deserialization
            public override void ReadFromJSON(DeserializationContext context)
            {
                  // Runs until the EndObject closing this object. Each value must be fully
                  // consumed before control returns to the loop, or a nested EndObject would end
                  // it early.
                  while (context.JsonTextReader.TokenType != JsonToken.EndObject)
                  {
                        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                        {
                              if (!ReadFromJSONElem(context))
                              {
                                    // Skip moves past the whole value of an unknown property,
                                    // including any nested object or array.
                                    context.JsonTextReader.Skip();
                              }

                        }
                        // One token per pass; property-name tokens start a field, and other tokens
                        // are passed over.
                        context.JsonTextReader.Read();
                  }
            }

            protected override bool ReadFromJSONElem(DeserializationContext context)
            {
                  if (base.ReadFromJSONElem(context)) return true;

                  // The current token is a property name here, so Value holds that name.
                  switch (context.JsonTextReader.Value.ToString())
                  {
                      case "codes":
                      {
                             // The elements of the codes value are read as MCode, with code as the
                             // item name, into the existing list.
                             ListTools<TorroVan.Messages.MCode>.ReadListInJsonElement(Codes, context, "code", typeof(TorroVan.Messages.MCode));
                            return true;
                      }
                      case "group":
                      {
                             Group = Tools.JSONTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "skipBlankValues":
                      {
                             SkipBlankValues = Tools.JSONTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "generateOverview":
                      {
                             GenerateOverview = Tools.JSONTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "generateContent":
                      {
                             GenerateContent = Tools.JSONTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "generateChildren":
                      {
                             GenerateChildren = Tools.JSONTools.ReadMandatoryBoolInElement(context);
                            return true;
                      }
                      case "encryptionOptions":
                      {
							// Unlike the other cases, this one moves the reader off the property
							// name onto the value before ReadCompatibleObject runs.
							context.JsonTextReader.Read();
                             EncryptionOptions = (TorroVan.Messages.MPDFPasswordProtectionOptions) Tools.JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MPDFPasswordProtectionOptions));
                            return true;
                      }
                      case "pageLimit":
                      {
                             PageLimit = Tools.JSONTools.ReadOptionalIntInElement(context);
                            return true;
                      }
                  }

                  // False makes ReadFromJSON skip this property's value.
                  return false;
            }
            #endregion
      }
}
