namespace Zendelor.AddIn.Import
{
    //import definition of List, defines all allowed type specifically
    /// <summary>
    /// Contains list items for the import filter called from BRAROZO X4D.Import.IIF.
    /// <para/>The constructor of this class is not part of the add-in's interface.
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
        "Use System.Collections.Generic.List<T> instead.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class List
    {
        /// <summary>
        /// Every member of this wrapper forwards to this COM object, so a wrapper built with null
        /// throws NullReferenceException on its first call rather than at construction.
        /// </summary>
        internal Zendelor.Import.Interop.List m_InternalCOMObject;

        /// <summary>
        /// Constructor of this class. Initializes a new instance of the <see cref="List" /> class.
        /// </summary>
        /// <param name="value">This is the value assigned.</param>
        [System.CLSCompliant(false)]
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public List(Zendelor.Import.Interop.List value)
        {
            // The reference is stored as given with no null check; the wrapper shares the COM
            // object with the caller and does not release it.
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Adds an item to the list.
        /// <para/>The List class holds the items as a database. The items consist of several fields
        /// (if an item does not use a specific field, it simply leaves it blank).
        /// <para/>Use SetValue to configure a single field of an existing item, or the SetValues
        /// function to configure all fields of an existing item at once.
        /// <para/>IMPORTANT NOTE: This function writes directly to the shared memory of the list.
        /// It does not return the packet list as hint to IIF.
        /// </summary>
        /// <param name="Action">Action field.</param>
        /// <param name="State">State field.</param>
        /// <param name="sParam1">First string parameter.</param>
        /// <param name="sParam2">Second string parameter.</param>
        /// <param name="lParam1">First long parameter.</param>
        /// <param name="lParam2">Second long parameter.</param>
        /// <param name="Description">Describes what process has to be done with this item.</param>
        /// <param name="ClientID">Client ID, if blank or -1 the item gets assigned to all clients and processes.</param>
        /// <returns>The index of the list item is returned.</returns>
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public int AddItem(
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int Action,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int State,
            [System.Runtime.InteropServices.Optional] string sParam1,
            [System.Runtime.InteropServices.Optional] string sParam2,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam1,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam2,
            [System.Runtime.InteropServices.Optional] string Description,
            int ClientID = -1
        )
        {
            // All eight arguments are passed positionally to the COM method, so this order must
            // match its signature: Action, State, sParam1, sParam2, lParam1, lParam2, Description,
            // ClientID. Swapping Action and State would compile and silently fill the wrong
            // fields.
            return this.m_InternalCOMObject.AddItem(Action, State, sParam1, sParam2, lParam1, lParam2, Description, ClientID);
        } //end AddItem

        /// <summary>
        /// Directly assigns the specified lFlags to all list fields. The method is application configuration-tolerant.
        /// </summary>
        /// <param name="RowId">Unique RowId of the item to be changed.</param>
        /// <param name="State">State of the item to be changed.</param>
        /// <param name="Action">Action of the item to be changed.</param>
        /// <param name="sParam1">String value to be stored in the item's sParam1 field.</param>
        /// <param name="sParam2">String value to be stored in the item's sParam2 field.</param>
        /// <param name="lParam1">Integer value to be stored in the item's lParam1 field.</param>
        /// <param name="lParam2">Integer value to be stored in the item's lParam2 field.</param>
        /// <param name="Description">Description of the item to be changed.</param>
        /// <param name="ClientID">ClientID of the item to be changed.</param>
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public void SetValues(
            int RowId,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int State,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int Action,
            [System.Runtime.InteropServices.Optional] string sParam1,
            [System.Runtime.InteropServices.Optional] string sParam2,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam1,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lParam2,
            [System.Runtime.InteropServices.Optional] string Description,
            int ClientID = -1)
        {
            // State comes before Action here, the reverse of AddItem, so the two calls cannot
            // share an argument order. Omitted numeric arguments reach the COM object as -1 and
            // omitted strings as null.
            this.m_InternalCOMObject.SetValues(RowId, State, Action, sParam1, sParam2, lParam1, lParam2, Description, ClientID);
        } //end SetValues


        /// <summary>
        /// Removes an item from the list.
        /// </summary>
        /// <param name="RowId">The RowId is the return value of the AddItem method, or the RowId-value returned by the Find function.</param>
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public void DeleteItem(int RowId)
        {
            // The RowId is handed through unchecked; an unknown or already deleted id is handled
            // only by the COM object.
            this.m_InternalCOMObject.DeleteItem(RowId);
        } //end DeleteItem

        /// <summary>
        /// Assigns a new value to a list field.
        /// </summary>
        /// <param name="RowId">the index of the item (always the first value returned by the Find method).</param>
        /// <param name="eParamName">The specific field of the list item.</param>
        /// <param name="eParamValue">The new value.</param>
        /// <remarks>IMPORTANT NOTE: This function writes directly to the shared memory of the list.
        /// It does not return the packet list as hint to IIF.
        /// </remarks>
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public void SetValue(int RowId, Zendelor.AddIn.Import.EFieldName eParamName, object eParamValue)
        {
            // The value goes through Converter.EnsureAllowedObjectType before it crosses into COM,
            // so only types that converter accepts reach the list. Passing the raw object here
            // would skip that check.
            this.m_InternalCOMObject.SetValue(RowId, eParamName, Converter.EnsureAllowedObjectType(eParamValue));
        } //end SetValue

        /// <summary>
        /// Reads a specific field of a List item.
        /// </summary>
        /// <param name="RowId">the first number returned by the Find method</param>
        /// <param name="eParamName">The value specifying the field to be read (integer fields will
        /// be returned as long values, string fields as strings).</param>
        /// <remarks>IMPORTANT NOTE: This function reads directly from the shared memory of the list.
        /// </remarks>
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public object GetValue(int RowId, Zendelor.AddIn.Import.EFieldName eParamName)
        {
            // The result is returned as the COM object produced it, with no conversion, so callers
            // must cast according to the field type.
            return this.m_InternalCOMObject.GetValue(RowId, eParamName);
        } //end GetValue

        /// <summary>
        /// Finds all items matching the conditions specified in the aFilter array.<see cref="Zendelor.AddIn.Import.ImportFilterList" />
        /// </summary>
        /// <returns>one Action/VarLong per item found, and that matches to the filter
        /// the items are sorted by the first field criterion of the filter array</returns>
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public int[] Find(Zendelor.AddIn.Import.ImportFilterList Filter)
        {
            // The filter is sent in its DCore representation and the COM result, a variant, is
            // converted to int[] through Converter. The first returned number is the RowId that
            // SetValue, GetValue and DeleteItem expect.
            return Converter.ConvertVariantToIntArray(this.m_InternalCOMObject.Find(Filter.GetDCoreRepresentation()));
        } //end Find

        /// <summary>
        /// Gets the number of packets in the list.
        /// <see cref="AddItem" />
        /// </summary>
        /// <param name="ClientID">(Optional) If specified, only the number of items in this list with the specified ClientID will be returned.</param>
        /// <returns>Returns the number of entries in the list (or subset).</returns>
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class. \r\n" +
            "Use System.Collections.Generic.List<T> instead.")]
        public int GetListCount(int ClientID = -1)
        {
            // With the default -1 the count is requested without a client restriction; any other
            // value is passed on as the ClientID to count.
            return this.m_InternalCOMObject.GetListCount(ClientID);
        } //end GetListCount
    } //end class List

    //import definition of Utils, defines all allowed types specifically
    /// <summary>
    /// Conains utility functions for the import filters.
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Utils
    {
        /// <summary>
        /// This is the same wrapping pattern as List: every member forwards to this field, so it
        /// must be set before use.
        /// </summary>
        internal Zendelor.Import.Interop.Utils m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this class.")]
        public Utils(Zendelor.Import.Interop.Utils value)
        {
            // The reference is kept as is, with no null check and no copy.
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Analyzes the file format and determines the number of bits per color pixel.
        /// </summary>
        /// <param name="FileName">Name of file to be analyzed.</param>
        [System.Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this function. \r\n" +
            "Use the .Net function Image.RawFormat instead.")]
        public int GetImageFormatInfo(string FileName)
        {
            // The file name goes straight to the COM object; this wrapper does not check that the
            // file exists.
            return this.m_InternalCOMObject.GetImageFormatInfo(FileName);
        } //end GetImageFormatInfo

        /// <summary>
        /// Returns the number of pages a file has.
        /// </summary>
        /// <param name="FileName">Name of the file for analysation.</param>
        /// <returns>Returns the number of pages the input file has.</returns>
        [System.Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this function. \r\n" +
            "Use the .Net function Image.GetFrameCount(FrameDimension.Page) instead.")]
        public short GetImagePageCount(string FileName)
        {
            // The short page count is returned unchanged from the COM object.
            return this.m_InternalCOMObject.GetImagePageCount(FileName);
        } //end GetImagePageCount

        /// <summary>
        /// Loads a parameter from a Windows formatted ini file (uses Windows function GetPrivateProfileString)
        /// </summary>
        /// <param name="Section">Name of the section where the key is located.</param>
        /// <param name="key">The key name to be searched for in the specified section.</param>
        /// <param name="DEFAULT">A default value to return if no matching key can be found.</param>
        /// <param name="INIFile">The full name, including path to the ini file</param>
        [System.Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this function. \r\n" +
            "Use channel configuration instead.")]
        public string GetIniString(string Section, string key, string DEFAULT, string INIFile)
        {
            // The arguments keep the GetPrivateProfileString order: section, key, default, file.
            // Swapping key and default would compile but look up the wrong key.
            return this.m_InternalCOMObject.GetIniString(Section, key, DEFAULT, INIFile);
        } //end GetIniString

        /// <summary>
        /// Writes a parameter to a Windows formatted ini file (uses Windows function WritePrivateProfileString)
        /// </summary>
        /// <param name="Section">Name of the section where the key is located.</param>
        /// <param name="key">The key name to be searched for in the specified section.</param>
        /// <param name="Value">The value which should be stored.</param>
        /// <param name="INIFile">The full name, including path to the ini file.</param>
        /// <returns>Returns the value assigned.</returns>
        [System.Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
            "The X4D 4.0 platform does not contain runtime code for this function. \r\n" +
            "Use channel configuration instead.")]
        public string WriteIniString(string Section, string key, string Value, string INIFile)
        {
            // The returned string comes from the COM object and is not checked here.
            return this.m_InternalCOMObject.WriteIniString(Section, key, Value, INIFile);
        } //end WriteIniString
    } //end class Utils

    //import definition of Image, defines all allowed types specifically
    /// <summary>
    /// free image control functions
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Image
    {
        /// <summary>
        /// Each sub-object property below wraps a fresh reading of this field's members.
        /// </summary>
        internal Zendelor.Import.Interop.Image m_InternalCOMObject;

        /// <summary>
        /// Constructor of the Image class.
        /// </summary>
        [System.CLSCompliant(false)]
        public Image(Zendelor.Import.Interop.Image value)
        {
            // This constructor, unlike the class, has no Obsolete attribute, so calling it raises
            // no compiler warning for the constructor itself.
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// General information about an image, preferably information from the image header, but could also be OCR recognition results etc.<see cref="Zendelor.AddIn.Import.InfoFunctions" />
        /// </summary>
        public Zendelor.AddIn.Import.InfoFunctions Info
        {
            // Each get reads the COM Info property up to twice and creates a new wrapper, so two
            // reads never return the same wrapper instance.
            get
            {
                // A null COM sub-object gives null rather than a wrapper around null, which would
                // otherwise fail only on its first member call.
                if (this.m_InternalCOMObject.Info == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Import.InfoFunctions(this.m_InternalCOMObject.Info);
            }
        } //end Info

        /// <summary>
        /// Drawing functions to print the loaded image.<see cref="Zendelor.AddIn.Import.PrinterFunctions" />
        /// </summary>
        public Zendelor.AddIn.Import.PrinterFunctions Printer
        {
            get
            {
                // Same rule as Info: null stays null, and any other value gets a new wrapper on
                // every get.
                if (this.m_InternalCOMObject.Printer == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Import.PrinterFunctions(this.m_InternalCOMObject.Printer);
            }
        } //end Printer

        /// <summary>
        /// Control for PDF file creation properties
        /// </summary>
        public Zendelor.AddIn.Import.PDFProperties PDF
        {
            get
            {
                // Same null rule as the other sub-object properties, so callers must check the
                // result for null.
                if (this.m_InternalCOMObject.PDF == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Import.PDFProperties(this.m_InternalCOMObject.PDF);
            }
        } //end PDF

        /// <summary>
        /// Bitmap manipulation functions.<see cref="Zendelor.AddIn.Import.BitmapFunctions" />
        /// </summary>
        public Zendelor.AddIn.Import.BitmapFunctions Bitmap
        {
            get
            {
                // The null check is repeated here so that callers never receive a BitmapFunctions
                // with a null COM reference.
                if (this.m_InternalCOMObject.Bitmap == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Import.BitmapFunctions(this.m_InternalCOMObject.Bitmap);
            }
        } //end Bitmap

        /// <summary>
        /// File format saving properties
        /// </summary>
        public Zendelor.AddIn.Import.FileFunctions File
        {
            get
            {
                // Same null rule; FileFunctions holds the load and save methods, so this returns
                // null whenever the COM File member is null.
                if (this.m_InternalCOMObject.File == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.Import.FileFunctions(this.m_InternalCOMObject.File);
            }
        } //end File
    } //end class Image

    //import definition of BitmapFunctions
    /// <summary>
    /// Bitmap functions, e.g. rotating an image.<see cref="Zendelor.AddIn.Import.Image" />
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class BitmapFunctions
    {
        /// <summary>
        /// Properties below read and write the COM object directly, so each set takes effect at
        /// once and nothing is cached here.
        /// </summary>
        internal Zendelor.Import.Interop.BitmapFunctions m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        [System.CLSCompliant(false)]
        public BitmapFunctions(Zendelor.Import.Interop.BitmapFunctions value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Returns the size of the loaded image in bytes.
        /// </summary>
        public int Size
        {
            get
            {
                // The values come from the COM object each time; a load or rotate in between can
                // change them.
                return this.m_InternalCOMObject.Size;
            }
            set
            {
                // The value is written through without range checks.
                this.m_InternalCOMObject.Size = value;
            }
        } //end Size

        /// <summary>
        /// Returns the number of dpi the image comes with in x direction.
        /// </summary>
        public short XResolution
        {
            get
            {
                // XResolution is a short here, while PDFProperties.XResolution is an int, so the
                // two cannot be assigned to each other without a cast.
                return this.m_InternalCOMObject.XResolution;
            }
            set
            {
                // The value is written through to the COM object with no validation.
                this.m_InternalCOMObject.XResolution = value;
            }
        } //end XResolution

        /// <summary>
        /// Returns the number of dpi the image comes with in y direction
        /// </summary>
        public short YResolution
        {
            get
            {
                return this.m_InternalCOMObject.YResolution;
            }
            set
            {
                this.m_InternalCOMObject.YResolution = value;
            }
        } //end YResolution

        /// <summary>
        /// Returns the current loaded images width.
        /// </summary>
        public float Width
        {
            get
            {
                // Width and Height are float in this wrapper because the COM property types are
                // float.
                return this.m_InternalCOMObject.Width;
            }
            set
            {
                this.m_InternalCOMObject.Width = value;
            }
        } //end Width

        /// <summary>
        /// Returns the current loaded images height.
        /// </summary>
        public float Height
        {
            get
            {
                // Height is read live from the COM object, so it reflects the last load or
                // rotation.
                return this.m_InternalCOMObject.Height;
            }
            set
            {
                this.m_InternalCOMObject.Height = value;
            }
        } //end Height

        /// <summary>
        /// Turns the image using the stated degree value, that can be 0, 90, 180, 270.
        /// </summary>
        /// <param name="iDegree">Number of degrees turned counter-clockwise, must be multible of 90.</param>
        public short Rotate(int iDegree)
        {
            // iDegree is not checked here; values other than multiples of 90 are left to the COM
            // object, whose short result is returned unchanged.
            return this.m_InternalCOMObject.Rotate(iDegree);
        } //end Rotate
    } //end class BitmapFunctions

    //import definition of FileFunctions
    /// <summary>
    /// File converting functions.
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class FileFunctions
    {
        /// <summary>
        /// All load and save calls act on the image held by this COM object, so loading a new image
        /// replaces what a later save will write.
        /// </summary>
        internal Zendelor.Import.Interop.FileFunctions m_InternalCOMObject;

        /// <summary>
        /// constructor of <see cref="FileFunctions" />
        /// </summary>
        [System.CLSCompliant(false)]
        public FileFunctions(Zendelor.Import.Interop.FileFunctions value)
        {
            // The reference is stored without a null check.
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Loads the image from an array.
        /// </summary>
        /// <param name="vBuffer">Any array typed Variant with image data.</param>
        /// <param name="iBitsPerPixel">Target color depth after loading. Use 24 for JPEG images.</param>
        /// <param name="lPage">The page of a multipage image to be loaded first. Defaults to the
        /// first page or 0.</param>
        /// <param name="lPages">The number of pages starting with lPage to be loaded.<br/>
        /// Default is -1 which loads the whole image.<br/>
        /// Value of 1 means load only the page specified by lPage.</param>
        /// <param name="bLoadAppend">OPTIONAL, If true, the image is loaded into the next page.</param>
        public short LoadFromArray(
            System.Byte[] vBuffer,
            [System.Runtime.InteropServices.Optional] short iBitsPerPixel,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(0)] int lPage,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lPages,
            [System.Runtime.InteropServices.Optional] bool bLoadAppend
        )
        {
            // With the defaults lPage 0 and lPages -1, the whole image from its first page is
            // loaded. For example, lPage 2 with lPages 1 loads only that one page. An omitted
            // iBitsPerPixel or bLoadAppend arrives as 0 or false.
            return this.m_InternalCOMObject.LoadFromArray(vBuffer, iBitsPerPixel, lPage, lPages, bLoadAppend);
        } //end LoadFromArray

        /// <summary>
        /// Loads the image from file.
        /// </summary>
        /// <param name="sFileName">the file name of the image to load</param>
        /// <param name="iBitsPerPixel">iBitsPerPixel (optional) default: the image is loaded with the same color depth as it was saved.<br/>
        /// Use 24 for JPEG images.</param>
        /// <param name="lPage">lPage (optional) default: 0, the first page of a multipage image to be loaded first</param>
        /// <param name="lPages">lPages (optional) default: -1, the number of pages starting with lPage to be loaded.
        /// <para/>-1 load the whole image.
        /// <para/>1 load only the page specified by lPage</param>
        /// <param name="bLoadAppend">
        /// <para/>bLoadAppend (optional) if true, the image is loaded into the next page, as given by Image.Info.visible_pages.</param>
        /// <returns>
        /// <para/>Returns whether the load operation succeeded: 0 = success.</returns>
        public short LoadFromFile(
            string sFileName,
            [System.Runtime.InteropServices.Optional] short iBitsPerPixel,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(0)] int lPage,
            [System.Runtime.InteropServices.Optional,
             System.Runtime.InteropServices.DefaultParameterValue(-1)] int lPages,
            [System.Runtime.InteropServices.Optional] bool bLoadAppend
        )
        {
            // A result of 0 means success, so callers must test the returned short rather than
            // expect an exception.
            return this.m_InternalCOMObject.LoadFromFile(sFileName, iBitsPerPixel, lPage, lPages, bLoadAppend);
        } //end LoadFromFile

        /// <summary>
        /// Saves the image as a single- or multipage PDF file.
        /// </summary>
        /// <param name="sFileName">The name of the file to be created.</param>
        /// <param name="bLowMemUsage">Optional. Specify true to reduce PDF file size at the expense
        ///  of higher memory consumption.</param>
        /// <param name="bUseDPI">Optional. Specify true if you want the saved PDF to respect the
        /// images DPI. Note however that IIF/X4D PDF viewers will not comply with the images DPI,
        /// and always clip based on pixel values.</param>
        /// <returns>Possible Return values:
        /// <para/>0 = success
        /// <para/>1 = error
        /// <para/>2 = invalid image data
        /// <para/>4 = file format not supported
        /// </returns>
        public short SaveAsPDFFile(
            string sFileName,
            [System.Runtime.InteropServices.Optional] bool bLowMemUsage,
            [System.Runtime.InteropServices.Optional] bool bUseDPI
        )
        {
            // Both flags default to false when omitted. The short result code is returned for the
            // caller to check.
            return this.m_InternalCOMObject.SaveAsPDFFile(sFileName, bLowMemUsage, bUseDPI);
        } //end SaveAsPDFFile

        /// <summary>
        /// Saves the image as a single- or multipage PDF file in an array.
        /// </summary>
        /// <param name="bLowMemUsage">Optional. Specify true to reduce PDF file size at the
        /// expense of higher memory consumption.</param>
        /// <param name="bUseDPI">Optional. Specify true if you want the saved PDF to respect the
        /// images DPI. Note however that IIF/X4D PDF viewers will not comply with the images DPI,
        /// and always clip based on pixel values.</param>
        /// <returns>Returns a byte array containing the PDF file.<seealso cref="SaveAsPDFFile" />
        /// </returns>
        public System.Byte[] SaveAsPDFArray(
            [System.Runtime.InteropServices.Optional] bool bLowMemUsage,
            [System.Runtime.InteropServices.Optional] bool bUseDPI
        )
        {
            // The COM result is cast to byte[], so a result of any other type throws
            // InvalidCastException.
            return (System.Byte[])this.m_InternalCOMObject.SaveAsPDFArray(bLowMemUsage, bUseDPI);
        } //end SaveAsPDFArray

        /// <summary>
        /// Saves the image as a CCITT Group 4 formatted single- or multipage TIFF file.
        /// </summary>
        /// <param name="sFileName">The name of the file to be created.</param>
        /// <returns>
        /// Possible return values are:
        ///<para/>0 = success
        ///<para/>1 = error
        ///<para/>2 = invalid image data
        ///<para/>3 = image defect
        ///<para/>4 = file format not supported.
        /// </returns>
        public short SaveAsGroup4TiffFile(string sFileName)
        {
            // The result code is returned unchanged; 0 means success.
            return this.m_InternalCOMObject.SaveAsGroup4TiffFile(sFileName);
        } //end SaveAsGroup4TiffFile

        /// <summary>
        /// Saves the image as a CCITT Group4 formatted single- or multipage TIFF file in an array.
        /// </summary>
        public System.Byte[] SaveAsGroup4TiffArray()
        {
            // The cast to byte[] throws InvalidCastException if the COM object returns any other
            // type.
            return (System.Byte[])this.m_InternalCOMObject.SaveAsGroup4TiffArray();
        } //end SaveAsGroup4TiffArray

        /// <summary>
        /// Saves the image as a JPEG compressed single- or multipage TIFF file.
        /// </summary>
        /// <param name="sFileName">The name of the file to be created.</param>
        /// <returns>
        /// Possible return values are:
        ///<para/>0 = success
        ///<para/>1 = error
        ///<para/>2 = invalid image data
        ///<para/>3 = image defect
        ///<para/>4 = file format not supported.
        /// </returns>
        public short SaveAsJPEGTiffFile(string sFileName)
        {
            // The returned code follows the same 0 to 4 scheme as the other file savers.
            return this.m_InternalCOMObject.SaveAsJPEGTiffFile(sFileName);
        } //end SaveAsJPEGTiffFile

        /// <summary>
        /// Saves the image as a JPEG compressed single- or multipage TIFF file in an array.
        /// </summary>
        public System.Byte[] SaveAsJPEGTiffArray()
        {
            // The cast assumes the COM result is a byte array.
            return (System.Byte[])this.m_InternalCOMObject.SaveAsJPEGTiffArray();
        } //end SaveAsJPEGTiffArray

        /// <summary>
        /// Saves the image as a JPEG compressed single image file.
        /// </summary>
        /// <param name="sFileName">The name of the file to be created.</param>
        /// <returns>Possible Return values are:
        /// <para/>0 = success
        ///<para/>1 = error
        ///<para/>2 = invalid image data
        ///<para/>3 = image defect
        ///<para/>4 = file format not supported
        /// </returns>
        public short SaveAsJPEGFile(string sFileName)
        {
            // The result code must be checked by the caller; failure does not throw here.
            return this.m_InternalCOMObject.SaveAsJPEGFile(sFileName);
        } //end SaveAsJPEGFile

        /// <summary>
        /// Saves the image as a JPEG compressed single image file in an array.
        /// </summary>
        public System.Byte[] SaveAsJPEGArray()
        {
            // The cast assumes the COM result is a byte array.
            return (System.Byte[])this.m_InternalCOMObject.SaveAsJPEGArray();
        } //end SaveAsJPEGArray

        /// <summary>
        /// Saves the image as an uncompressed single- or multipage TIFF file.
        /// </summary>
        /// <param name="sFileName">The name of the file to be created.</param>
        /// <returns>Possible Return values are:
        /// <para/>0 = success
        ///<para/>1 = error
        ///<para/>2 = invalid image data
        ///<para/>3 = image defect
        ///<para/>4 = file format not supported
        /// </returns>
        public short SaveAsTIFFFile(string sFileName)
        {
            // The result code is returned unchanged for the caller to check.
            return this.m_InternalCOMObject.SaveAsTIFFFile(sFileName);
        } //end SaveAsTIFFFile

        /// <summary>
        /// Saves the image as an uncompressed single- or multipage TIFF file in an array.
        /// </summary>
        public System.Byte[] SaveAsTIFFArray()
        {
            // The cast assumes the COM result is a byte array.
            return (System.Byte[])this.m_InternalCOMObject.SaveAsTIFFArray();
        } //end SaveAsTIFFArray
    } //end class FileFunctions

    //import definition of Image.Info, defines all allowed types specifically
    /// <summary>
    /// Information about the loaded image.<see cref="Zendelor.AddIn.Import.Image" />
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class InfoFunctions
    {
        /// <summary>
        /// This field holds the COM object that supplies the header values below.
        /// </summary>
        internal Zendelor.Import.Interop.InfoFunctions m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public InfoFunctions(Zendelor.Import.Interop.InfoFunctions value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Number of bits per pixel of the loaded image.
        /// </summary>
        public short InfoBits
        {
            get
            {
                // Bits per pixel are read fresh on each access.
                return this.m_InternalCOMObject.InfoBits;
            }
            set
            {
                this.m_InternalCOMObject.InfoBits = value;
            }
        } //end InfoBits

        /// <summary>
        /// A value specifying how the image is formatted. Values can be:
        ///       0 = Microsoft .BMP
        ///       1 = TIFF
        ///       2 = JPEG
        ///       3 = PNG
        ///       4 = DcsIntTiff (internal format)
        /// </summary>
        public short InfoFormat
        {
            get
            {
                // InfoFormat is a short code, from 0 to 4 per the list above; the wrapper does not
                // map it to an enum.
                return this.m_InternalCOMObject.InfoFormat;
            }
            set
            {
                // The value is written through unchecked, so values outside 0 to 4 reach the COM
                // object.
                this.m_InternalCOMObject.InfoFormat = value;
            }
        } //end InfoFormat
    } //end class InfoFunctions

    //import definition of Image.PDF, defines all allowed types specifically
    /// <summary>
    /// Export properties for PDF files.<see cref="Zendelor.AddIn.Import.Image" />
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class PDFProperties
    {
        /// <summary>
        /// Both resolution properties write directly into this COM object.
        /// </summary>
        internal Zendelor.Import.Interop.PDFProperties m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public PDFProperties(Zendelor.Import.Interop.PDFProperties value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Global resolution to be used when creating PDF files, resolution in x direction.
        /// <para/>PDF files support hardware-independent resolution, which multiples of 72dpi are
        /// most appropriate.<para/>Defaults to 200.
        /// </summary>
        public int XResolution
        {
            get
            {
                // The value is read straight from the COM object; the documented default is 200.
                return this.m_InternalCOMObject.XResolution;
            }
            set
            {
                // The value is not checked against the 72 dpi multiples recommended above.
                this.m_InternalCOMObject.XResolution = value;
            }
        } //end XResolution

        /// <summary>
        /// Global resolution to be used when creating PDF files, resolution in y direction.
        /// <para/>PDF files support hardware-independent resolution, which multiples of 72dpi are
        /// most appropriate.<para/>Defaults to 200.
        /// </summary>
        public int YResolution
        {
            get
            {
                // Same rule as XResolution: the value is read live from the COM object.
                return this.m_InternalCOMObject.YResolution;
            }
            set
            {
                // The value is written through unchecked.
                this.m_InternalCOMObject.YResolution = value;
            }
        } //end YResolution
    } //end class PDFProperties

    //import definition of Image.Printer, defines all allowed types specifically
    /// <summary>
    /// Print control functions for BRAROZO X4D.Import.Ark.<see cref="Zendelor.AddIn.Import.Image" />
    /// </summary>
    [System.Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\n" +
        "The X4D 4.0 platform does not contain runtime code for this class.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class PrinterFunctions
    {
        /// <summary>
        /// Printing calls go through this field, so PrintStart and PrintEnd must be called on the
        /// same wrapper's COM object.
        /// </summary>
        internal Zendelor.Import.Interop.PrinterFunctions m_InternalCOMObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="value">The wrapped COM object.</param>
        [System.CLSCompliant(false)]
        public PrinterFunctions(Zendelor.Import.Interop.PrinterFunctions value)
        {
            // The reference is stored as given.
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Prints the loaded image into the given rectangle.
        /// </summary>
        /// <param name="fLeft">Left position of the image.</param>
        /// <param name="fTop">Top position of the image.</param>
        /// <param name="fWidth">Printed width of the image.</param>
        /// <param name="fHeight">Printed height of the image.</param>
        public void PrintImage(float fLeft, float fTop, float fWidth, float fHeight)
        {
            // The coordinates are passed through unchanged, in float units.
            this.m_InternalCOMObject.PrintImage(fLeft, fTop, fWidth, fHeight);
        } //end PrintImage

        /// <summary>
        /// Renders the image into the given device context.
        /// </summary>
        /// <param name="hDC">Device context to render into.</param>
        /// <param name="fLeft">image left padding</param>
        /// <param name="fTop">image top padding</param>
        /// <param name="fWidth">image render width</param>
        /// <param name="fHeight">image render height</param>
        public short Render(int hDC, float fLeft, float fTop, float fWidth, float fHeight)
        {
            // The hDC is an int, so on a 64-bit process a device-context handle must fit in 32
            // bits to pass through here unchanged.
            return this.m_InternalCOMObject.Render(hDC, fLeft, fTop, fWidth, fHeight);
        } //end Render

        /// <summary>
        /// Starts print control.
        /// </summary>
        /// <returns>Returns the hDC of the started printer.</returns>
        public int PrintStart()
        {
            // The returned hDC is what PrintEnd expects; the printer DC is destroyed only when
            // PrintEnd is called with it.
            return this.m_InternalCOMObject.PrintStart();
        } //end PrintStart

        /// <summary>
        /// End printer control task. This function destroys the DC of the printer assigned to this object.
        /// </summary>
        /// <param name="hDC"> the DC of the printer assigned to this object, this should be the object returned with PrintStart function</param>
        public void PrintEnd(int hDC)
        {
            // Pass the hDC returned by PrintStart. Calling PrintEnd destroys that DC, so it must
            // not be used for Render afterwards.
            this.m_InternalCOMObject.PrintEnd(hDC);
        } //end PrintEnd
    } //end class PrinterFunctions
}
