/*
 * Counts PDF pages or renders one page through the gsdll32.dll / gsdll64.dll converter, driven by
 * a single command-line style string. A caller sets ConverterPath to the folder holding one of
 * those DLLs, may set VariableFormat, then calls pdf2bmp. pdf2bmp splits the string into at most
 * eight tokens, and realMain picks switches out of them by prefix and validates them. It then
 * hands the source file, output folder and converter paths to a CGS651Parser, whose Load must
 * return 0 before GetPageCount or OpenPage is called. Bad or missing switches throw
 * ApplicationException, while parser failures come back as false.
 */
namespace BRAROZO.X4D.PdfLib
{
    public class ConvToPdf
    {
        #region "Private Fields"
        /// <summary>
        /// Converter folder, stored with a trailing separator once set; while it is still empty,
        /// realMain's Path.Combine yields just the bare DLL name.
        /// </summary>
        private string m_ConverterPath;
        #endregion

        #region "Class Constructors"
        /// <summary>
        /// Constructor
        /// </summary>
        public ConvToPdf()
        {
            this.m_ConverterPath = "";
        }
        #endregion

        #region "Class Properties"
        /// <summary>
        /// Accepts a folder only if it contains the 32-bit or the 64-bit DLL; realMain picks
        /// between them later by process bitness. A backslash is appended unless the value already
        /// ends in either slash, so C:\gs\bin is stored as C:\gs\bin\.
        /// </summary>
        public string ConverterPath
        {
            get { return this.m_ConverterPath; }
            set
            {
                if ((System.IO.File.Exists(System.IO.Path.Combine(value, "gsdll32.dll")))
                    || (System.IO.File.Exists(System.IO.Path.Combine(value, "gsdll64.dll"))))
                {
                    if (!value.EndsWith("\\")
                        && !value.EndsWith("/"))
                    {
                        this.m_ConverterPath = value + "\\";
                    }
                    else
                    {
                        this.m_ConverterPath = value;
                    }
                }
                else
                {
                    // The stored path is left unchanged, so a rejected assignment keeps the
                    // previous value.
                    throw new System.ApplicationException("illegal path");
                }
            }
        }

        /// <summary>
        /// True renders each page at its own size; false (the default) fits every page into A4.
        /// </summary>
        public bool VariableFormat { get; set; }
        #endregion

        #region "Class Methods"
        /// <summary>
        /// Public entry point, e.g. /c:print /s:"C:\in.pdf" /d:C:\out /f:p1.bmp /p:1 /rx:96 /ry:96.
        /// Invalid switches throw rather than return false.
        /// </summary>
        public bool pdf2bmp(string CmdLine)
        {
            // Fixed capacity of eight tokens, which covers the seven print switches plus /pw:; any
            // further tokens are dropped.
            int argc = 8;
            string[] argv = new string[argc];
            int index = 0;

            // index becomes the number of tokens actually stored, so realMain scans only filled
            // slots.
            index = this.parseCommandLine(CmdLine, ref argv, 0);

            return this.realMain(index, argv);
        }
        #endregion

        #region "Private Methods"

        /// <summary>
        /// Recursively splits cmdLine at whitespace outside double quotes, storing one token per
        /// call in argv[index] and returning how many tokens it stored from index on. Quotes stay
        /// inside the token. Example: /s:"a b.pdf" /d:x gives argv[0]=/s:"a b.pdf", argv[1]=/d:x
        /// and a return of 2.
        /// </summary>
        private int parseCommandLine(string cmdLine, ref string[] argv, int index)
        {
            // Stops once argv is full, so extra tokens are ignored instead of overflowing the
            // array.
            if (argv.Length == index)
            {
                return 0;
            }

            // Trimming also drops the separator left at the front by the previous level's Remove
            // and collapses runs of spaces.
            cmdLine = cmdLine.Trim();
            if (string.IsNullOrEmpty(cmdLine))
            {
                return 0;
            }

            bool isFilePath = false;
            int i = 0;
            System.Text.StringBuilder buf = new System.Text.StringBuilder();
            foreach (char c in cmdLine.ToCharArray())
            {
                if ((!isFilePath)
                    && char.IsWhiteSpace(c))
                {
                    argv[index] = buf.ToString();
                    // Removes only the characters already copied; the whitespace itself stays and
                    // is trimmed by the next call.
                    cmdLine = cmdLine.Remove(0, i);
                    return this.parseCommandLine(cmdLine, ref argv, (index + 1)) + 1;
                }
                if (c == '\"')
                {
                    // Each quote toggles quoted mode, so an unbalanced quote turns the rest of the
                    // line into one token.
                    isFilePath = !isFilePath;
                }
                buf.Append(c);
                i++;
            }

            // Input ended without trailing whitespace, so the last token is stored here.
            argv[index] = buf.ToString();
            return 1;
        }//parseCommandLine<END>

