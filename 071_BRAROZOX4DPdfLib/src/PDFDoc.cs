/*
 * Opens a PDF from a file path or from a supplied stream and gives callers one object for document
 * data, page display, permissions and embedded files. Every constructor ends in setup, which reads
 * the header version, builds the cross-reference table, checks encryption and loads the catalog.
 * If that fails as damaged or with a bad catalog, the whole chain runs again once with xref
 * repair. Callers should check isOk first, because most later methods go straight to catalog or
 * xref, and those stay null after a failed setup. The underlying stream is shared by saveAs,
 * isLinearized and Dispose.
 */
using System;
using System.Globalization;
using System.Text;

#pragma warning disable 1591

namespace BRAROZO.X4D.PdfLib {
	/// <summary>
	/// Класс PDFDoc предоставляет данные документа / параметры. Это парсит (см. также:&#160; <see cref="XRef" /> и &#160; <see cref="Catalog" />) и управляет доступом к документу.
	/// </summary>
	///
	/// <seealso cref="T:System.IDisposable" />
	internal class PDFDoc : IDisposable {
		/// <summary>
		/// Sets how many leading bytes checkHeader scans, and also the starting buffer size in
		/// getEmbeddedFileMem.
		/// </summary>
		const int headerSearchSize = 1024;

		/// <summary>
		/// Callback handed unchanged to page display and slice display, together with the caller's
		/// state object.
		/// </summary>
		internal delegate Boolean abortCheckCbkDel (Object o);

		String fileName;
		System.IO.Stream file;
		BaseStream str;

		PDFCore core;
		Double pdfVersion;

		XRef xref;
		Catalog catalog;
		Outline outline;
		OptionalContent optContent;

		Boolean ok;
		Statics.ErrCodes errCode;
		/// <summary>
		/// Set only when the first setup attempt failed and the attempt with xref repair succeeded.
		/// </summary>
		public Boolean reconstructed;

		/// <summary>
		/// Has 256 entries, one per byte value, so any Byte value can index it without a range
		/// check.
		/// </summary>
		static internal Int32[] pdfDocEncoding = {
			0x0000, 0x0001, 0x0002, 0x0003, 0x0004, 0x0005, 0x0006, 0x0007,
			0x0008, 0x0009, 0x000a, 0x000B, 0x000C, 0x000D, 0x000E, 0x000F,
			0x0010, 0x0011, 0x0012, 0x0013, 0x0014, 0x0015, 0x0016, 0x0017,
			0x02d8, 0x02c7, 0x02c6, 0x02d9, 0x02dd, 0x02db, 0x02da, 0x02dc,
			0x0020, 0x0021, 0x0022, 0x0023, 0x0024, 0x0025, 0x0026, 0x0027,
			0x0028, 0x0029, 0x002a, 0x002b, 0x002c, 0x002d, 0x002e, 0x002f,
			0x0030, 0x0031, 0x0032, 0x0033, 0x0034, 0x0035, 0x0036, 0x0037,
			0x0038, 0x0039, 0x003a, 0x003b, 0x003c, 0x003d, 0x003e, 0x003f,
			0x0040, 0x0041, 0x0042, 0x0043, 0x0044, 0x0045, 0x0046, 0x0047,
			0x0048, 0x0049, 0x004a, 0x004b, 0x004c, 0x004d, 0x004e, 0x004f,
			0x0050, 0x0051, 0x0052, 0x0053, 0x0054, 0x0055, 0x0056, 0x0057,
			0x0058, 0x0059, 0x005a, 0x005b, 0x005c, 0x005d, 0x005e, 0x005f,
			0x0060, 0x0061, 0x0062, 0x0063, 0x0064, 0x0065, 0x0066, 0x0067,
			0x0068, 0x0069, 0x006a, 0x006b, 0x006c, 0x006d, 0x006e, 0x006f,
			0x0070, 0x0071, 0x0072, 0x0073, 0x0074, 0x0075, 0x0076, 0x0077,
			0x0078, 0x0079, 0x007a, 0x007b, 0x007c, 0x007d, 0x007e, 0x0000,
			0x2022, 0x2020, 0x2021, 0x2026, 0x2014, 0x2013, 0x0192, 0x2044,
			0x2039, 0x203a, 0x2212, 0x2030, 0x201e, 0x201c, 0x201d, 0x2018,
			0x2019, 0x201a, 0x2122, 0xfb01, 0xfb02, 0x0141, 0x0152, 0x0160,
			0x0178, 0x017d, 0x0131, 0x0142, 0x0153, 0x0161, 0x017e, 0x0000,
			0x20ac, 0x00a1, 0x00a2, 0x00a3, 0x00a4, 0x00a5, 0x00a6, 0x00a7,
			0x00a8, 0x00a9, 0x00aa, 0x00ab, 0x00ac, 0x0000, 0x00ae, 0x00af,
			0x00b0, 0x00b1, 0x00b2, 0x00b3, 0x00b4, 0x00b5, 0x00b6, 0x00b7,
			0x00b8, 0x00b9, 0x00ba, 0x00bb, 0x00bc, 0x00bd, 0x00be, 0x00bf,
			0x00c0, 0x00c1, 0x00c2, 0x00c3, 0x00c4, 0x00c5, 0x00c6, 0x00c7,
			0x00c8, 0x00c9, 0x00ca, 0x00cb, 0x00cc, 0x00cd, 0x00ce, 0x00cf,
			0x00d0, 0x00d1, 0x00d2, 0x00d3, 0x00d4, 0x00d5, 0x00d6, 0x00d7,
			0x00d8, 0x00d9, 0x00da, 0x00db, 0x00dc, 0x00dd, 0x00de, 0x00df,
			0x00e0, 0x00e1, 0x00e2, 0x00e3, 0x00e4, 0x00e5, 0x00e6, 0x00e7,
			0x00e8, 0x00e9, 0x00ea, 0x00eb, 0x00ec, 0x00ed, 0x00ee, 0x00ef,
			0x00f0, 0x00f1, 0x00f2, 0x00f3, 0x00f4, 0x00f5, 0x00f6, 0x00f7,
			0x00f8, 0x00f9, 0x00fa, 0x00fb, 0x00fc, 0x00fd, 0x00fe, 0x00ff
		};

