using Infragistics.Shared.Serialization;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ComponentModel;
using Infragistics.Shared;
using System.Text;
using System.Security.Permissions;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.Design;
using System.Drawing.Design;
using Infragistics.Win;

namespace Infragistics.Win.Printing
{
	/// <summary>
	/// A page section that is used to define a header or footer. The section has Left, Center and Right text that is drawn horizontally within a page's area.
	/// </summary>
	[Serializable]
	[System.Runtime.InteropServices.ComVisible(true)]
	public class HeaderFooterPageSection : PageSection
	{
		#region Private vars

        private const int SectionHeightDefault = -1;

		private string textLeft;
		private string textCenter;
		private string textRight;
		private bool reverseTextOnEvenPages;
		private bool isHeader;

		private int height = SectionHeightDefault;

		#endregion // Private vars

		#region Constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="HeaderFooterPageSection"/> class.
		/// </summary>
		/// <param name="document">The document the section belongs to.</param>
		/// <param name="isHeader">Is this a header, or not?</param>
		public HeaderFooterPageSection(UltraPrintDocument document, bool isHeader)
			: base(document)
		{
			this.isHeader = isHeader;
		}
		#endregion Constructor

		#region Protected constructor for Serialization

		/// <summary>
		/// Initializes a new instance of the <see cref="HeaderFooterPageSection"/> class with serialized data.
		/// </summary>
		/// <param name="info">The serialized data.</param>
		/// <param name="context">The serialization context.</param>
		protected HeaderFooterPageSection(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			SerializationInfoEnumerator enumerator = info.GetEnumerator();
			while (enumerator.MoveNext())
			{
				SerializationEntry serializationEntry = enumerator.Current;
				switch (serializationEntry.Name)
				{

					// Entries are matched by name, so unknown names are ignored. Missing entries
					// keep the field defaults, which means the height stays -1.
					case "ReverseTextOnEvenPages":
						this.reverseTextOnEvenPages = (bool)Utils.DeserializeProperty(serializationEntry, typeof(bool), this.reverseTextOnEvenPages);
						break;

					case "TextLeft":
						this.textLeft = (string)Utils.DeserializeProperty(serializationEntry, typeof(string), this.textLeft);
						break;

					case "TextRight":
						this.textRight = (string)Utils.DeserializeProperty(serializationEntry, typeof(string), this.textRight);
						break;

					case "TextCenter":
						this.textCenter = (string)Utils.DeserializeProperty(serializationEntry, typeof(string), this.textCenter);
						break;

					case "Height":
						this.height = (int)Utils.DeserializeProperty(serializationEntry, typeof(int), this.height);
						break;

				}
			}
		}
		#endregion // Protected constructor for Serialization

		#region Public properties

		/// <summary>
		/// Indicates if the alignment of the left and right text is swapped on even pages.
		/// Default is false.
		/// </summary>
		[LocalizedDescription("LD_HeaderFooterPageSection_P_ReverseTextOnEvenPages")]
		[LocalizedCategory("LC_Appearance")]
        [DefaultValue(false)]
		public bool ReverseTextOnEvenPages
		{
			get { return this.reverseTextOnEvenPages; }
			set
			{
				if (value != this.reverseTextOnEvenPages)
				{
					this.reverseTextOnEvenPages = value;
					this.NotifyPropChange(UltraPrintDocumentPropertyIds.ReverseTextOnEvenPages);
				}
			}
		}

