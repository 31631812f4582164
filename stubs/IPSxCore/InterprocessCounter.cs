// Stands in for the product's missing core IPSxCore: the count of background activities (batch transfers) that runs across
// processes, kept in a counter file below the temp folder so that the service and the other programs see the same count.
using System;
using System.IO;
using System.Threading;

namespace IPSxCore
{
    public abstract partial class IInterprocessCounter
    {
        public abstract void Init(string name);
        public abstract void SetOn();
        public abstract void SetOff();
    }

    public partial class InterprocessCounter
    {
        private string _file;

        /// <summary>The counter's file, &lt;temp&gt;/&lt;name&gt;.counter; Global\ and other characters a file name can't hold become '_'.</summary>
        public override void Init(string name)
        {
            foreach (char c in Path.GetInvalidFileNameChars()) name = name.Replace(c, '_');
            _file = Path.Combine(SystemVariables.TempDir, name.Replace('\\', '_') + ".counter");
        }

        public override void SetOn() { Add(1); }

        public override void SetOff() { Add(-1); }

        private int Add(int delta)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(_file));
            for (int attempt = 0; ; attempt++)
            {
                try
                {
                    using (var fs = new FileStream(_file, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None))
                    {
                        var reader = new StreamReader(fs);
                        int count;
                        int.TryParse(reader.ReadToEnd().Trim(), out count);
                        count = Math.Max(0, count + delta);
                        fs.SetLength(0);
                        var writer = new StreamWriter(fs);
                        writer.Write(count);
                        writer.Flush();
                        return count;
                    }
                }
                catch (IOException) when (attempt < 100)
                {
                    Thread.Sleep(20);
                }
            }
        }
    }

    public static partial class SystemVariables
    {
        /// <summary>The name of the background activity counter shared by the programs.</summary>
        public static string ActivitySemaphore { get; set; } = @"Global\IPSxActivity";
    }
}