		#region Private Methods

		/// <summary>
		/// Rewinds the stream before checkHeader, because the header is read from the current
		/// position. Outline and optional content are built only after setup2 succeeds, since both
		/// need the catalog and xref that setup2 leaves null on failure.
		/// </summary>
		Boolean setup (String ownerPassword, String userPassword) {
			str.reset();

			checkHeader();

			if (!setup2(ownerPassword, userPassword, false)) {
				// Only these two error codes lead to a retry with a rebuilt xref. Errors such as
				// errEncrypted fail at once.
				if (errCode == Statics.ErrCodes.errDamaged || errCode == Statics.ErrCodes.errBadCatalog) {
					Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "PDF file is damaged - attempting to reconstruct xref table...");
					if (!setup2(ownerPassword, userPassword, true)) return false;
					reconstructed = true;
				}
				else return false;
			}
			outline = new Outline(catalog.getOutline(), xref);
			optContent = new OptionalContent(this);
			return true;
		}

		/// <summary>
		/// The steps must run in this order: the xref gives the trailer that checkEncryption reads,
		/// and the catalog is loaded only after encryption keys are set on the xref. On any failure
		/// it records errCode and nulls whatever it built, so a second call starts clean.
		/// </summary>
		Boolean setup2 (String ownerPassword, String userPassword, Boolean repairXRef) {
			xref = new XRef(str, repairXRef);
			if (!xref.isOk()) {
				Error.error(Error.ErrorCategory.errSyntaxError, -1, "Couldn't read xref table");
				errCode = xref.getErrorCode();
				xref = null;
				return false;
			}

			if (!checkEncryption(ownerPassword, userPassword)) {
				errCode = Statics.ErrCodes.errEncrypted;
				xref = null;
				return false;
			}

			catalog = new Catalog(this);
			if (!catalog.isOk()) {
				Error.error(Error.ErrorCategory.errSyntaxError, -1, "Couldn't read page catalog");
				errCode = Statics.ErrCodes.errBadCatalog;
				catalog = null;
				xref = null;
				return false;
			}
			return true;
		}