        /// <summary>
        /// Scans only the first argc tokens and returns the text after the prefix in the first
        /// token that starts with it, matching case-sensitively. Prefixes include the colon, so /p:
        /// never matches a /pw: token. An empty result means absent or valueless, which realMain
        /// treats alike.
        /// </summary>
        private string findArg(string prefix, int argc, string[] argv)
        {
            //Find and return the value of the argument that starts with prefix
            for (int i = 0; i < argc; ++i)
            {
                if (argv[i].StartsWith(prefix))
                {
                    return argv[i].Substring(prefix.Length);
                }
            }//for<END>

            return "";
        }//findArg<END>

        private string getFileName(string str)
        {
            // Strips quotes from both ends only, so a quoted "C:\a b.pdf" becomes C:\a b.pdf;
            // inner quotes stay.
            return str.Trim(new char[] { '\"' });
        }//getFileName<END>

        private bool Is64BitProcess()
        {
            // A pointer size of 8 means a 64-bit process, which can only load the 64-bit DLL.
            return (System.IntPtr.Size == 8);
        }//Is64BitProcess<END>


        /// <summary>
        /// Every required switch is validated before a parser is created, so a bad call throws
        /// without opening the source. /c:, /s: and /d: serve both modes. print also needs /p:,
        /// /f:, /rx: and /ry:, with the three numbers parsed as int. /c: is compared
        /// case-insensitively, so /c:COUNT works.
        /// </summary>
        private bool realMain(int argc, string[] argv)
        {
            string CONV_PATH = this.m_ConverterPath;
            string CONV_FILE_PATH = System.IO.Path.Combine(this.m_ConverterPath, ((this.Is64BitProcess() == false) ? ("gsdll32.dll") : ("gsdll64.dll")));

            //option
            string option = this.findArg("/c:", argc, argv);  //Optional values : count, print
            if (string.IsNullOrEmpty(option))
            {
                throw new System.ApplicationException("err_InvalidParams");
            }

            //srcfile
            string srcfile = this.findArg("/s:", argc, argv);
            if (string.IsNullOrEmpty(srcfile))
            {
                throw new System.ApplicationException("err_InvalidParams");
            }
            srcfile = this.getFileName(srcfile);

            //dest folder
            string destfolder = this.findArg("/d:", argc, argv);
            if (string.IsNullOrEmpty(destfolder))
            {
                throw new System.ApplicationException("err_InvalidParams");
            }
            destfolder = this.getFileName(destfolder);

            //password
            string password = this.findArg("/pw:", argc, argv);      //password for pdf

            // Count mode returns false on a non-zero Load and succeeds only when GetPageCount,
            // given the destination folder, returns 0.
            if (option.Equals("count", System.StringComparison.InvariantCultureIgnoreCase))
            {
                CGS651Parser parser = new CGS651Parser(srcfile, CONV_PATH, CONV_FILE_PATH);

                int result = parser.Load();
                if (result != 0)
                {
                    return false;
                }

                return (parser.GetPageCount(destfolder) == 0);
            }
            else if (option.Equals("print", System.StringComparison.InvariantCultureIgnoreCase))
            {
                //pageno
                string pageno_str = this.findArg("/p:", argc, argv);
                if (string.IsNullOrEmpty(pageno_str))
                {
                    throw new System.ApplicationException("err_InvalidParams");
                }
                int pageno;
                if (!int.TryParse(pageno_str, out pageno))
                {
                    throw new System.ApplicationException("err_InvalidParams");
                }

                //destfile
                string destfile = this.findArg("/f:", argc, argv);
                if (string.IsNullOrEmpty(destfile))
                {
                    throw new System.ApplicationException("err_InvalidParams");
                }
                destfile = this.getFileName(destfile);

                //resolution X
                string rx_str = this.findArg("/rx:", argc, argv);
                if (string.IsNullOrEmpty(rx_str))
                {
                    throw new System.ApplicationException("err_InvalidParams");
                }
                int rx = 0;
                if (!int.TryParse(rx_str, out rx))
                {
                    throw new System.ApplicationException("err_InvalidParams");
                }

                //resolution Y
                string ry_str = this.findArg("/ry:", argc, argv);
                if (string.IsNullOrEmpty(ry_str))
                {
                    throw new System.ApplicationException("err_InvalidParams");
                }
                int ry = 0;
                if (!int.TryParse(ry_str, out ry))
                {
                    throw new System.ApplicationException("err_InvalidParams");
                }


                CGS651Parser parser = new CGS651Parser(srcfile, CONV_PATH, CONV_FILE_PATH);
                // VariableFormat reaches the parser only in print mode.
                parser.VariableFormat = this.VariableFormat;

                int result = parser.Load();
                if (result != 0)
                {
                    return false;
                }

                // password is empty when no /pw: token was given and is passed on as is.
                return parser.OpenPage(pageno, destfolder, destfile, rx, ry, password);
            }
            else
            {
                // Any option other than count or print is rejected like a missing switch.
                throw new System.ApplicationException("err_InvalidParams");
            }
        }//realMain<END>
        #endregion

    }//ConvToPdf<END>

}//namespace BRAROZO.X4D.PDFLIB<END>
