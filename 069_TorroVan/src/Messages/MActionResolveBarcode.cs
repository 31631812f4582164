/*
 * Holds the settings of an action that resolves a barcode, and moves them to and from XML and
 * JSON. The barcode text comes either from an expression or, when UseImageAnalysis is set, from
 * binary content described by a mode, a base expression, a content expression, a mime type and
 * rendition options. Three variable names receive the resulting barcode, object and version ids.
 * Each reader loops over the child elements or properties of one object and hands each name to an
 * element reader that asks the base class first, so inherited fields and this class's fields are
 * read in one pass. Writers emit the base fields before this class's fields, in a fixed order.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Resolves a barcode into a richer knownledge. This action can either use a text encoded into the barcode itself, or use an analyzer module to analyze an image encoded into a binary content.
	/// </summary>
	[Serializable]
	public class MActionResolveBarcode : MAction
	{
		/// <summary>
		/// Flag that indicates if an image analysis is to be obtained. &amp;br;If set to [true]:  The binary content of interest is sent to an image analyzer module. &amp;br;If set to [false]:  The binary content is supposed to contain a text (a barcode text) directly.-
		/// </summary>
		public bool UseImageAnalysis;
		/// <summary>
		/// Expression giving the barcode text.
		/// </summary>
		public string BarcodeTextExpression;
		/// <summary>
		/// Mode in which the binary content expression is evaluated (see the BINARYCONTENTEXPRESSIONMODE_ constants).
		/// </summary>
		public string BinaryContentExpressionMode;
		/// <summary>
		/// Base expression for the binary content.
		/// </summary>
		public string BinaryContentExpressionBase;
		/// <summary>
		/// Binary content to decode barcodes. This binary content is submitted to the appropriate analyzer module
		/// </summary>
		public string BinaryContentExpression;
		/// <summary>
		/// Mimetype-expression for the binary content.
		/// </summary>
		public string BinaryContentMimeTypeExpression;
		/// <summary>
		/// Rendition options for the binary content.
		/// </summary>
		public MRenditionOptions BinaryContentRenditionOptions;
		/// <summary>
		/// Variable receiving the barcode id.
		/// </summary>
		public string ResultVariableBarcodeId;
		/// <summary>
		/// Variable receiving the object id.
		/// </summary>
		public string ResultVariableObjectId;
		/// <summary>
		/// Variable receiving the version id.
		/// </summary>
		public string ResultVariableVersionId;

		/// <summary>
		/// Calls only this class's field setup, whereas Initialize also reruns the base setup
		/// first.
		/// </summary>
		public MActionResolveBarcode()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base constructor copies the inherited fields, then each field of this class is taken
		/// from toCopy; strings are shared because they are immutable, while the rendition options
		/// get a new object.
		/// </summary>
		public MActionResolveBarcode(MActionResolveBarcode toCopy) : base(toCopy)
		{
			UseImageAnalysis = toCopy.UseImageAnalysis;
			BarcodeTextExpression = toCopy.BarcodeTextExpression;
			BinaryContentExpressionMode = toCopy.BinaryContentExpressionMode;
			BinaryContentExpressionBase = toCopy.BinaryContentExpressionBase;
			BinaryContentExpression = toCopy.BinaryContentExpression;
			BinaryContentMimeTypeExpression = toCopy.BinaryContentMimeTypeExpression;
			// The copy is built from the runtime type of the source options, so a subclass stays a
			// subclass; that type needs a public constructor taking one instance, or
			// CreateInstance throws MissingMethodException. A null source gives null rather than
			// an empty options object.
			BinaryContentRenditionOptions = toCopy.BinaryContentRenditionOptions == null ? null : (MRenditionOptions) System.Activator.CreateInstance(toCopy.BinaryContentRenditionOptions.GetType(), new object[] {toCopy.BinaryContentRenditionOptions});
			ResultVariableBarcodeId = toCopy.ResultVariableBarcodeId;
			ResultVariableObjectId = toCopy.ResultVariableObjectId;
			ResultVariableVersionId = toCopy.ResultVariableVersionId;
		}

		#region Initialization & cloning

		/// <summary>
		/// Resets in two steps, base fields first and then this class's, so anything set here can
		/// rely on the base state already being in place.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		/// <summary>
		/// Sets nothing, so Initialize leaves these fields as they were, and a new instance has
		/// false and nulls.
		/// </summary>
		private void InitializeSpecificFields()
		{
		}

		#endregion

		#region XML serialization

		/// <summary>
		/// Reads the children of the element the reader is on; depth is one level below that
		/// element, so only direct children are dispatched. Example: the element opens at depth 2,
		/// its fields sit at depth 3, and the loop stops on the end tag back at depth 2.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int depth = context.XmlTextReader.Depth + 1;

			// A self-closing element has no end tag and no children, so reading on would consume
			// nodes that come after it; returning leaves the reader where it was.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				// Text, whitespace and nodes deeper than the direct children match neither branch
				// and are passed over.
				if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed so that any entry recorded while reading this field
					// is reported under it, and it is popped afterwards whether or not the tag was
					// known.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
					{
						// An unknown tag does not stop reading: a warning is recorded and the loop
						// moves on to the next node.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Returns true when the current tag was consumed. The base class is asked first, so
		/// inherited tags never reach the switch; a name that neither knows returns false, and
		/// ReadFromXML then logs a warning.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}

			switch (context.XmlTextReader.Name)
			{
				case "useImageAnalysis":
					// The Mandatory readers are used for the flag, the mode and the content
					// expression, matching the Mandatory writers in WriteToXMLElem; every other
					// string uses the Optional pair.
					UseImageAnalysis = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "barcodeTextExpression":
					BarcodeTextExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "binaryContentExpressionMode":
					BinaryContentExpressionMode = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "binaryContentExpressionBase":
					BinaryContentExpressionBase = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "binaryContentExpression":
					BinaryContentExpression = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "binaryContentMimeTypeExpression":
					BinaryContentMimeTypeExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "binaryContentRenditionOptions":
					// The options element may describe a subtype, so it is read through
					// ReadCompatibleObject with MRenditionOptions as the expected type and then
					// cast back.
					BinaryContentRenditionOptions = (MRenditionOptions) XMLTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
					return true;
				case "resultVariableBarcodeId":
					ResultVariableBarcodeId = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "resultVariableObjectId":
					ResultVariableObjectId = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "resultVariableVersionId":
					ResultVariableVersionId = XMLTools.ReadOptionalStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Writes this action as one element, named rootTagOverride or the class name when that is
		/// null.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MActionResolveBarcode");
			}

			// The sdstype attribute is written only when a default type is given and differs from
			// the runtime type, for example when a subclass instance is written where the default
			// type is expected, so a reader can tell which class to build.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Base fields come first, then this class's fields in a fixed order; the readers match by
		/// tag name, so they do not depend on this order.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);

			XMLTools.WriteMandatoryBoolInElement(UseImageAnalysis, context, "useImageAnalysis");
			XMLTools.WriteOptionalStringInElement(BarcodeTextExpression, context, "barcodeTextExpression");
			XMLTools.WriteMandatoryStringInElement(BinaryContentExpressionMode, context, "binaryContentExpressionMode");
			XMLTools.WriteOptionalStringInElement(BinaryContentExpressionBase, context, "binaryContentExpressionBase");
			XMLTools.WriteMandatoryStringInElement(BinaryContentExpression, context, "binaryContentExpression");
			XMLTools.WriteOptionalStringInElement(BinaryContentMimeTypeExpression, context, "binaryContentMimeTypeExpression");
			// Written with MRenditionOptions as the default type, so an options subclass gets an
			// sdstype attribute, which ReadCompatibleObject uses on the read side.
			XMLTools.WriteMessageInElement(BinaryContentRenditionOptions, context, "binaryContentRenditionOptions", typeof(MRenditionOptions));
			XMLTools.WriteOptionalStringInElement(ResultVariableBarcodeId, context, "resultVariableBarcodeId");
			XMLTools.WriteOptionalStringInElement(ResultVariableObjectId, context, "resultVariableObjectId");
			XMLTools.WriteOptionalStringInElement(ResultVariableVersionId, context, "resultVariableVersionId");
		}

		#endregion
		
		#region JSON serialization		

		/// <summary>
		/// Writes the action as a bare object with no property name, for places such as array items
		/// where a name is not allowed.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType = null)
		{
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes a named property, using rootTagOverride or the class name as the name, and then
		/// the same object body as the unnamed overload.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MActionResolveBarcode");
			}

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Same fields in the same order as WriteToXMLElem, keeping the XML and JSON forms in step;
		/// a new field needs matching code in both writers and both readers.
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);

			JSONTools.WriteMandatoryBoolInElement(UseImageAnalysis, context, "useImageAnalysis");
			JSONTools.WriteOptionalStringInElement(BarcodeTextExpression, context, "barcodeTextExpression");
			JSONTools.WriteMandatoryStringInElement(BinaryContentExpressionMode, context, "binaryContentExpressionMode");
			JSONTools.WriteOptionalStringInElement(BinaryContentExpressionBase, context, "binaryContentExpressionBase");
			JSONTools.WriteMandatoryStringInElement(BinaryContentExpression, context, "binaryContentExpression");
			JSONTools.WriteOptionalStringInElement(BinaryContentMimeTypeExpression, context, "binaryContentMimeTypeExpression");
			JSONTools.WriteMessageInElement(BinaryContentRenditionOptions, context, "binaryContentRenditionOptions", typeof(MRenditionOptions));
			JSONTools.WriteOptionalStringInElement(ResultVariableBarcodeId, context, "resultVariableBarcodeId");
			JSONTools.WriteOptionalStringInElement(ResultVariableObjectId, context, "resultVariableObjectId");
			JSONTools.WriteOptionalStringInElement(ResultVariableVersionId, context, "resultVariableVersionId");
		}

		/// <summary>
		/// Walks the tokens of the current object until its EndObject. An unknown property has its
		/// whole value skipped, including any nested object or array, and the Read at the bottom
		/// then moves past it. Element readers must leave the reader on the last token of their
		/// value, or a nested EndObject would end this loop early.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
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

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			
			// The current token is a property name here, so Value holds that name.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "useImageAnalysis":
					UseImageAnalysis = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "barcodeTextExpression":
					BarcodeTextExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "binaryContentExpressionMode":
					BinaryContentExpressionMode = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "binaryContentExpressionBase":
					BinaryContentExpressionBase = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "binaryContentExpression":
					BinaryContentExpression = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "binaryContentMimeTypeExpression":
					BinaryContentMimeTypeExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "binaryContentRenditionOptions":
					// Moves from the property name onto the start of the options value before
					// handing the reader to ReadCompatibleObject.
					context.JsonTextReader.Read();
					BinaryContentRenditionOptions = (MRenditionOptions) JSONTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
					return true;
				case "resultVariableBarcodeId":
					ResultVariableBarcodeId = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "resultVariableObjectId":
					ResultVariableObjectId = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "resultVariableVersionId":
					ResultVariableVersionId = JSONTools.ReadOptionalStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		#endregion

		#region Constants

		/// <summary>
		/// The codes BinaryContentExpressionMode is meant to hold, one for each of the three modes
		/// named here.
		/// </summary>
		public static readonly string BINARYCONTENTEXPRESSIONMODE_RELATIVE_BATCH = "R";
		public static readonly string BINARYCONTENTEXPRESSIONMODE_RELATIVE_BASE = "B";
		public static readonly string BINARYCONTENTEXPRESSIONMODE_ABSOLUTE = "A";
		/// <summary>
		/// Static fields are set in textual order, so this array must stay below the three codes or
		/// it would hold nulls; a new mode must be added here too.
		/// </summary>
		public static readonly string[] ALL_BINARYCONTENTEXPRESSIONMODE = new string[] {BINARYCONTENTEXPRESSIONMODE_RELATIVE_BATCH, BINARYCONTENTEXPRESSIONMODE_RELATIVE_BASE, BINARYCONTENTEXPRESSIONMODE_ABSOLUTE};

		#endregion
	}
}