		/// <summary>
		/// Reads 1024 bytes into a 1025-byte buffer and searches them for the version. pdfVersion
		/// stays 0 unless the text starts with '%', "PDF-" follows, and a '.' sits right after one
		/// major digit, which must be '1'. For example, "%PDF-1.7" gives hd=1, hdr[6]='.', major
		/// '1' and minor '7', so the version is 1.7. A "%PDF-2.0" header leaves the version at 0.
		/// </summary>
		void checkHeader () {
			Byte[] hdrBuf = new Byte[headerSearchSize + 1];

			pdfVersion = 0;
			for (Int32 i = 0; i < headerSearchSize; ++i) {
				// At end of stream getChar gives -1, and the cast stores it as 255. Short files
				// therefore still fill the whole buffer.
				hdrBuf[i] = (Byte)str.getChar();
			}
			try {
				String hdr = Encoding.ASCII.GetString(hdrBuf);
				if (hdr[0] == '%') {
					Int32 hd = hdr.IndexOf("PDF-");
					// Requires a position above 0. A match at index 0 cannot occur anyway, since
					// hdr[0] is already '%'.
					if (hd > 0) {
						if (hdr[hd + 5] == '.') {
							// version comes after "PDF-"
							Char major = hdr[hd + 4];
							Char minor = hdr[hd + 6];
							if (major >= '1' && major < '2' && minor >= '0' && minor <= '9') pdfVersion = (Double)(major - '0') + ((Double)(minor - '0')) / 10;
						}
					}
				}
			}
			catch {
			}
		}

		/// <summary>
		/// With no Encrypt dictionary in the trailer, the document is treated as readable. If the
		/// handler cannot be made, the check fails. A handler that reports no encryption passes
		/// without touching the xref. Otherwise the passwords must pass the handler's check, and
		/// only then are the key, permission and algorithm values handed to the xref for later
		/// decryption.
		/// </summary>
		Boolean checkEncryption (String ownerPassword, String userPassword) {
			PdfObject encrypt = new PdfObject();

			xref.getTrailerDict().dictLookup("Encrypt", encrypt);
			Boolean isValid;
			if (encrypt.isDict()) {
				SecurityHandler secHdlr;
				if ((secHdlr = SecurityHandler.make(this, encrypt)) != null) {
					if (secHdlr.isUnencrypted()) isValid = true;
					else if (secHdlr.checkEncryption(ownerPassword, userPassword)) {
						xref.setEncryption(secHdlr.getPermissionFlags(), secHdlr.getOwnerPasswordOk(), secHdlr.getFileKey(), secHdlr.getFileKeyLength(), secHdlr.getEncVersion(), secHdlr.getEncAlgorithm());
						isValid = true;
					}
					else isValid = false;
				}
				else isValid = false;
			}
			else isValid = true;
			encrypt.Free();
			return isValid;
		}

		/// <summary>
		/// Returns false when the catalog gives no stream for idx. Otherwise it copies the decoded
		/// stream byte by byte into f, which the caller still owns and must dispose.
		/// </summary>
		Boolean saveEmbeddedFile2 (Int32 idx, System.IO.Stream f) {
			PdfObject stream = new PdfObject();

			if (catalog.getEmbeddedFileStreamObj(idx, stream) == null) return false;
			stream.streamReset();
			Int32 c;
			while ((c = stream.streamGetChar()) != -1) f.WriteByte((Byte)c);
			stream.streamClose();
			stream.Free();
			return true;
		}
		#endregion

		#region Public Methods
		public PDFDoc (String fileNameA) : this(fileNameA, null, null, null) { }

		public PDFDoc (String fileNameA, String ownerPassword) : this(fileNameA, ownerPassword, null, null) { }

		public PDFDoc (String fileNameA, String ownerPassword, String userPassword) : this(fileNameA, ownerPassword, userPassword, null) { }

