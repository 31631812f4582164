/*
 * Runs the PDF engine types (PDFDoc, GlobalParams, PSOutputDev, TextOutputDev) for three jobs:
 * counting pages, writing a PostScript file beside a PDF, and extracting positioned text into a
 * DOCText. Each public method replaces the static GlobalParams.globalParams with settings read
 * from the PdfParams folder under GlobalPath. GlobalPath must therefore be set first, and all
 * calls share that one settings object. PageCount and Work reset the private option fields, map
 * them onto those settings, then open and close the document; PDF2Text ignores the fields.
 * PageCount signals failure with -1 and PDF2Text with numeric codes, while Work returns nothing
 * and removes its output file on most failures.
 */
using System;

namespace BRAROZO.X4D.PdfLib
{
    public class ConvertToPs
    {

        #region Public Properties / Filed

        /// <summary>
        /// Base folder whose PdfParams subfolder holds the engine configuration; the empty default
        /// makes that a relative PdfParams path.
        /// </summary>
        private string m_GlobalPath = "";

        public string GlobalPath { get { return m_GlobalPath; } set { m_GlobalPath = value; } }

        #endregion

        #region Public Method

        /// <summary>
        /// Returns the page count, or -1 when the file is missing, the paper size is rejected or
        /// the PDF does not open. Options are reset to a counting profile with quiet on, which
        /// turns on the engine's quiet error setting. No level flag is set, so the configured
        /// PostScript level is left alone.
        /// </summary>
        public int PageCount(string Filename)
        {
            PDFDoc doc = null;
            GlobalParams.PSLevel level;

            string ownerPW = null;
            string userPW = null;

            //
            int pagecount = -1;




            //====================== 파일이 없으면 종료 ================================
            if (System.IO.File.Exists(Filename) == false)
            {
                // A missing file returns before the global settings are replaced.
                return pagecount;
            }

            //============================ init param  =================================
            this.firstPage = 1;
            this.lastPage = 0;
            this.level1 = false;
            this.level1Sep = false;
            this.level2 = false;
            this.level2Sep = false;
            this.level3 = false;
            this.level3Sep = false;
            this.doEPS = false;
            this.doForm = false;
            this.noEmbedT1Fonts = false;
            this.noEmbedTTFonts = false;
            this.noEmbedCIDPSFonts = false;
            this.noEmbedCIDTTFonts = false;
            this.preload = false;
            this.paperSize = "A4";
            this.paperWidth = 0;
            this.paperHeight = 0;
            this.noCrop = false;
            this.expand = false;
            this.noShrink = false;
            this.noCenter = false;
            this.pageCrop = false;
            this.duplex = false;
            this.quiet = true;
            //========================================================================
            if (level1)
                level = GlobalParams.PSLevel.psLevel1;
            else if (level1Sep)
                level = GlobalParams.PSLevel.psLevel1Sep;
            else if (level2Sep)
                level = GlobalParams.PSLevel.psLevel2Sep;
            else if (level3)
                level = GlobalParams.PSLevel.psLevel3;
            else if (level3Sep)
                level = GlobalParams.PSLevel.psLevel3Sep;
            else
                level = GlobalParams.PSLevel.psLevel2;
            // With all level flags false the chain above falls to Level 2, yet setPSLevel below
            // runs only when some flag is set. The form check relies on the enum ordering the
            // Level 1 variants below psLevel2.
            if (doForm && level < GlobalParams.PSLevel.psLevel2)
            {
                Console.Error.Write("Error: forms are only available with Level 2 output.\n");
                return pagecount;
            }

            //-------------------------------------------------------
            //-> after enter here, need path of "PdfParam" folder
            String Path = System.IO.Path.Combine(m_GlobalPath, "PdfParams");
            //-------------------------------------------------------
            // read config file
            GlobalParams.globalParams = new GlobalParams(Path);
            // A named paper size takes precedence; width and height apply only when paperSize is
            // empty, and a zero dimension keeps the configured value.
            if (!string.IsNullOrEmpty(paperSize))
            {
                if (!GlobalParams.globalParams.setPSPaperSize(paperSize))
                {
                    Console.Error.Write("Invalid paper size\n");
                    return pagecount;
                }
            }
            else
            {
                if (paperWidth != 0)
                    GlobalParams.globalParams.setPSPaperWidth(paperWidth);
                if (paperHeight != 0)
                    GlobalParams.globalParams.setPSPaperHeight(paperHeight);
            }
            // Each setter runs only when its flag is set, so unset flags keep what the PdfParams
            // configuration supplied.
            if (noCrop)
                GlobalParams.globalParams.setPSCrop(false);
            if (expand)
                GlobalParams.globalParams.setPSExpandSmaller(true);
            if (noShrink)
                GlobalParams.globalParams.setPSShrinkLarger(false);
            if (noCenter)
                GlobalParams.globalParams.setPSCenter(false);
            if (duplex)
                GlobalParams.globalParams.setPSDuplex(duplex);
            if (level1 || level1Sep || level2 || level2Sep || level3 || level3Sep)
                GlobalParams.globalParams.setPSLevel(level);
            if (noEmbedT1Fonts)
                GlobalParams.globalParams.setPSEmbedType1(!noEmbedT1Fonts);
            if (noEmbedTTFonts)
                GlobalParams.globalParams.setPSEmbedTrueType(!noEmbedTTFonts);
            if (noEmbedCIDPSFonts)
                GlobalParams.globalParams.setPSEmbedCIDPostScript(!noEmbedCIDPSFonts);
            if (noEmbedCIDTTFonts)
                GlobalParams.globalParams.setPSEmbedCIDTrueType(!noEmbedCIDTTFonts);
            if (preload)
                GlobalParams.globalParams.setPSPreload(preload);
            if (quiet)
                GlobalParams.globalParams.setErrQuiet(quiet);
            //-----------------------------------------------

            //-----------------------------------------------
            // open PDF file
            if (!string.IsNullOrEmpty(ownerPassword)) ownerPW = ownerPassword; else ownerPW = null;
            // Empty passwords are passed to PDFDoc as null.
            if (!string.IsNullOrEmpty(userPassword)) userPW = userPassword; else userPW = null;

            doc = new PDFDoc(Filename, ownerPW, userPW);


            // A document that fails to open leaves pagecount at -1 and is still closed below.
            if (doc.isOk())
            {
                pagecount = doc.getNumPages();
            }
            //-----------------------------------------------

            if (doc != null) doc.Close();

            return pagecount;
        }

