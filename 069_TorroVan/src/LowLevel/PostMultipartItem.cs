/*
 * Holds one form-data part of a multipart POST: its name, optional file name and content type, the
 * stream with its body, and the boundary. It also writes the header block that comes before the
 * body. Disposing closes and releases the content stream.
 */
using System;
using System.IO;

namespace TorroVan.LowLevel
{
    public class PostMultiPartItem : IDisposable
    {
        private bool disposedValue = false;

        public PostMultiPartItem()
        {

        }

        public PostMultiPartItem(string name)
            : this()
        {
            Name = name;
        }

        public string FileName { get; set; }

        public string ContentType { get; set; }

        public string Name { get; set; }

        public Stream Content { get; set; }

        public string Boundary { get; set; }

        public string SerializeHeaders()
        {
            // Each attribute is appended with its own trailing semicolon, and empty ones are left
            // out. A part named "file1" with file "a.pdf" gives
            // form-data;name="file1";filename="a.pdf"; followed by CRLF.
            string builder = $"--{Boundary}\r\nContent-Disposition: form-data;";
            if (!string.IsNullOrEmpty(this.Name))
            {
                builder += $"name=\"{this.Name}\";";
            }
            if (!string.IsNullOrEmpty(this.FileName))
            {
                builder += $"filename=\"{this.FileName}\";";
            }
            builder += "\r\n";
            if (!string.IsNullOrEmpty(this.ContentType))
            {
                builder += $"Content-Type: {this.ContentType}\r\n";
            }
            // This empty line ends the header block, so the part's content must follow directly
            // after the returned text.
            builder += "\r\n";

            return builder;
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    // Content is set to null so nothing is released twice, and disposedValue makes
                    // repeated Dispose calls do nothing.
                    if (this.Content != null)
                    {
                        this.Content.Close();
                        this.Content.Dispose();
                        this.Content = null;
                    }
                }
                this.disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
        }
    }
}