		/// <summary>
		/// Tries the name as given, then in lower case, then in upper case. If all three opens
		/// fail, the constructor returns with ok false, errCode errOpenFile and str null.
		/// </summary>
		public PDFDoc (String fileNameA, String ownerPassword, String userPassword, PDFCore coreA) {
			PdfObject obj = new PdfObject();

			ok = false;
			errCode = Statics.ErrCodes.errNone;
			core = coreA;

			fileName = fileNameA;
			String tmpFn = fileName;
			try {
				file = new System.IO.FileStream(tmpFn, System.IO.FileMode.Open, System.IO.FileAccess.Read);
			}
			catch {
				try {
					tmpFn = fileName.ToLower();
					file = new System.IO.FileStream(tmpFn, System.IO.FileMode.Open, System.IO.FileAccess.Read);
				}
				catch {
					try {
						tmpFn = fileName.ToUpper();
						file = new System.IO.FileStream(tmpFn, System.IO.FileMode.Open, System.IO.FileAccess.Read);
					}
					catch {
						Error.error(Error.ErrorCategory.errIO, -1, "Couldn't open file '{0:t}'", fileName);
						errCode = Statics.ErrCodes.errOpenFile;
						return;
					}
				}
			}
			// The stream wrapper is given an object that has first been initialised to null.
			obj.initNull();
			str = new MyFileStream(file, 0, false, 0, obj);
			ok = setup(ownerPassword, userPassword);
		}

		public PDFDoc (BaseStream strA) : this(strA, null, null, null) { }

		public PDFDoc (BaseStream strA, String ownerPassword) : this(strA, ownerPassword, null) { }

		public PDFDoc (BaseStream strA, String ownerPassword, String userPassword) : this(strA, ownerPassword, userPassword, null) { }

		/// <summary>
		/// The caller's stream is used directly and file stays null, so Close has no effect here.
		/// Dispose still closes the stream.
		/// </summary>
		public PDFDoc (BaseStream strA, String ownerPassword, String userPassword, PDFCore coreA) {
			ok = false;
			errCode = Statics.ErrCodes.errNone;
			core = coreA;
			if (strA.getFileName() != null) fileName = strA.getFileName();
			else fileName = null;
			file = null;
			str = strA;
			ok = setup(ownerPassword, userPassword);
		}

		/// <param name="name"> The name. </param>
		public Boolean saveAs (String name) {
			System.IO.Stream f;

			try {
				f = new System.IO.FileStream(name, System.IO.FileMode.Create, System.IO.FileAccess.Write);
			}
			catch {
				Error.error(Error.ErrorCategory.errIO, -1, "Couldn't open file '{0:t}'", name);
				return false;
			}
			str.reset();
			Int32 c;
			while ((c = str.getChar()) != -1) {
				f.WriteByte((Byte)c);
			}
			str.close();
			f.Dispose();
			return true;
		}

		/// <summary>
		/// Releases only the file opened by the path constructor. The BaseStream wrapper is closed
		/// only by Dispose.
		/// </summary>
		public void Close () {
			if (file != null) {
				file.Dispose();
				file = null;
			}
		}

		public Boolean isOk () { return ok; }
		public Int32 getErrorCode () { return (Int32)errCode; }
		public String getFileName () { return fileName; }
		public XRef getXRef () { return xref; }
		public Catalog getCatalog () { return catalog; }
		public BaseStream getBaseStream () { return str; }
		/// <summary>
		/// Like the other page accessors here, this assumes setup succeeded, because catalog is
		/// null otherwise.
		/// </summary>
		public Double getPageMediaWidth (Int32 page) {
			return catalog.getPage(page).getMediaWidth();
		}
		public Double getPageMediaHeight (Int32 page) {
			return catalog.getPage(page).getMediaHeight();
		}
		public Double getPageCropWidth (Int32 page) {
			return catalog.getPage(page).getCropWidth();
		}
		public Double getPageCropHeight (Int32 page) {
			return catalog.getPage(page).getCropHeight();
		}
		public Int32 getPageRotate (Int32 page) {
			return catalog.getPage(page).getRotate();
		}
		public Int32 getNumPages () { return catalog.getNumPages(); }