		/// <summary>
		/// Gets or sets the left text part.
		/// </summary>
		[LocalizedDescription("LD_HeaderFooterPageSection_P_TextLeft")]
		[LocalizedCategory("LC_Appearance")]
		[Editor(typeof(Infragistics.Win.Design.MultiLineTextEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [DefaultValue(null)]
		public string TextLeft
		{
			get { return this.textLeft; }
			set
			{
				if (value != this.textLeft)
				{
					this.textLeft = value;
					this.NotifyPropChange(UltraPrintDocumentPropertyIds.TextLeft);
				}
			}
		}

		private bool HasTextLeft
		{
			get
			{
				return (this.textLeft != null && this.textLeft.Length > 0);
			}
		}

		/// <summary>
		/// Gets or sets the center text part.
		/// </summary>
		[LocalizedDescription("LD_HeaderFooterPageSection_P_TextCenter")]
		[LocalizedCategory("LC_Appearance")]
		[Editor(typeof(Infragistics.Win.Design.MultiLineTextEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [DefaultValue(null)]
		public string TextCenter
		{
			get { return this.textCenter; }
			set
			{
				if (value != this.textCenter)
				{
					this.textCenter = value;
					this.NotifyPropChange(UltraPrintDocumentPropertyIds.TextCenter);
				}
			}
		}

		private bool HasTextCenter
		{
			get
			{
				return (this.textCenter != null && this.textCenter.Length > 0);
			}
		}

		/// <summary>
		/// Gets or sets the right text part.
		/// </summary>
		[LocalizedDescription("LD_HeaderFooterPageSection_P_TextRight")]
		[LocalizedCategory("LC_Appearance")]
		[Editor(typeof(Infragistics.Win.Design.MultiLineTextEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [DefaultValue(null)]
		public string TextRight
		{
			get { return this.textRight; }
			set
			{
				if (value != this.textRight)
				{
					this.textRight = value;
					this.NotifyPropChange(UltraPrintDocumentPropertyIds.TextRight);
				}
			}
		}

		private bool HasTextRight
		{
			get
			{
				return (this.textRight != null && this.textRight.Length > 0);
			}
		}

		private bool HasText
		{
			get
			{
				return this.HasTextLeft ||
						this.HasTextCenter ||
						this.HasTextRight;
			}
		}

		/// <summary>
		/// Gets or sets header or footer height
		/// </summary>
		[LocalizedDescription("LD_HeaderFooterPageSection_P_Height")]
		[LocalizedCategory("LC_Appearance")]
		[DefaultValue(SectionHeightDefault)]
		public int Height
		{
			get { return this.height; }
			set
			{
				// if the value has changed then raise an exception if the height cannot be changed, i.e.
				// the value has already been set.
				if (this.Document != null && this.height != value)
				{
					this.Document.VerifyPageSectionSizeChangeSupported();
				}

				// No change notification is raised here, unlike the text and reverse properties.
				this.height = value;
			}
		}

		#endregion // Public properties

        #region ShouldSerialize

        /// <summary>
        /// Returns true if this object has been modified from its default state.
        /// </summary>
        public override bool ShouldSerialize()
        {
            // The text properties count as changed whenever they are not null, so an empty string
            // is serialized.
            return base.ShouldSerialize() ||
                this.reverseTextOnEvenPages != false ||
                this.textLeft != null ||
                this.textCenter != null ||
                this.height != SectionHeightDefault ||
                this.textRight != null;
        }
        #endregion //ShouldSerialize	

        #region Reset
		/// <summary>
		/// Resets the properties of the HeaderFooter object to their default values.
		/// </summary>
        public override void Reset()
		{
			this.TextLeft = null;
			this.TextRight = null;
			this.TextCenter = null;
			this.ReverseTextOnEvenPages = false;
			// This goes through the Height setter, so it can raise if the document does not allow
			// size changes.
			this.Height = SectionHeightDefault;

			// The base reset runs after the own properties have been cleared.
			base.Reset();
		}


        #endregion //Reset

		#region Public methods

        #region PrintSection

        /// <summary>
        /// Draws the section into the graphics object.
        /// </summary>
        /// <param name="g">The graphics object to draw into.</param>
        /// <param name="sectionRect">The rect area of the section.</param>
        /// <param name="clientRect">The rect are of the client (Same as the sectionRect when no margins are defined for the document, otherwise smaller).</param>
        public override void PrintSection(Graphics g, Rectangle sectionRect, Rectangle clientRect)
        {
            // don't draw if height=0
            if (this.Height == 0)
                return;

            // The base section is drawn even when there is no document. Text is only drawn when a
            // document is present.
            base.PrintSection(g, sectionRect, clientRect);

			// no document -> no printing
			if (Document == null)
				return;

			// calculate text area
			Rectangle workRect = this.GetSectionArea(sectionRect, PageSectionArea.WithinPadding);
			// A work area with no width or height left after padding draws nothing.
			if ( workRect.Width <= 0 ||
				workRect.Height <= 0 )
				return;
			
			Font baseFont = BaseFont;

			// cache the font since we could create a new font below.	
			Font font = baseFont;

			// get the appearance of this section
			//
			AppearanceData appearance = new AppearanceData();
			AppearancePropFlags flags = AppearancePropFlags.AllRender;

			this.ResolveAppearance(ref appearance, ref flags);

			// Disposable objects are pushed as they are created so the finally block can release
			// them in reverse order, even when drawing throws.
			Stack<IDisposable> stackToDispose = new Stack<IDisposable>();

			try
			{
				// create font instance
				//
				font = appearance.CreateFont(baseFont);
				// When the appearance yields no font, the shared base font is used. That font must
				// never be disposed, which is why the finally block compares against it.
				if (font == null)
					font = baseFont;

				// get the color of the font
				//
				Color foreColor = appearance.ForeColor;

				// An appearance without a fore color falls back to the control text color.
				if (foreColor.IsEmpty)
					foreColor = SystemColors.ControlText;

				// A system color is turned into a plain ARGB value before the print color style
				// adjusts it.
				if (foreColor.IsSystemColor)
					foreColor = Color.FromArgb(foreColor.ToArgb());

				// adjust the color based on the document's PrintColorStyle.
				//
				foreColor = DrawUtility.AdjustColor(foreColor, Document.PrintColorStyle, false);

				// create the stringFormat object
				//
				StringFormat stringFormat = CreateStringFormat(ref appearance);

				if (null != stringFormat)
					stackToDispose.Push(stringFormat);

				// Create a solid brush using the appropriate foreground color
				// and dispose of it when done.
				// 
				SolidBrush brush = new SolidBrush(foreColor);
				stackToDispose.Push(brush);

				bool fReverse;

				if (this.reverseTextOnEvenPages)
				{
					// Only even page numbers swap the sides. Page 2 puts the left text on the far
					// side and the right text on the near side, while page 3 keeps them in place.
					fReverse = (Document.PageNumber % 2) == 0;
				}
				else
				{
					fReverse = false;
				}

				// Left
				if (HasTextLeft)
				{
					if (null != stringFormat)
						stringFormat.Alignment = fReverse ? StringAlignment.Far : StringAlignment.Near;

					// Use the document's GetFormattedHeaderFooterString method so it can be overridden in
					// subclasses of UltraPrintDocument
					string LeftTextFormatted = this.Document == null ? GetFormattedString(this.textLeft) : this.Document.GetFormattedHeaderFooterString(this, this.textLeft);

					PrintText(g, GetFormattedString(LeftTextFormatted), font, brush, workRect, stringFormat);
				}

				// Center
				if (HasTextCenter)
				{
					if (null != stringFormat)
						stringFormat.Alignment = StringAlignment.Center;

					// Use the document's GetFormattedHeaderFooterString method so it can be overridden in
					// subclasses of UltraPrintDocument
					string CenterTextFormatted = this.Document == null ? GetFormattedString(this.textCenter) : this.Document.GetFormattedHeaderFooterString(this, this.textCenter);

					PrintText(g, CenterTextFormatted, font, brush, workRect, stringFormat);						
				}

				// Right
				if (HasTextRight)
				{
					if (null != stringFormat)
						stringFormat.Alignment = fReverse ? StringAlignment.Near : StringAlignment.Far;

					// Use the document's GetFormattedHeaderFooterString method so it can be overridden in
					// subclasses of UltraPrintDocument
					string RightTextFormatted = this.Document == null ? GetFormattedString(this.textRight) : this.Document.GetFormattedHeaderFooterString(this, this.textRight);

					PrintText(g, RightTextFormatted, font, brush, workRect, stringFormat);
				}
			}
			finally
			{

				// We need to dispose of the font we created if the appearance
				// created a new font.
				//
				if (font != baseFont)
					font.Dispose();

				while (stackToDispose.Count > 0)
					stackToDispose.Pop().Dispose();
			}
		}

		#endregion // PrintSection
        #endregion // Public methods

        #region Protected/Internal methods

		#region GetObjectData

		/// <summary>
		/// Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo" /> object
		/// with all the data needed to serialize the current object.
		/// </summary>
		/// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo" /> object to populate with data.</param>
		/// <param name="context">The <see cref="T:System.Runtime.Serialization.StreamingContext" /> object for this serialization.</param>
		[SecurityPermission(SecurityAction.LinkDemand, SerializationFormatter = true)]
        protected override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Only values that differ from their defaults are written. This matches what the
			// serialization constructor expects to read.
			if (this.ReverseTextOnEvenPages)
				Utils.SerializeProperty(info, "ReverseTextOnEvenPages", this.ReverseTextOnEvenPages);

			if (this.TextLeft != null)
				Utils.SerializeProperty(info, "TextLeft", this.TextLeft);
			if (this.TextRight != null)
				Utils.SerializeProperty(info, "TextRight", this.TextRight);
			if (this.TextCenter != null)
				Utils.SerializeProperty(info, "TextCenter", this.TextCenter);

			if (this.Height != SectionHeightDefault)
				Utils.SerializeProperty(info, "Height", this.Height);

			base.GetObjectData(info, context);
		}


		#endregion // GetObjectData

		#region InitializeFrom
		/// <summary>
		/// Copies the settings from another instance.
		/// </summary>
		/// <param name="source">The source.</param>
		public override void InitializeFrom(PageSection source)
		{
			base.InitializeFrom(source);

			HeaderFooterPageSection hfps = source as HeaderFooterPageSection;

			// Only the base settings are copied from a source that is not a header or footer
			// section. The fields are assigned directly, so no change notifications are raised.
			if (null == hfps)
				return;

			// isHeader is not copied, so the section keeps its own header or footer role.
			this.textCenter = hfps.textCenter;
			this.textLeft = hfps.textLeft;
			this.textRight = hfps.textRight;
			this.reverseTextOnEvenPages = hfps.reverseTextOnEvenPages;
			this.height = hfps.height;
		}
		#endregion InitializeFrom	

		#region GetFormattedString

		internal string GetFormattedString(string original)
		{
			// Null or empty text, or a section with no document, is returned unchanged.
			if (null == original || null == this.Document || original.Length == 0)
				return original;

			StringBuilder sb = new StringBuilder(original);

			sb.Replace(UltraPrintDocument.PageNumberToken, Document.PageNumber.ToString());
			// Also support <#>
			sb.Replace("<#>", Document.PageNumber.ToString());

			// The date uses the short date pattern and the time uses the short time pattern, both
			// of the current culture, taken from the print start time.
			sb.Replace(UltraPrintDocument.DatePrintedToken, Document.PrintStartTime.ToString("d"));

			sb.Replace(UltraPrintDocument.UserNameToken, Environment.UserName);
			sb.Replace(UltraPrintDocument.TimePrintedToken, Document.PrintStartTime.ToString("t"));

			// If the total number of pages isn't known, don't bother replacing the token,
			// and instead leave the token in place.
			int? totalNumberOfPages = this.Document.TotalNumberOfPages;
			// When the total is unknown, the total pages tokens are left in the text as written.
			if (totalNumberOfPages != null)
			{
				sb.Replace(UltraPrintDocument.TotalPagesToken, totalNumberOfPages.Value.ToString());

				// Also support <##>
				sb.Replace("<##>", totalNumberOfPages.Value.ToString());
			}

			return sb.ToString();
		}
		#endregion GetFormattedString	
        #endregion //Protected/Internal methods

		#region Utilities

        #region Private/Internal methods

		#region CalculateTextHeight

		private int CalculateTextHeight(Graphics g, int maxWidth)
		{
			// With no non-empty text the section measures as zero high.
			if (!this.HasText)
				return 0;

			double heightMax = 0;
			Font baseFont = BaseFont;

			Font font = baseFont;
			StringFormat sf = null;
			AppearanceData appearance = new AppearanceData();
			AppearancePropFlags flags = AppearancePropFlags.AllRender;
			this.ResolveAppearance(ref appearance, ref flags);
			try
			{
				// create font instance
				//
				font = appearance.CreateFont(baseFont);
				if (font == null)
					font = baseFont;

				// create the StringFormat
				//
				sf = CreateStringFormat(ref appearance);

				// These checks are only for null, so an empty string is still measured. The height
				// is the tallest of the three texts, each rounded, and each measured at the full
				// width.
				if (textLeft != null)
				{
					// if there is a text on the left, take that as base height
					SizeF size = DrawUtility.MeasureString(g, textLeft, font, maxWidth, sf, GdiDrawStringFlags.IsPrinting);
					// Rounding to the nearest pixel can make this slightly smaller than the
					// measured height. For example, 12.4 becomes 12.
					heightMax = Math.Max(heightMax, Math.Round(size.Height));
				}

				if (textCenter != null)
				{
					// maybe the text in the center is higher than the one in the left
					SizeF size = DrawUtility.MeasureString(g, textCenter, font, maxWidth, sf, GdiDrawStringFlags.IsPrinting);
					heightMax = Math.Max(heightMax, Math.Round(size.Height));
				}

				if (textRight != null)
				{
					// maybe the text on the right is higher than the other two
					SizeF size = DrawUtility.MeasureString(g, textRight, font, maxWidth, sf, GdiDrawStringFlags.IsPrinting);
					heightMax = Math.Max(heightMax, Math.Round(size.Height));
				}
			}
			finally
			{
				// Dispose of the font/sf that we created.
				//
				if (font != baseFont)
					font.Dispose();

				if (sf != null)
					sf.Dispose();
			}

			// return the result
			return (int)Math.Round(heightMax);
		}
		#endregion // CalculateTextHeight

		#region BaseFont

        /// <summary>
        /// The default control font is shared and must not be disposed.
        /// </summary>
        private static Font BaseFont
        {
            get
            {
                return Control.DefaultFont;
            }
        }
		#endregion // BaseFont

		#region CreateStringFormat

        private static StringFormat CreateStringFormat(ref AppearanceData appearance)
        {
            // FitBlackBox lets glyph overhangs extend past the layout rectangle instead of being
            // clipped.
            StringFormatFlags flags = StringFormatFlags.FitBlackBox;

            // get the string trimming settings
            //
            // Use standard settings when the trimming is default.
            //
            StringTrimming trimming = Utilities.TextToStringTrimming(appearance.TextTrimming, StringTrimming.Character);

            bool lineLimit = Utilities.IsLineLimit(appearance.TextTrimming);

            if (lineLimit)
            {
                flags = flags | StringFormatFlags.LineLimit;
            }

            StringFormat sf = new StringFormat(flags);
            sf.Trimming = trimming;

            // get the vertical alignment
            // and set the alignment for the StringFormat object
            //
            VAlign vAlign = appearance.TextVAlign;

            switch (vAlign)
            {
                // Default vertical alignment is treated as top.
                case VAlign.Default:
                case VAlign.Top:
                    sf.LineAlignment = StringAlignment.Near;
                    break;

                case VAlign.Middle:
                    sf.LineAlignment = StringAlignment.Center;
                    break;

                case VAlign.Bottom:
                    sf.LineAlignment = StringAlignment.Far;
                    break;
            }

            return sf;
        }
		#endregion // CreateStringFormat
        
        #region CalculateSectionRect

        internal Rectangle CalculateSectionRect(Rectangle availableRect, Graphics g)
		{
			// calculate the height of the header with the given constrains
			//
			int height;
			// A Height other than the -1 default is used exactly as set, even 0. Only the default
			// makes the section measure its text.
			if (this.Height != SectionHeightDefault)
			{
				height = this.Height;
			}
			else
			{
				Rectangle calculationRect = this.GetSectionArea(availableRect, PageSectionArea.WithinPadding);
				height = this.CalculateTextHeight(g, calculationRect.Width);

				// Include the padding or the document's available height may be
				// exceeded when drawing which would cause the header/footer to be excluded.
				//
				height += (availableRect.Height - calculationRect.Height);
			}

			Rectangle sektionRect = new Rectangle(availableRect.X,
												availableRect.Y,
												availableRect.Width,
												height);

			// For footer sections we need to adjust it to the bottom.
			if (isHeader == false)
			{
				// A footer keeps the computed height but is moved to the bottom of the available
				// area. A header stays at the top.
				DrawUtility.AdjustVAlign(VAlign.Bottom, ref sektionRect, availableRect);
			}

			return sektionRect;
		}
		#endregion // CalculateSectionRect

		#region LineInfo structure

		private struct LineInfo
		{
			private string text;
			private Size size;

			#region Constructor

			internal LineInfo(string text, SizeF size)
			{
				this.text = text;
				// The size is rounded up to whole pixels. For example, 10.2 by 3.1 becomes 11 by
				// 4.
				this.size = Size.Ceiling(size);
			}
			#endregion // Constructor

			#region Size

			public Size Size
			{
				get { return this.size; }
			}
			#endregion // Size

			#region Text

			public string Text
			{
				get { return this.text; }
			}
			#endregion // Text
		}
		#endregion // LineInfo structure

		#region PrintText

        /// <summary>
        /// Helper method to print text and wrap it if needed.
        /// </summary>
		private static void PrintText(Graphics g, string text, Font font, SolidBrush brush, Rectangle workRect, StringFormat sf)
		{
			// first identify where we should print
			Size sizeOfLine = Size.Ceiling(g.MeasureString(text, font, PointF.Empty, sf));
			// The width is measured with no layout bounds, so it is the width of the text on a
			// single line. If it is strictly narrower than the work area, the text is drawn once
			// at a single point. Otherwise it is split into lines.
			bool doNotWrap = sizeOfLine.Width < workRect.Width;
			if (doNotWrap)
			{
				Point p;
				if (sf == null)
				{
					p = workRect.Location;
				}
				else
				{
					// The string format is given -> take it into account to calculate
					// the desired origin.
					p = GetHeaderFooterTextPoint(workRect, sf);
				}

				// Text fits in one line
				g.DrawString(text, font, brush, p, sf);
			}
			else
			{
				// We need to wrap the lines
				StringFormat sfLocal = new StringFormat(sf);
				// NoWrap with word trimming makes each measurement report how many characters fit
				// on one line of the work area. The loop uses that count to cut the text into
				// lines one at a time.
				sfLocal.FormatFlags = sfLocal.FormatFlags | StringFormatFlags.NoWrap;
				sfLocal.Trimming = StringTrimming.Word;

				// Create a list of the lines (text and size) to draw.
				List<LineInfo> lines = new List<LineInfo>();
				int charactersFitted = int.MaxValue;
				int linesFilled;

				// find the first line
				g.MeasureString(text, font, workRect.Size, sfLocal, out charactersFitted, out linesFilled);
				// The loop ends once a measurement reports that no characters fit, which includes
				// the point where the remaining text is empty.
				while (charactersFitted > 0)
				{
					string part = text.Substring(0, charactersFitted);

					lines.Add(new LineInfo(part, sizeOfLine));

					// remove characters from text
					text = text.Substring(charactersFitted);

					g.MeasureString(text, font, workRect.Size, sfLocal, out charactersFitted, out linesFilled);
				}

				// calculate the point where the painting should start				
                Point startPoint = GetHeaderFooterTextPoint(workRect, sf);

                foreach (LineInfo lineInfo in lines)
                {
                    // print the line
					g.DrawString(lineInfo.Text, font, brush, startPoint, sf);
					// Each line steps down by an equal share of the work area's height, not by its
					// own measured size. For example, a 40 pixel high area with 4 lines puts them
					// 10 pixels apart, with integer division dropping any remainder.
					startPoint.Y += workRect.Height / lines.Count;
				}
			}
		}

		private static Point GetHeaderFooterTextPoint(Rectangle workRect, StringFormat sf)
		{
			Point p;
			switch (sf.Alignment)
			{
			    case StringAlignment.Center:
			        // Center and far alignments are anchored at the middle and right edge of the
			        // area, so the string format positions the text around that point.
			        p = new Point(workRect.Left + workRect.Width / 2, workRect.Top);
			        break;
			    case StringAlignment.Far:
			        p = new Point(workRect.Right, workRect.Top);
			        break;
			    default:
			        p = workRect.Location;
			        break;
			}

			return p;
		}

		#endregion // PrintText

        #endregion //Private/Internal methods

        #endregion // Utilities
    }
}
