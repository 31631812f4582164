// Stands in for ZipStorer (single-file zip library): the members the IPSx parts call, on System.IO.Compression.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;

namespace IPSxCore
{
    public class ZipStorer : IDisposable
    {
        public enum Compression : ushort { Store = 0, Deflate = 8 }

        public struct ZipFileEntry
        {
            public string FilenameInZip;
            public long FileSize;
            public DateTime ModifyTime;
            public string Comment;
            public override string ToString() { return FilenameInZip; }
        }

        private ZipArchive _archive;
        private Stream _stream;

        /// <summary>
        /// The comment argument is ignored here, while ZipStorer writes it into the archive as its
        /// comment.
        /// </summary>
        public static ZipStorer Create(string filename, string comment = "")
        {
            var fs = new FileStream(filename, FileMode.Create, FileAccess.ReadWrite);
            return new ZipStorer { _stream = fs, _archive = new ZipArchive(fs, ZipArchiveMode.Create) };
        }

        public static ZipStorer Open(string filename, FileAccess access)
        {
            var fs = new FileStream(filename, FileMode.Open, access == FileAccess.Read ? FileAccess.Read : FileAccess.ReadWrite);
            return new ZipStorer { _stream = fs, _archive = new ZipArchive(fs, access == FileAccess.Read ? ZipArchiveMode.Read : ZipArchiveMode.Update) };
        }

        /// <summary>
        /// The comment is dropped here, whereas ZipStorer stores it with the entry in the central
        /// directory.
        /// </summary>
        public void AddFile(Compression method, string pathname, string filenameInZip, string comment)
        {
            var entry = _archive.CreateEntry(filenameInZip.Replace('\\', '/'), method == Compression.Store ? CompressionLevel.NoCompression : CompressionLevel.Optimal);
            entry.LastWriteTime = File.GetLastWriteTime(pathname);
            using (var src = File.OpenRead(pathname))
            using (var dst = entry.Open()) src.CopyTo(dst);
        }

        /// <summary>
        /// Comment stays null in these entries, unlike ZipStorer, which reads each entry's comment
        /// from the central directory.
        /// </summary>
        public List<ZipFileEntry> ReadCentralDir()
        {
            var list = new List<ZipFileEntry>();
            foreach (var e in _archive.Entries)
                list.Add(new ZipFileEntry { FilenameInZip = e.FullName, FileSize = e.Length, ModifyTime = e.LastWriteTime.DateTime });
            return list;
        }

        public bool ExtractFile(ZipFileEntry entry, string filename)
        {
            var e = _archive.GetEntry(entry.FilenameInZip);
            if (e == null) return false;
            if (entry.FilenameInZip.EndsWith("/")) { Directory.CreateDirectory(filename); return true; }
            Directory.CreateDirectory(Path.GetDirectoryName(filename));
            using (var src = e.Open())
            using (var dst = File.Create(filename)) src.CopyTo(dst);
            File.SetLastWriteTime(filename, entry.ModifyTime);
            return true;
        }

        public void Close()
        {
            if (_archive != null) { _archive.Dispose(); _archive = null; }
            if (_stream != null) { _stream.Dispose(); _stream = null; }
        }

        public void Dispose() { Close(); }
    }
}
