// Stands in for the product's missing core IPSxCore: the file helpers an input uses around page files that a converter
// writes (reserve a file name, wait until the file is written).
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace IPSxCore
{
    public static partial class FileIO
    {
        /// <summary>Creates the file empty (an existing one is emptied unless DontReplace is given), tried up to retries times; false if it cannot be written.</summary>
        public static bool TryWrite(string path, CopyFlags flags, int retries)
        {
            for (int i = 0; ; i++)
            {
                try
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
                    using (new FileStream(path, (flags & CopyFlags.DontReplace) != 0 ? FileMode.OpenOrCreate : FileMode.Create, FileAccess.Write)) { }
                    return true;
                }
                catch (IOException) { if (i >= retries) return false; }
                catch (System.UnauthorizedAccessException) { if (i >= retries) return false; }
                Thread.Sleep(100);
            }
        }

        /// <summary>Waits up to timeout milliseconds until the file exists with content and nobody writes it any more.</summary>
        public static bool Wait(string path, int timeout)
        {
            var watch = Stopwatch.StartNew();
            while (true)
            {
                try
                {
                    if (File.Exists(path) && new FileInfo(path).Length > 0)
                        using (new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.None)) return true;
                }
                catch (IOException) { }
                if (watch.ElapsedMilliseconds >= timeout) return false;
                Thread.Sleep(50);
            }
        }
    }
}
