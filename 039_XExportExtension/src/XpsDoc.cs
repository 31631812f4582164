using System;
using System.Collections.Generic;

using System.Windows.Xps;
using System.Windows.Xps.Packaging;
using System.IO.Packaging;
using System.Drawing;
using System.Runtime.InteropServices;

namespace XExportExtension
{
    /// <summary>
    /// Exporter-Object for Xps 
    /// </summary>
    [ComVisible(false)]
    internal class XpsDoc : IDisposable
    {
        private bool disposed = false;
        private Package m_document;
        // Create an XpsDocument in the Package.
		private XpsDocument m_xpsdoc;
        // Create a sequence for the new XpsDocument.
        private IXpsFixedDocumentSequenceWriter m_xpsdocseq;
        // Create a document for the new XpsDocument.
        private IXpsFixedDocumentWriter m_xpsdocwriter;
        private XpsPage aktpage = null;
        private Int64 m_jpegqual = 75;
        // A structure to hold FontInfo
        internal class FontInfo
        {
            private Uri m_Uri;
            private FontImage m_fontimage;

            public FontInfo(Uri FontUri, FontImage fontimage)
            {
                m_Uri = FontUri;
                m_fontimage = fontimage;
            }
            public Uri FontUri
            {
                get { return m_Uri; }
            }
            public FontImage Image
            {
                get { return m_fontimage; }
            }
        }
        /// <summary>
        /// Font cache keyed by font name and shared with every page, so each font's bytes are
        /// embedded only once per document; later pages add a relationship to the part already
        /// written.
        /// </summary>
        private Dictionary<string, FontInfo> m_fonts = new Dictionary<string, FontInfo>();
        // end of FontInfo structure
        internal XpsDoc(string filename)
        {
            // Create a Package on top of the file.
            m_document= Package.Open(filename, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite);
            // Order matters: the sequence must exist before the fixed document, and Close commits
            // them in reverse order.
            m_xpsdoc = new XpsDocument(m_document);
            m_xpsdocseq = m_xpsdoc.AddFixedDocumentSequence();
            m_xpsdocwriter = m_xpsdocseq.AddFixedDocument();
        }
        /// <summary>
        /// Only pages created after a change take the new value; the page that is already open
        /// keeps its own.
        /// </summary>
        public int JPEGQuality
        {
            get { try { return (int)m_jpegqual; } catch { throw; } }
            set
            {
                try
                {
                    if ((value < 0) || (value > 100))
                    {
                        throw new ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality");
                    }
                    m_jpegqual = value;
                }
                catch { throw; }
            }
        }
        /// <summary>
        /// Commits and releases the open page; calling it with no page open does nothing.
        /// </summary>
        public void Save() {
            if (aktpage != null) {
                aktpage.save();
                aktpage.Dispose();
                aktpage = null;
            }
        }
        /// <summary>
        /// Not guarded against a second call; a further Close runs the commits again on writers
        /// that are already committed.
        /// </summary>
        public void Close()
        {
            Save();
            // Flush the page changes to the document
            m_xpsdocwriter.Commit();
            // Flush the pages sequence to the document
            m_xpsdocseq.Commit();
            // Close the document
            m_xpsdoc.Close();
            // Close the package
            m_document.Close();
            m_document = null;
        }
        public XpsPage AddPage() {
            if (aktpage != null) {
                aktpage.save();
                aktpage.Dispose();
            }
            // The new page gets the shared font cache, so fonts embedded on earlier pages can be
            // reused here.
            aktpage = new XpsPage(m_xpsdocwriter, m_document, m_fonts);
            aktpage.JPEGQuality = (int)m_jpegqual;

            return aktpage;
        }
        #region IDisposable Members
        [ComVisible(false)]
        public void Dispose()
        {
            try
            {
                this.Dispose(true);
                GC.SuppressFinalize(this);
            }
            catch { throw; }
        }
        #endregion
        private void Dispose(bool disposing)
        {
            try
            {
                if (!disposed)
                {
                    if (disposing)
                    {
                        // Null once Close has run, so disposing closes the document only if
                        // Close has not already done so.
                        if (m_document != null)
                        {
                            Close();
                        }
                    }
                    disposed = true;
                }
            }
            catch { throw; }
        }
    }
}
