namespace XExportExtension
{
	//******************************************************************************************
	// Class: ControlValueTable
	//	Font table defining the control value table.
	//	Control Value Table is a list of values used by the program instructions
	//	to determine positions and distances.
	// 
	// Inherits from TrueTypeFontTable
	//
	// Public members:
	//	Constants
	//		Tag - equal to four index name "cvt "
	//  Methods
	//    Read - fills up internal structures with data from the font image
	//
	//******************************************************************************************
	internal class ControlValueTable : TrueTypeFontTable
	{

		// Tag for the control value table
		public const string Tag = "cvt ";
		/// <summary>
		/// Values in file order, one per signed 16-bit FWord.
		/// </summary>
		short[] values;

		/// <summary>
		/// Construct <see cref="ControlValueTable"/>.
		/// </summary>
		/// <param name="fontImage">The reference to <see cref="FontImage"/> object, containing the font.</param>
		public ControlValueTable(FontImage fontImage)
			: base(fontImage, "cvt ")
		{
			DirectoryEntry.Tag = Tag;
			// Read takes its length from the entry looked up here under "cvt ", so this lookup
			// must come before Read.
			DirectoryEntry = fontImage.tableDictionary[Tag];
			Read();
		}
		public void Read()
		{
			try
			{
				// Length is in bytes and each FWord takes two, so a 10-byte table gives 5 values.
				// An odd trailing byte is not read, and a zero length gives an empty array.
				int count = DirectoryEntry.Length / 2;

				values = new short[count];
				for (int idx = 0; idx < count; idx++)
				{
					// Read never seeks. It reads from the font image's current position, so that
					// position must already be at the start of this table.
					values[idx] = fontImage.ReadFWord();
				}
			}
			catch
			{
				// Rethrows unchanged, so a failed read escapes the constructor and no table object
				// is produced.
				throw;
			}
		}
	}	// CvtTable

	//******************************************************************************************
	// Class: FontProgram
	//	Font table defining the font program.
	//	Font Program is a sequence of TrueType instructions that may be used
	//	to define glyphs or other functions in the font.
	// 
	// Inherits from TrueTypeFontTable
	//
	// Public members:
	//	Constants
	//		Tag - equal to four index name "fpgm"
	//  Methods
	//    Read - fills up internal structures with data from the font image
	//
	//******************************************************************************************
	internal class FontProgram : TrueTypeFontTable
	{
		public const string Tag = "fpgm";
		byte[] bytes;

		/// <summary>
		/// Construct <see cref="FontProgram"/>.
		/// </summary>
		/// <param name="fontImage">The reference to <see cref="FontImage"/> object, containing the font.</param>
		public FontProgram(FontImage fontImage)
			: base(fontImage, "fpgm")
		{
			DirectoryEntry.Tag = Tag;
			DirectoryEntry = fontImage.tableDictionary[Tag];
			Read();
		}
		public void Read()
		{
			try
			{
				// The whole table is copied byte for byte. As with the control value table, the
				// font image must already be positioned at the table start.
				int count = DirectoryEntry.Length;

				bytes = new byte[count];
				for (int idx = 0; idx < count; idx++)
				{
					bytes[idx] = fontImage.ReadByte();
				}
			}
			catch
			{
				throw;
			}
		}
	}	// FpgmTable

	//******************************************************************************************
	// Class: ControlValueProgram
	//	Font table defining the control value program.
	//	Control Value Program is a program executed whenever the point size or 
	//	transformation matrix change and before the first glyph is rasterised. 
	//	The Control Value Program may be used to adjust the Control Value Table
	//	according to the current point size and transformation matrix. 
	// 
	// Inherits from TrueTypeFontTable
	//
	// Public members:
	//	Constants
	//		Tag - equal to four index name "prep"
	//  Methods
	//    Read - fills up internal structures with data from the font image
	//
	//******************************************************************************************
	internal class ControlValueProgram : TrueTypeFontTable
	{

		public const string Tag = "prep";
		byte[] bytes;

		/// <summary>
		/// Construct <see cref="ControlValueProgram"/>.
		/// </summary>
		/// <param name="fontImage">The reference to <see cref="FontImage"/> object, containing the font.</param>
		public ControlValueProgram(FontImage fontImage)
			: base(fontImage, "prep")
		{
			DirectoryEntry.Tag = Tag;
			DirectoryEntry = fontImage.tableDictionary[Tag];
			Read();
		}
		public void Read()
		{
			try
			{
				// Length is in bytes, so a zero-length table gives an empty program.
				int count = DirectoryEntry.Length;

				bytes = new byte[count];
				for (int idx = 0; idx < count; idx++)
				{
					bytes[idx] = fontImage.ReadByte();
				}
			}
			catch
			{
				throw;
			}
		}
	}	// PrepTable

	//******************************************************************************************
	// Class: GlyphSubstitutionTable
	//	Font table defining the glyphs substitution.
	// 
	// Inherits from TrueTypeFontTable
	//
	// Public members:
	//	Constants
	//		Tag - equal to four index name "GSUB"
	//  Methods
	//    Read - reads no data from the font image
	//
	//******************************************************************************************
	// Reference 3.0
	// http://www.microsoft.com/typography/otspec/gsub.htm
	internal class GlyphSubstitutionTable : TrueTypeFontTable
	{
		// The tag in the directory entry of the FontImage
		public const string Tag = "GSUB";

		/// <summary>
		/// Construct <see cref="GlyphSubstitutionTable"/>.
		/// </summary>
		/// <param name="fontImage">The reference to <see cref="FontImage"/> object, containing the font.</param>
		public GlyphSubstitutionTable(FontImage fontImage)
			: base(fontImage, "GSUB")
		{
			DirectoryEntry.Tag = Tag;
			DirectoryEntry = fontImage.tableDictionary[Tag];
			Read();
		}
		/// <summary>
		/// Nothing is read, but the constructor still needs a "GSUB" entry in the directory.
		/// </summary>
		public void Read()
		{
		}
	}	// Gsub Font Table
}
