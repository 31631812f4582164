/*
 * Holds the settings for exporting an object and moves them to and from XML and JSON. The settings
 * are a mode code, binarization options for images, JPEG quality, PDF rasterization options, an
 * export directory, an object expression and an optional script. String settings with fixed
 * choices have their codes listed in static constants and ALL_ arrays, but no method here checks a
 * field against them. Every reader and writer defers to MAction first, then handles this class's
 * fields in one switch or one fixed sequence. BinarizationMode, ExportDirectory and
 * ObjectExpression use the mandatory helpers; every other field uses the optional ones and is
 * nullable.
 */
using System;
using System.Linq;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// Export to JalneVo object
	/// </summary>
	[Serializable()]
	public class MActionExportToJalnevo : MAction
	{
		/// <summary>
		/// Binarization mode. Choose between basic or advanced binarization.
		/// </summary>
		public static readonly string BINARIZATIONMODE_BASIC = "BA";
		/// <summary>
		/// The two binarization mode codes are two-letter strings that are stored and serialized in
		/// BinarizationMode exactly as given.
		/// </summary>
		public static readonly string BINARIZATIONMODE_ADVANCED = "AD";
		/// <summary>
		/// Lists both codes in declaration order. Nothing in this class reads the array, so a
		/// BinarizationMode outside it is still read and written unchanged.
		/// </summary>
		public static readonly string[] ALL_BINARIZATIONMODE = { BINARIZATIONMODE_BASIC, BINARIZATIONMODE_ADVANCED};
		/// <summary>
		/// One of three settings read and written through the mandatory string helpers; the others
		/// are ExportDirectory and ObjectExpression.
		/// </summary>
		public string BinarizationMode;
		/// <summary>
		/// For images only. Allow JPEG2000 format
		/// </summary>
		public bool? AllowJpeg2000;
		/// <summary>
		/// For images only. Engine used to binarize images.
		/// </summary>
		public static readonly string BINARIZEENGINE_NONE = "None";
		public static readonly string BINARIZEENGINE_FIXED = "Fixed";
		public static readonly string BINARIZEENGINE_AUTOMATIC = "Automatic";
		/// <summary>
		/// Holds the three engine codes, None first. BinarizeEngine itself is an optional free
		/// string, so null and unlisted values pass through the readers and writers.
		/// </summary>
		public static readonly string[] ALL_BINARIZEENGINE = { BINARIZEENGINE_NONE, BINARIZEENGINE_FIXED, BINARIZEENGINE_AUTOMATIC};
		public string BinarizeEngine;
		/// <summary>
		/// Smoothness for binary image generation
		/// </summary>
		public int? BinarizeSmooth;
		/// <summary>
		/// Threshold to use for binary image generation
		/// </summary>
		public int? BinarizeThreshold;
		/// <summary>
		/// Brightness to use for binary image generation
		/// </summary>
		public int? BinarizeBrightness;
		/// <summary>
		/// Contrast to use for binary image generation
		/// </summary>
		public int? BinarizeContrast;
		/// <summary>
		/// Color not to take into account in binary color remove (Red, Green, Blue or Grey).
		/// </summary>
		public static readonly string BINARIZEDROPOUTMODE_NONE = "None";
		public static readonly string BINARIZEDROPOUTMODE_RED = "Red";
		public static readonly string BINARIZEDROPOUTMODE_GREEN = "Green";
		public static readonly string BINARIZEDROPOUTMODE_BLUE = "Blue";
		public static readonly string BINARIZEDROPOUTMODE_GREY = "Grey";
		/// <summary>
		/// Five dropout codes, None first. BinarizeDropoutThreshold and BinarizeDropoutDelta are
		/// separate nullable ints with no link to this array in the code.
		/// </summary>
		public static readonly string[] ALL_BINARIZEDROPOUTMODE = { BINARIZEDROPOUTMODE_NONE, BINARIZEDROPOUTMODE_RED, BINARIZEDROPOUTMODE_GREEN, BINARIZEDROPOUTMODE_BLUE, BINARIZEDROPOUTMODE_GREY};
		public string BinarizeDropoutMode;
		/// <summary>
		/// Threshold used with BinarizeDropoutMode.
		/// </summary>
		public int? BinarizeDropoutThreshold;
		/// <summary>
		/// Delta used with BinarizeDropoutMode.
		/// </summary>
		public int? BinarizeDropoutDelta;
		/// <summary>
		/// Quality of saved jpeg image.
		/// </summary>
		public int? JpegQuality;
		/// <summary>
		/// Horizontal DPI used to rasterize pdf.
		/// </summary>
		public int? PdfRasterizeDpiX;
		/// <summary>
		/// Vertical DPI used to rasterize pdf.
		/// </summary>
		public int? PdfRasterizeDpiY;
		/// <summary>
		/// Color used to rasterize pdf.
		/// </summary>
		public static readonly string PDFRASTERCOLOR_AUTO = "Auto";
		public static readonly string PDFRASTERCOLOR_GREYSCALE = "Greyscale";
		public static readonly string PDFRASTERCOLOR_COLOR = "Color";
		/// <summary>
		/// Three raster color codes for PdfRasterColor, which the readers and writers do not
		/// enforce either.
		/// </summary>
		public static readonly string[] ALL_PDFRASTERCOLOR = { PDFRASTERCOLOR_AUTO, PDFRASTERCOLOR_GREYSCALE, PDFRASTERCOLOR_COLOR};
		public string PdfRasterColor;
		/// <summary>
		/// Directory where to dump exported object.
		/// </summary>
		public string ExportDirectory;
		/// <summary>
		/// Object to be exported.
		/// </summary>
		public string ObjectExpression;
		/// <summary>
		/// Optional script.
		/// </summary>
		public string Script;

		/// <summary>
		/// Every setting starts null here: the nullable ints and bool default to null, and the
		/// type-specific step assigns nothing.
		/// </summary>
		public MActionExportToJalnevo()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copies every setting after the base copy. All fields are strings or nullable value
		/// types, so later assignments to one object never show in the other.
		/// </summary>
		public MActionExportToJalnevo(MActionExportToJalnevo toCopy) : base(toCopy as MAction)
		{
			this.BinarizationMode = toCopy.BinarizationMode;
			this.AllowJpeg2000 = toCopy.AllowJpeg2000;
			this.BinarizeEngine = toCopy.BinarizeEngine;
			this.BinarizeSmooth = toCopy.BinarizeSmooth;
			this.BinarizeThreshold = toCopy.BinarizeThreshold;
			this.BinarizeBrightness = toCopy.BinarizeBrightness;
			this.BinarizeContrast = toCopy.BinarizeContrast;
			this.BinarizeDropoutMode = toCopy.BinarizeDropoutMode;
			this.BinarizeDropoutThreshold = toCopy.BinarizeDropoutThreshold;
			this.BinarizeDropoutDelta = toCopy.BinarizeDropoutDelta;
			this.JpegQuality = toCopy.JpegQuality;
			this.PdfRasterizeDpiX = toCopy.PdfRasterizeDpiX;
			this.PdfRasterizeDpiY = toCopy.PdfRasterizeDpiY;
			this.PdfRasterColor = toCopy.PdfRasterColor;
			this.ExportDirectory = toCopy.ExportDirectory;
			this.ObjectExpression = toCopy.ObjectExpression;
			this.Script = toCopy.Script;
		}

        /// <summary>
        /// Runs the base reset and the empty type-specific step; this override assigns none of the
        /// export settings.
        /// </summary>
        public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}


        private void InitializeSpecificFields()
		{
		}

        /// <summary>
        /// For an element at depth 1, each setting tag at depth 2 is dispatched, nodes at depth 3
        /// that a field reader did not consume are passed over, and the end tag back at depth 1
        /// breaks the loop. A self-closing element returns at once, leaving every setting as it
        /// was.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
		{
			//check if an element is empty
			if (context.XmlTextReader.IsEmptyElement) return;

			//jump into subelements
			int loopDepthRef = context.XmlTextReader.Depth + 1;
			// The loop ends only through the break. At end of input Read returns false and Depth
			// is 0, which is below loopDepthRef, so truncated XML also ends the loop instead of
			// spinning.
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == loopDepthRef)
				{
					// Whitespace, comments and other non-element nodes at child depth are ignored.
					if (context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);

						// A tag that neither the base nor this class knows is only reported as a
						// warning; reading goes on with the next sibling.
						if (!this.ReadFromXMLElem(context))
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

						context.ErrorBag.PopContext();
					}
				}
				//while not reaching end of parent element
				else if (context.XmlTextReader.Depth < loopDepthRef)
					break;
			}
		}

		/// <summary>
		/// Inherited MAction tags are claimed by the base first; only names it rejects are matched
		/// against the export settings below.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if ( base.ReadFromXMLElem(context) )
				return true;

			var reader = context.XmlTextReader;
			// The switch compares names exactly, so a differently cased tag falls to default and
			// is reported as unknown.
			switch( reader.Name )
			{
				case "binarizationMode":
					// A mandatory reader, as for exportDirectory and objectExpression below.
					BinarizationMode = XMLTools.ReadMandatoryStringInElement( context );
					break;
				case "allowJpeg2000":
					// An absent tag leaves AllowJpeg2000 at its previous value, which is null on a
					// new object.
					AllowJpeg2000 = XMLTools.ReadOptionalBoolInElement( context );
					break;
				case "binarizeEngine":
					BinarizeEngine = XMLTools.ReadOptionalStringInElement( context );
					break;
				case "binarizeSmooth":
					// Each int setting below uses the optional int reader and is assigned only
					// when its tag appears; otherwise it keeps its previous value, null on a new
					// object.
					BinarizeSmooth = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeThreshold":
					BinarizeThreshold = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeBrightness":
					BinarizeBrightness = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeContrast":
					BinarizeContrast = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeDropoutMode":
					BinarizeDropoutMode = XMLTools.ReadOptionalStringInElement( context );
					break;
				case "binarizeDropoutThreshold":
					BinarizeDropoutThreshold = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeDropoutDelta":
					BinarizeDropoutDelta = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "jpegQuality":
					JpegQuality = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "pdfRasterizeDpiX":
					PdfRasterizeDpiX = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "pdfRasterizeDpiY":
					PdfRasterizeDpiY = XMLTools.ReadOptionalIntInElement( context );
					break;
				case "pdfRasterColor":
					PdfRasterColor = XMLTools.ReadOptionalStringInElement( context );
					break;
				case "exportDirectory":
					ExportDirectory = XMLTools.ReadMandatoryStringInElement( context );
					break;
				case "objectExpression":
					ObjectExpression = XMLTools.ReadMandatoryStringInElement( context );
					break;
				case "script":
					Script = XMLTools.ReadOptionalStringInElement( context );
					break;
				// Unknown names return false, so ReadFromXML records a warning instead of failing.
				default:
					return false;
			}
			return true;
		}

        /// <summary>
        /// Without an override the element takes the class name. The sdstype attribute is written
        /// only when a default type is given and differs from the runtime type, and it must come
        /// before WriteToXMLElem because XmlWriter refuses attributes after child content.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //check name override
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionExportToJalnevo");

            if (defaultType != null)
                if (!defaultType.Equals(GetType()))
                    context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes the base fields first, then this class's settings in a fixed order. The readers
        /// match by name, so input does not have to follow this order.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryStringInElement(BinarizationMode,context, "binarizationMode");
			XMLTools.WriteOptionalBoolInElement(AllowJpeg2000,context, "allowJpeg2000");
			XMLTools.WriteOptionalStringInElement(BinarizeEngine,context, "binarizeEngine");
			XMLTools.WriteOptionalIntInElement(BinarizeSmooth,context, "binarizeSmooth");
			XMLTools.WriteOptionalIntInElement(BinarizeThreshold,context, "binarizeThreshold");
			XMLTools.WriteOptionalIntInElement(BinarizeBrightness,context, "binarizeBrightness");
			XMLTools.WriteOptionalIntInElement(BinarizeContrast,context, "binarizeContrast");
			XMLTools.WriteOptionalStringInElement(BinarizeDropoutMode,context, "binarizeDropoutMode");
			XMLTools.WriteOptionalIntInElement(BinarizeDropoutThreshold,context, "binarizeDropoutThreshold");
			XMLTools.WriteOptionalIntInElement(BinarizeDropoutDelta,context, "binarizeDropoutDelta");
			XMLTools.WriteOptionalIntInElement(JpegQuality,context, "jpegQuality");
			XMLTools.WriteOptionalIntInElement(PdfRasterizeDpiX,context, "pdfRasterizeDpiX");
			XMLTools.WriteOptionalIntInElement(PdfRasterizeDpiY,context, "pdfRasterizeDpiY");
			XMLTools.WriteOptionalStringInElement(PdfRasterColor,context, "pdfRasterColor");
			// Together with binarizationMode above and objectExpression below, this is one of the
			// settings written with the mandatory helper.
			XMLTools.WriteMandatoryStringInElement(ExportDirectory,context, "exportDirectory");
			XMLTools.WriteMandatoryStringInElement(ObjectExpression,context, "objectExpression");
			XMLTools.WriteOptionalStringInElement(Script,context, "script");
		}

        /// <summary>
        /// Unnamed object form, suited to array items; when needed, sdstype is the first property.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null)
                if (!defaultType.Equals(GetType()))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(GetType().Name);
                }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The property name is written before the object, so this overload needs the writer to be
        /// inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
			//check name override
			if( rootTagOverride != null )
			   context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
			   context.JsonTextWriter.WritePropertyName("MActionExportToJalnevo");

            context.JsonTextWriter.WriteStartObject();

			if( defaultType != null )
				//compare types
				if( !defaultType.Equals(this.GetType()) )
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(GetType().Name);
				}

            this.WriteToJSONElem(context);
				context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the same fields in the same order as the XML writer, using the JSON helpers.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryStringInElement(BinarizationMode,context, "binarizationMode");
			JSONTools.WriteOptionalBoolInElement(AllowJpeg2000,context, "allowJpeg2000");
			JSONTools.WriteOptionalStringInElement(BinarizeEngine,context, "binarizeEngine");
			JSONTools.WriteOptionalIntInElement(BinarizeSmooth,context, "binarizeSmooth");
			JSONTools.WriteOptionalIntInElement(BinarizeThreshold,context, "binarizeThreshold");
			JSONTools.WriteOptionalIntInElement(BinarizeBrightness,context, "binarizeBrightness");
			JSONTools.WriteOptionalIntInElement(BinarizeContrast,context, "binarizeContrast");
			JSONTools.WriteOptionalStringInElement(BinarizeDropoutMode,context, "binarizeDropoutMode");
			JSONTools.WriteOptionalIntInElement(BinarizeDropoutThreshold,context, "binarizeDropoutThreshold");
			JSONTools.WriteOptionalIntInElement(BinarizeDropoutDelta,context, "binarizeDropoutDelta");
			JSONTools.WriteOptionalIntInElement(JpegQuality,context, "jpegQuality");
			JSONTools.WriteOptionalIntInElement(PdfRasterizeDpiX,context, "pdfRasterizeDpiX");
			JSONTools.WriteOptionalIntInElement(PdfRasterizeDpiY,context, "pdfRasterizeDpiY");
			JSONTools.WriteOptionalStringInElement(PdfRasterColor,context, "pdfRasterColor");
			JSONTools.WriteMandatoryStringInElement(ExportDirectory,context, "exportDirectory");
			JSONTools.WriteMandatoryStringInElement(ObjectExpression,context, "objectExpression");
			JSONTools.WriteOptionalStringInElement(Script,context, "script");
		}

        /// <summary>
        /// Example: given {"jpegQuality":80,"extra":{"a":1},"script":"x"}, jpegQuality and script
        /// are read, while extra is unknown, so Skip moves to the end of its nested object and Read
        /// then lands on "script". Without the skip, the loop would step into the nested object and
        /// stop at its EndObject.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if ( !this.ReadFromJSONElem(context) )
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// The base claims inherited properties first; only names it rejects reach the switch.
			if( base.ReadFromJSONElem(context) )
				return true;

			// This is only called on a PropertyName token, so Value is the property name, and the
			// match below is case-sensitive.
			string jsonReaderValue = context.JsonTextReader.Value.ToString();

			switch (jsonReaderValue)
			{
				case "binarizationMode":
					// A mandatory reader, as for exportDirectory and objectExpression.
					BinarizationMode = JSONTools.ReadMandatoryStringInElement( context );
					break;
				case "allowJpeg2000":
					AllowJpeg2000 = JSONTools.ReadOptionalBoolInElement( context );
					break;
				case "binarizeEngine":
					BinarizeEngine = JSONTools.ReadOptionalStringInElement( context );
					break;
				case "binarizeSmooth":
					BinarizeSmooth = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeThreshold":
					BinarizeThreshold = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeBrightness":
					BinarizeBrightness = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeContrast":
					BinarizeContrast = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeDropoutMode":
					BinarizeDropoutMode = JSONTools.ReadOptionalStringInElement( context );
					break;
				case "binarizeDropoutThreshold":
					BinarizeDropoutThreshold = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "binarizeDropoutDelta":
					BinarizeDropoutDelta = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "jpegQuality":
					JpegQuality = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "pdfRasterizeDpiX":
					PdfRasterizeDpiX = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "pdfRasterizeDpiY":
					PdfRasterizeDpiY = JSONTools.ReadOptionalIntInElement( context );
					break;
				case "pdfRasterColor":
					PdfRasterColor = JSONTools.ReadOptionalStringInElement( context );
					break;
				case "exportDirectory":
					ExportDirectory = JSONTools.ReadMandatoryStringInElement( context );
					break;
				case "objectExpression":
					ObjectExpression = JSONTools.ReadMandatoryStringInElement( context );
					break;
				case "script":
					Script = JSONTools.ReadOptionalStringInElement( context );
					break;
				// Returning false makes ReadFromJSON skip the property and its value.
				default:
					return false;
			}
			// True tells the caller the property was consumed, so no skip is applied.
			return true;
		}
    }
}