        /// <summary>
        /// Writes Filename as Level 3 PostScript on A4 to a .ps file beside it, covering all pages.
        /// A leading '-' marks a check-only run: the output file is created as a writability probe
        /// but nothing is rendered. Success then only means the document opened, allows printing
        /// and needed no reconstruction. Callers learn the outcome from whether the output file
        /// remains.
        /// </summary>
        public void Work(string Filename)
        {
            PDFDoc doc = null;
            GlobalParams.PSLevel level;

            string ownerPW = null;
            string userPW = null;

            string psFileName;

            PSOutputDev psOut = null;

            //
            bool weird_file = false;
            // -1 means no later step succeeded, 0 success, 1 the PDF did not open, 2 the
            // PostScript device failed, 3 printing is not permitted.
            int error_code = -1;




            /////
            if (Filename.StartsWith("-")) //statdard io but 
            {
                // All leading dashes are removed, so --e:\a.pdf also becomes e:\a.pdf.
                Filename = Filename.TrimStart(new char[] { '-' });   //remove "-"  save temp file path ex)"e:\aaa.pdf"
                weird_file = true;
            }


            //====================== 파일이 없으면 종료 ================================
            if (System.IO.File.Exists(Filename) == false)
            {
                return;
            }


            //============================ init param  =================================
            this.firstPage = 1;
            this.lastPage = 0;
            this.level1 = false;
            this.level1Sep = false;
            this.level2 = false;
            this.level2Sep = false;
            // Unlike PageCount, Level 3 is on and quiet is off, so the level is pushed into the
            // settings and engine errors are not silenced.
            this.level3 = true;
            this.level3Sep = false;
            this.doEPS = false;
            this.doForm = false;
            this.noEmbedT1Fonts = false;
            this.noEmbedTTFonts = false;
            this.noEmbedCIDPSFonts = false;
            this.noEmbedCIDTTFonts = false;
            this.preload = false;
            this.paperSize = "A4";
            this.paperWidth = 0;
            this.paperHeight = 0;
            this.noCrop = false;
            this.expand = false;
            this.noShrink = false;
            this.noCenter = false;
            this.pageCrop = false;
            this.duplex = false;
            this.quiet = false;
            //========================================================================
            if (level1)
                level = GlobalParams.PSLevel.psLevel1;
            else if (level1Sep)
                level = GlobalParams.PSLevel.psLevel1Sep;
            else if (level2Sep)
                level = GlobalParams.PSLevel.psLevel2Sep;
            else if (level3)
                level = GlobalParams.PSLevel.psLevel3;
            else if (level3Sep)
                level = GlobalParams.PSLevel.psLevel3Sep;
            else
                level = GlobalParams.PSLevel.psLevel2;
            if (doForm && level < GlobalParams.PSLevel.psLevel2)
            {
                Console.Error.Write("Error: forms are only available with Level 2 output.\n");
                return;
            }


            // check output file
            PSOutMode mode = PSOutMode.psModePS;
            // With doEPS and doForm reset to false this yields psModePS; EPS would win if both
            // were set.
            mode = doEPS ? PSOutMode.psModeEPS : doForm ? PSOutMode.psModeForm : PSOutMode.psModePS;

            //-------------------------------------------------------
            //-> after enter here, need path of "PdfParam" folder
            String Path = System.IO.Path.Combine(m_GlobalPath, "PdfParams");
            //-------------------------------------------------------
            // read config file
            GlobalParams.globalParams = new GlobalParams(Path);
            if (!string.IsNullOrEmpty(paperSize))
            {
                if (!GlobalParams.globalParams.setPSPaperSize(paperSize))
                {
                    Console.Error.Write("Invalid paper size\n");
                    return;
                }
            }
            else
            {
                if (paperWidth != 0)
                    GlobalParams.globalParams.setPSPaperWidth(paperWidth);
                if (paperHeight != 0)
                    GlobalParams.globalParams.setPSPaperHeight(paperHeight);
            }

            // Base fonts are set up on the rendering and text paths but not in PageCount.
            GlobalParams.globalParams.setupBaseFonts(null);



            if (noCrop)
                GlobalParams.globalParams.setPSCrop(false);
            if (expand)
                GlobalParams.globalParams.setPSExpandSmaller(true);
            if (noShrink)
                GlobalParams.globalParams.setPSShrinkLarger(false);
            if (noCenter)
                GlobalParams.globalParams.setPSCenter(false);
            if (duplex)
                GlobalParams.globalParams.setPSDuplex(duplex);
            if (level1 || level1Sep || level2 || level2Sep || level3 || level3Sep)
                GlobalParams.globalParams.setPSLevel(level);
            if (noEmbedT1Fonts)
                GlobalParams.globalParams.setPSEmbedType1(!noEmbedT1Fonts);
            if (noEmbedTTFonts)
                GlobalParams.globalParams.setPSEmbedTrueType(!noEmbedTTFonts);
            if (noEmbedCIDPSFonts)
                GlobalParams.globalParams.setPSEmbedCIDPostScript(!noEmbedCIDPSFonts);
            if (noEmbedCIDTTFonts)
                GlobalParams.globalParams.setPSEmbedCIDTrueType(!noEmbedCIDTTFonts);
            if (preload)
                GlobalParams.globalParams.setPSPreload(preload);
            if (quiet)
                GlobalParams.globalParams.setErrQuiet(quiet);





            // open PDF file
            if (!string.IsNullOrEmpty(ownerPassword)) ownerPW = ownerPassword; else ownerPW = null;
            if (!string.IsNullOrEmpty(userPassword)) userPW = userPassword; else userPW = null;

            doc = new PDFDoc(Filename, ownerPW, userPW);
            if (!doc.isOk())
            {
                // An open failure never reaches the output-file block, so no file is created or
                // deleted.
                error_code = 1;
            }
            // check for copy permission
            else if (!doc.okToPrint())
            {
                // A refusal is logged through Error, and the output file is never created.
                Error.error(Error.ErrorCategory.errNotAllowed, -1, "Printing this document is not allowed.");
                error_code = 3;
            }
            else
            {
                // construct PostScript file name
                if (System.IO.Path.GetExtension(Filename).ToLower() == ".pdf")
                {
                    // A .pdf extension of any case is replaced, so C:\docs\a.PDF gives
                    // C:\docs\a.ps; other names get the suffix appended, so a.bin becomes
                    // a.bin.ps.
                    psFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Filename), System.IO.Path.GetFileNameWithoutExtension(Filename));
                }
                else
                {
                    psFileName = Filename;
                }
                psFileName += (doEPS) ? ".eps" : ".ps";



