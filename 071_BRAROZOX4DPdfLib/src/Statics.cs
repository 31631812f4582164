namespace BRAROZO.X4D.PdfLib
{
    using System;
    using System.Globalization;
    using System.Reflection;
    using System.Security;
    using System.Text;
    internal class Statics
    {
        internal enum ErrCodes
        {
            errNone = 0,
            errOpenFile = 1,
            errBadCatalog = 2,
            errDamaged = 3,
            errEncrypted = 4,
            errHighlightFile = 5,
            errBadPrinter = 6,
            errPrinting = 7,
            errPermission = 8,
            errBadPageNum = 9,
            errFileIO = 10
        };

		//------------------------------------------------------------------------
		// gfx constants
		//------------------------------------------------------------------------
		public const int gfxColorMaxComps = 32;   // max number of color components
		//------------------------------------------------------------------------
		// stream constants
		//------------------------------------------------------------------------
		public const int fileStreamBufSize = 256;

		//------------------------------------------------------------------------
		// Lexer constants
		//------------------------------------------------------------------------
		public const int tokBufSize = 128;		// size of token buffer
		/// <summary>
		/// Matches C's EOF, a value that no byte read as 0 to 255 can take.
		/// </summary>
		public const int EOF = -1;

        // Scan a string to a uint, returns false for error.
        internal static bool ScanToUint(byte[] buf, out int u)
        {
            return ScanToUint(Encoding.ASCII.GetString(buf), out u);
        }
        /// <summary>
        /// Parses the first space-free token after trimming as hexadecimal, so "1A 0" gives 26;
        /// empty or non-hex text returns false.
        /// </summary>
        internal static bool ScanToUint(string buf, out int u)
        {
            buf = buf.Trim();
            // After Trim the string cannot start with a space, so p is either -1 or above 0.
            var p = buf.IndexOf(' ');
            return int.TryParse(buf.Substring(0, p > 0 ? p : buf.Length), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out u);
        }
        // Scan a string to an int, returns false for error.
        internal static bool ScanToint(string buf, out int u)
        {
            // Same token rule as the hex parser but decimal with an optional sign, so " -12 0 R"
            // gives -12.
            buf = buf.Trim();
            var p = buf.IndexOf(' ');
            return int.TryParse(buf.Substring(0, p > 0 ? p : buf.Length), NumberStyles.AllowLeadingWhite|NumberStyles.AllowTrailingWhite|NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out u);
        }
        internal static bool isdigit(int c)
        {
            return (c >= 0x30) && (c <= 0x39);
        }

        internal static bool isspace(int c)
        {
            // Only the low byte is tested, decoded as ASCII, so bytes above 0x7F become '?' and
            // never count as space.
            return char.IsWhiteSpace(Encoding.ASCII.GetChars(new byte[] { (byte)(c & 0xFF) })[0]);
        }

        internal static bool IsXDigit(char c)
        {
            if ('0' <= c && c <= '9')
                return true;
            if ('a' <= c && c <= 'f')
                return true;
            if ('A' <= c && c <= 'F')
                return true;
            return false;
        }

        /// <summary>
        /// Inverted like C strncmp: returns true when the bytes, read as ASCII, differ from
        /// tocompare, and false on a match.
        /// </summary>
        internal static bool strncmp(byte[] buf, int start, int length, string tocompare)
        {
            return !String.Equals(Encoding.ASCII.GetString(buf, start, length), tocompare);
        }
        internal static unsafe int Compare(byte[] buffer1, byte[] buffer2, int count)
        {
            // Pins both arrays so their addresses stay valid during the native call.
            fixed (byte* lpBuffer1 = buffer1, lpBuffer2 = buffer2)
            {
                return NativeMethods.memcmp(new IntPtr(lpBuffer1), new IntPtr(lpBuffer2), count);
            }
        }

        /// <summary>
        /// File version of this assembly, or an empty string when the attribute is absent.
        /// </summary>
        internal static string AssemblyVersion
        {
            get
            {
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false);
                if (attributes.Length == 0)
                {
                    return "";
                }
                return ((AssemblyFileVersionAttribute)attributes[0]).Version;
            }
        }

        internal static string AssemblyCopyright
        {
            get
            {
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false);
                if (attributes.Length == 0)
                {
                    return "";
                }
                return ((AssemblyCopyrightAttribute)attributes[0]).Copyright;
            }
        }
    }
}
