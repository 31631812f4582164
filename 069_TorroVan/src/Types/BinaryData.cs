/*
 * Holds binary content backed either by a file path or by a stream, along with a managed flag that
 * records whether this object owns that backing. If it owns the backing, Clear deletes the file or
 * closes the stream, and SetFromFile and SetFromStream call Clear first. GetWritingStream falls
 * back to a new temporary file. CopyToUnmanagedFile ends with the content in a caller-owned file.
 * When both a path and a stream are set, the path wins for reading and sizing.
 */
using System.IO;

namespace TorroVan.Types
{
    public class BinaryData
    {
        /// <summary>
        /// Starts empty and managed, so a later GetWritingStream allocates a temporary file that
        /// this object owns.
        /// </summary>
        public BinaryData() 
        {
            this.backingFilePath = null;
            this.backingStream = null;
            this.managed = true;
        }

        public bool IsEmpty() {
            return (this.backingFilePath == null && this.backingStream==null);
        }

        public void Clear() {
            if(this.backingFilePath!=null && this.managed) {
                File.Delete(this.backingFilePath);
            }
            if(this.backingStream!=null && this.managed) {
                this.backingStream.Close();
            }
            this.backingFilePath = null;
            this.backingStream = null;
            this.managed = true;
        }

        /// <summary>
        /// Only file-backed data has a size here; stream-backed or empty data reports 0.
        /// </summary>
        public long GetSize() {
            if(this.backingFilePath==null) return 0;
            FileInfo info = new FileInfo(this.backingFilePath);
            return info.Length;
        }

        public Stream GetReadingStream() {
            if(this.backingFilePath!=null) {
                return File.Open(this.backingFilePath,FileMode.Open,FileAccess.Read,FileShare.ReadWrite);
            } else if (this.backingStream != null) {
                // Hands back the backing stream itself, not a new one, so reading it moves that
                // stream's position for later readers.
                return this.backingStream;
            }
            return null;
        }

        public Stream GetWritingStream() {
            if(this.backingFilePath==null) {
                // The temporary file is owned, so Clear deletes it.
                this.backingFilePath = Path.GetTempFileName();
                this.managed = true;
            }
            // FileMode.Create truncates an existing file, so each call overwrites earlier content.
            return File.Open(this.backingFilePath,FileMode.Create,FileAccess.Write,FileShare.ReadWrite);
        }

        public void SetFromFile(string path,bool managed) {
            this.Clear();
            this.backingFilePath = path;
            this.managed = managed;
        }

        public void SetFromStream(Stream stream,bool managed) {
            this.Clear();
            this.backingStream = stream;
            this.managed = managed;
        }

        /// <summary>
        /// Has three cases: a managed file is moved and the object then points at the unmanaged
        /// destination; an unmanaged file is copied and the object keeps its old path; a stream is
        /// copied to the destination in 1024-byte chunks, closed if owned, and replaced by the
        /// unmanaged destination path.
        /// </summary>
        public void CopyToUnmanagedFile(string path) 
        {

            if(this.backingFilePath!=null && this.managed) {
                File.Move(this.backingFilePath,path);
                this.backingFilePath = path;
                this.managed = false;
                return;
            }
            if(this.backingFilePath!=null && !this.managed) {
                // File.Copy without overwrite throws if the destination already exists.
                File.Copy(this.backingFilePath,path);
                return;
            }
            if(this.backingStream!=null) {
                 FileStream fs = new FileStream(path,FileMode.Create);
                byte[] buf = new byte[1024];
                while(true) {
                    int len = this.backingStream.Read(buf,0,buf.Length);
                    if(len<=0) break;
                    fs.Write(buf,0,len);
                }
                fs.Close();
                if(this.managed) {
                    this.backingStream.Close();
                }
                this.backingStream = null;
                this.backingFilePath = path;
                this.managed = false;
            }

        }

        private Stream backingStream;
        private string backingFilePath;
        private bool managed;

        /// <summary>Name of the file the data came from or is sent as (REST uploads and downloads).</summary>
        public string OriginalFileName { get; set; }

    }
}