                //이렇게 하면 psFile이 만들어 졌는지 확인할 수 있지 않느냐
                System.IO.Stream g = null;
                try
                {
                    // Creating or truncating the file up front shows whether it can be written.
                    // Any failure leaves g null and error_code at -1, so the delete below runs.
                    g = new System.IO.FileStream(psFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                }
                catch
                {
                    g = null;
                }

                if (g != null)
                {
                    // The probe stream is closed at once so the file is not held open when
                    // PSOutputDev opens the same path.
                    g.Dispose();


                    // firstPage below 1 becomes 1, and lastPage 0 (the reset value) or past the
                    // end becomes the last page, so a 5-page file renders pages 1 to 5.
                    if (firstPage < 1)
                        firstPage = 1;
                    if (lastPage < 1 || lastPage > doc.getNumPages())
                        lastPage = doc.getNumPages();

                    bool pageRangeOk = true;
                    if (doEPS || doForm)
                    {
                        // EPS and form output must cover exactly one page; a longer range leaves
                        // error_code at -1 and the file is deleted.
                        if (firstPage != lastPage)
                        {
                            Error.error(Error.ErrorCategory.errCommandLine, -1, "EPS and form files can only contain one page.");
                            pageRangeOk = false;
                        }
                    }



                    if (pageRangeOk)
                    {
                        ///no write
                        if (weird_file)  //standard io
                        {
                            // Check-only mode renders nothing. A reconstructed document leaves
                            // error_code at -1 and the probe file is deleted; otherwise the empty
                            // probe file stays.
                            if (doc.reconstructed == false)  //not reconstructed
                            {
                                error_code = 0;
                            }
                        }
                        else
                        {
                            psOut = new PSOutputDev(psFileName, doc, firstPage, lastPage, mode);
                            if (psOut.isOk())
                            {
                                // Renders the range at 72 by 72 with rotation 0; the next flag is
                                // true when pageCrop is off, and cropping follows the global
                                // setting.
                                doc.displayPages(psOut, firstPage, lastPage, 72, 72, 0, (pageCrop == false), GlobalParams.globalParams.getPSCrop(), true);
                                error_code = 0;
                            }
                            else
                            {
                                error_code = 2;
                            }
                        }
                    }



                }

                //cleanup:
                if (psOut != null) psOut.Close();

                // psOut has already been closed, so the file is released before it is deleted.
                if (error_code != 0)
                {
                    //failed to create PS file than Remove(Output) Ps file
                    System.IO.File.Delete(psFileName);
                }
            }