		public void displayPage (OutputDev output, Int32 page, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing) {
			displayPage(output, page, hDPI, vDPI, rotate, useMediaBox, crop, printing, null, null);
		}
		public void displayPage (OutputDev output, Int32 page, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing, abortCheckCbkDel abortCheckCbk) {
			displayPage(output, page, hDPI, vDPI, rotate, useMediaBox, crop, printing, abortCheckCbk, null);
		}
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "System.Console.Write(System.String)")]
		public void displayPage (OutputDev output, Int32 page, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing, abortCheckCbkDel abortCheckCbk, Object abortCheckCbkData) {
			if (GlobalParams.globalParams.getPrintCommands()) {
				Console.Write(String.Format(CultureInfo.InvariantCulture, "***** page {0:D} *****\n", page));
			}
			catalog.getPage(page).display(output, hDPI, vDPI, rotate, useMediaBox, crop, printing, abortCheckCbk, abortCheckCbkData);
		}

		public void displayPages (OutputDev output, Int32 firstPage, Int32 lastPage, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing) {
			displayPages(output, firstPage, lastPage, hDPI, vDPI, rotate, useMediaBox, crop, printing, null, null);
		}
		public void displayPages (OutputDev output, Int32 firstPage, Int32 lastPage, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing, abortCheckCbkDel abortCheckCbk) {
			displayPages(output, firstPage, lastPage, hDPI, vDPI, rotate, useMediaBox, crop, printing, abortCheckCbk, null);
		}
		/// <summary>
		/// firstPage and lastPage are both included, and nothing is shown if firstPage is greater
		/// than lastPage. After each page, doneWithPage is called on the catalog.
		/// </summary>
		public void displayPages (OutputDev output, Int32 firstPage, Int32 lastPage, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing, abortCheckCbkDel abortCheckCbk, Object abortCheckCbkData) {
			for (Int32 page = firstPage; page <= lastPage; ++page) {
				displayPage(output, page, hDPI, vDPI, rotate, useMediaBox, crop, printing, abortCheckCbk, abortCheckCbkData);
				catalog.doneWithPage(page);
			}
		}
		public void displayPageSlice (OutputDev output, Int32 page, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing, Int32 sliceX, Int32 sliceY, Int32 sliceW, Int32 sliceH) {
			displayPageSlice(output, page, hDPI, vDPI, rotate, useMediaBox, crop, printing, sliceX, sliceY, sliceW, sliceH, null, null);
		}
		public void displayPageSlice (OutputDev output, Int32 page, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing, Int32 sliceX, Int32 sliceY, Int32 sliceW, Int32 sliceH, abortCheckCbkDel abortCheckCbk) {
			displayPageSlice(output, page, hDPI, vDPI, rotate, useMediaBox, crop, printing, sliceX, sliceY, sliceW, sliceH, abortCheckCbk, null);
		}
		public void displayPageSlice (OutputDev output, Int32 page, Double hDPI, Double vDPI, Int32 rotate, Boolean useMediaBox, Boolean crop, Boolean printing, Int32 sliceX, Int32 sliceY, Int32 sliceW, Int32 sliceH, abortCheckCbkDel abortCheckCbk, Object abortCheckCbkData) {
			catalog.getPage(page).displaySlice(output, hDPI, vDPI, rotate, useMediaBox, crop, sliceX, sliceY, sliceW, sliceH, printing, abortCheckCbk, abortCheckCbkData);
		}
		public Int32 findPage (Int32 num, Int32 gen) { return catalog.findPage(num, gen); }
		public Links getLinks (Int32 page) { return catalog.getPage(page).getLinks(); }
		public LinkDest findDest (String name) { return catalog.findDest(name); }
		public void processLinks (OutputDev output, Int32 page) { catalog.getPage(page).processLinks(output); }

		public Outline getOutline () { return outline; }
		public OptionalContent getOptionalContent () { return optContent; }
		/// <summary>
		/// These permission queries forward to the xref, which received the flags in
		/// checkEncryption. The overloads without an argument pass false for ignoreOwnerPW.
		/// </summary>
		public Boolean isEncrypted () { return xref.isEncrypted(); }
		public Boolean okToPrint () { return okToPrint(false); }
		public Boolean okToPrint (Boolean ignoreOwnerPW) { return xref.okToPrint(ignoreOwnerPW); }
		public Boolean okToChange () { return okToChange(false); }
		public Boolean okToChange (Boolean ignoreOwnerPW) { return xref.okToChange(ignoreOwnerPW); }
		public Boolean okToCopy () { return okToCopy(false); }
		public Boolean okToCopy (Boolean ignoreOwnerPW) { return xref.okToCopy(ignoreOwnerPW); }
		public Boolean okToAddNotes () { return okToAddNotes(false); }
		public Boolean okToAddNotes (Boolean ignoreOwnerPW) { return xref.okToAddNotes(ignoreOwnerPW); }
		public String readMetadata () { return catalog.readMetadata(); }
		public PdfObject getStructTreeRoot () { return catalog.getStructTreeRoot(); }
		/// <summary>
		/// Parses the first four objects from the start of the stream. It looks for the pattern
		/// "num gen obj &lt;&lt;dict&gt;&gt;" and reports true only if that dictionary has a
		/// Linearized entry that is a number greater than 0.
		/// </summary>
		public Boolean isLinearized () {
			Parser parser;
			PdfObject obj1 = new PdfObject();
			PdfObject obj2 = new PdfObject();
			PdfObject obj3 = new PdfObject();
			PdfObject obj4 = new PdfObject();
			PdfObject obj5 = new PdfObject();
			Boolean lin = false;

			obj1.initNull();
			parser = new Parser(xref, new Lexer(xref, str.makeSubStream(str.getStart(), false, 0, obj1)), true);
			parser.getObj(obj1);
			parser.getObj(obj2);
			parser.getObj(obj3);
			parser.getObj(obj4);
			if (obj1.isInt() && obj2.isInt() && obj3.isCmd("obj") && obj4.isDict()) {
				obj4.dictLookup("Linearized", obj5);
				if (obj5.isNum() && obj5.getNum() > 0) lin = true;
				obj5.Free();
			}
			obj4.Free();
			obj3.Free();
			obj2.Free();
			obj1.Free();
			parser.Done();
			return lin;
		}

		public PdfObject getDocInfo (PdfObject obj) { return xref.getDocInfo(obj); }
		public PdfObject getDocInfoNF (PdfObject obj) { return xref.getDocInfoNF(obj); }
		public Double getPDFVersion () { return pdfVersion; }
		public PDFCore getCore () { return core; }
		public Int32 getNumEmbeddedFiles () {
			return catalog.getNumEmbeddedFiles();
		}
		public String getEmbeddedFileName (Int32 idx) {
			return catalog.getEmbeddedFileName(idx);
		}
		public Int32 getEmbeddedFileNameLength (Int32 idx) {
			return catalog.getEmbeddedFileNameLength(idx);
		}
		public Boolean saveEmbeddedFile (Int32 idx, String path) {
			System.IO.Stream f;

			try {
				f = new System.IO.FileStream(path, System.IO.FileMode.Create, System.IO.FileAccess.Write);
			}
			catch {
				return false;
			}
			if (!saveEmbeddedFile2(idx, f)) {
				f.Dispose();
				return false;
			}
			f.Dispose();
			return true;
		}
		/// <summary>
		/// Returns null and leaves size unchanged when idx has no stream. Otherwise the buffer
		/// starts at 1024 bytes and doubles each time it fills. For 3000 bytes it grows from 1024
		/// to 2048 to 4096, and size is set to 3000. Callers must read only size bytes, because the
		/// array is usually longer. An empty stream gives a 1024-byte array with size 0.
		/// </summary>
		public Byte[] getEmbeddedFileMem (Int32 idx, ref Int32 size) {
			PdfObject stream = new PdfObject();

			if (catalog.getEmbeddedFileStreamObj(idx, stream) == null) return null;
			stream.streamReset();
			Byte[] buf = null;
			Int32 bufSize = headerSearchSize;
			buf = new Byte[bufSize];
			Int32 len = 0;
			Int32 c;
			while ((c = stream.streamGetChar()) != -1) {
				if (len == bufSize) {
					bufSize *= 2;
					Array.Resize(ref buf, bufSize);
				}
				buf[len++] = (Byte)c;
			}
			stream.streamClose();
			stream.Free();
			size = len;
			return buf;
		}

		#endregion
		#region IDisposable Support

		private Boolean m_disposed;

		/// <summary>
		/// m_disposed makes repeated calls do nothing. Managed resources are released only when
		/// disposing is true. str is nulled after closing, but file is disposed without being
		/// cleared.
		/// </summary>
		private void Dispose (Boolean disposing) {
			if (!m_disposed) {
				if (disposing) {
					if (str != null) {
						str.close();
						str = null;
					}
					if (file != null) {
						file.Dispose();
					}
				}
				m_disposed=true;
			}
		}

		public void Dispose () {
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion IDisposable
	}
}
