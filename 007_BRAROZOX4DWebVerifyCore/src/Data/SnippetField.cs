/*
 * Holds a field's rectangle on its sheet, its rectangle within a snippet, and the sheet index.
 */
using System.Drawing;
using Zendelor.DRID.Interop;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    public class SnippetField
    {
        public Rectangle OriginalRect { get; set; }
        public Rectangle SnippetRect { get; set; }
        public int SheetIndex { get; set; }
        public SnippetField()
        {
           
        }
    }
}