            // The document is closed whether or not it opened.
            if (doc != null) doc.Close();
        }

        /// <summary>
        /// Fills pdftext with one TextPage per PDF page, holding lines of words with boxes, font,
        /// size, underline, rotation, colour and per-character boxes, all at 72 dpi. Returns 0 on
        /// success, 99 if no text encoding is available, 1 if the PDF does not open, 2 if the text
        /// device fails and -99 on any exception. Pages added before a failure stay in pdftext. The
        /// document is opened without passwords and closed in finally.
        /// </summary>
        public int PDF2Text(string Filename, BRAROZO.X4D.DOCTEXT.DOCText pdftext)
        {
            int result = 0;
            PDFDoc doc = null;

            string ownerPW = null;
            string userPW = null;

            double fixedPitch = 0;

            try
            {
                // 99 is what the method returns if the encoding check below fails.
                result = 99;
                GlobalParams.globalParams = new GlobalParams(System.IO.Path.Combine(m_GlobalPath, "PdfParams"));
                GlobalParams.globalParams.setupBaseFonts(null);
                // A null encoding after this call means the configuration could not supply UTF-8,
                // and extraction stops.
                GlobalParams.globalParams.setTextEncoding("UTF-8");
                if (GlobalParams.globalParams.getTextEncoding() == null)
                {
                    Error.error(Error.ErrorCategory.errConfig, -1, "Couldn't get text encoding");
                    return result;
                }


                ownerPW = null;
                userPW = null;
                doc = new PDFDoc(Filename, ownerPW, userPW);
                if (!doc.isOk())
                {
                    result = 1;
                    return result;
                }


                int firstPage = 1;
                int lastPage = doc.getNumPages();
                TextOutputDev text_out;
                // One text device serves every page; each page's text is taken from it after
                // displayPage.
                text_out = new TextOutputDev(null, true, fixedPitch, false, false, doc.getXRef());
                if (!text_out.isOk())
                {
                    result = 2;	   //error texdev
                    return result;
                }

                for (int I = firstPage; I <= lastPage; ++I)
                {
                    double xMin, yMin, xMax, yMax;

                    //base pdf page info
                    BRAROZO.X4D.DOCTEXT.TextPage textpage = new BRAROZO.X4D.DOCTEXT.TextPage();
                    textpage.XResolution = 72.0;
                    textpage.YResolution = 72.0;
                    textpage.Pageno = I;

                    // Page bounds come from the crop box; the page is released with doneWithPage
                    // once the box values are copied.
                    Page page = doc.getCatalog().getPage(I);
                    PDFRectangle cropBox = page.getCropBox();
                    textpage.Left = cropBox.x1;
                    textpage.Right = cropBox.x2;
                    textpage.Bottom = cropBox.y2;
                    textpage.Top = cropBox.y1;
                    doc.getCatalog().doneWithPage(I);


                    //text out
                    doc.displayPage(text_out, I, 72, 72, 0, false, true, true);
                    TextPage text = text_out.takeText();
                    // Follows the flow, block, line and word lists through their next links; flows
                    // and blocks are flattened, so each engine line becomes at most one TextLine.
                    for (TextFlow flow = text.getFlows(); flow != null; flow = flow.getNext())
                    {
                        for (TextBlock blk = flow.getBlocks(); blk != null; blk = blk.getNext())
                        {
                            for (TextLine line = blk.getLines(); line != null; line = line.getNext())
                            {

                                BRAROZO.X4D.DOCTEXT.TextLine textline = new BRAROZO.X4D.DOCTEXT.TextLine();
                                
                                for (TextWord word = line.getWords(); word != null; word = word.Next)
                                {
                                    // Words in symbol fonts are skipped together with their
                                    // characters.
                                    if (word.FontInfo.IsSymbolFont == false)  //is symbol load
                                    {
                                        BRAROZO.X4D.DOCTEXT.TextWord textword = new BRAROZO.X4D.DOCTEXT.TextWord();

                                        //text info
                                        textword.Value = word.getText();

                                        // The smaller y goes to Bottom and the larger to Top.
                                        word.getBBox(out xMin, out yMin, out xMax, out yMax);
                                        textword.Left = xMin;
                                        textword.Right = xMax;
                                        textword.Bottom = yMin;
                                        textword.Top = yMax;

                                        // A missing font name is stored as an empty string.
                                        if (word.FontName == null)
                                        {
                                            textword.FontName = "";
                                        }
                                        else
                                        {
                                            textword.FontName = word.FontName;
                                        }


                                        textword.FontSize = word.FontSize;
                                        textword.Underlined = (word.isUnderlined == true) ? true : false;

                                        textword.Rotated = word.Rotation;

                                        // The box variables are reused to receive the red, green
                                        // and blue components.
                                        word.getColor(out xMin, out yMin, out xMax);
                                        textword.R = xMin; textword.G = yMin; textword.B = xMax;

                                        //text char info
                                        for (int i = 0; i < word.Length; ++i)
                                        {
                                            BRAROZO.X4D.DOCTEXT.TextChar textchar = new BRAROZO.X4D.DOCTEXT.TextChar();

                                            // i is passed by reference, so the call may move it
                                            // forward; the character box is then read at the moved
                                            // index, and ++i continues from there.
                                            string strValue = word.getCharBytes(ref i);
                                            word.getCharBBox(i, out xMin, out yMin, out xMax, out yMax);

                                            textchar.Value = strValue;
                                            textchar.Left = xMin;
                                            textchar.Right = xMax;
                                            textchar.Bottom = yMin;
                                            textchar.Top = yMax;

                                            textword.TextChars.Add(textchar);
                                        }

                                        textline.Words.Add(textword);

                                    }
                                }//for (TextWord word = line.getWords(); word != null; word = word.Next)<END>

                                // Lines whose words were all skipped are not added.
                                if (textline.Words.Count > 0)
                                {
                                    textpage.Lines.Add(textline);
                                }

                            }//for (TextLine line = blk.getLines(); line != null; line = line.getNext())<END>
                        }//for (TextBlock blk = flow.getBlocks(); blk != null; blk = blk.getNext())<END>
                    }//for (TextFlow flow = text.getFlows(); flow != null; flow = flow.getNext())<END>

                    // Each page is added even when it yields no lines.
                    pdftext.Pages.Add(textpage);

                }//for (int I = firstPage; I <= lastPage; ++I)<END>

                result = 0;
            } //try<END>
            catch
            {
                // Any exception becomes -99, and pages added before it remain in pdftext.
                result = -99;
            } //catch<END>
            finally
            {
                if (doc != null)
                    doc.Close();
            }//finally<END>

            return result;
        }

