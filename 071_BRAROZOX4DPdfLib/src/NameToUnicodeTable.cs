/*
 * Gives the internal partial class a public parameterless constructor that does nothing.
 */
namespace BRAROZO.X4D.PdfLib {
    internal partial class NameToUnicodeTable {
        public NameToUnicodeTable() {
        }
    }
}