        #endregion

        
        #region Privatge Field

        /// <summary>
        /// PageCount and Work overwrite every option field from here through quiet at the start of
        /// each call, so these initial values are replaced before use.
        /// </summary>
        private int firstPage = 1;
        /// <summary>
        /// 0 means up to the last page; Work clamps it against the document's page count.
        /// </summary>
        private int lastPage = 0;
        private bool level1 = false;
        private bool level1Sep = false;
        private bool level2 = false;
        private bool level2Sep = false;
        private bool level3 = false;
        private bool level3Sep = false;
        private bool doEPS = false;
        private bool doForm = false;
        private bool noEmbedT1Fonts = false;
        private bool noEmbedTTFonts = false;
        private bool noEmbedCIDPSFonts = false;
        private bool noEmbedCIDTTFonts = false;
        private bool preload = false;
        /// <summary>
        /// An empty paperSize selects paperWidth and paperHeight instead of a named size.
        /// </summary>
        private string paperSize = "";
        private int paperWidth = 0;
        private int paperHeight = 0;
        private bool noCrop = false;
        private bool expand = false;
        private bool noShrink = false;
        private bool noCenter = false;
        private bool pageCrop = false;
        private bool duplex = false;
        private bool quiet = false;

        internal static GlobalParams globalParams;

        private string ownerPassword = "";
        private string userPassword = "";

        #endregion
    }

}
