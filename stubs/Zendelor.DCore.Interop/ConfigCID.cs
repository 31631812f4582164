// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): the CID (project configuration) of the
// current client, kept as the DGraph XML file Config/CID/<client id>.xml below the profile's root; the FS edition keeps its one
// project configuration in Config/Jalnevo.xml, the file the FS controller's profile names as CIDFile.
using System;
using System.IO;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.DCore.Interop
{
    public partial class _Config
    {
        private Zendelor.DCID.Interop.CID cid;
        private string cidFile;
        private DateTime cidStamp;

        private string CidFile
        {
            get
            {
                if (owner.profile.ConnectorType == "FS") return Path.Combine(owner.profile.ConfigDirectory, "Jalnevo.xml");
                return Path.Combine(Store.Dir(Path.Combine(owner.profile.ConfigDirectory, "CID")), clientId + ".xml");
            }
        }

        /// <summary>The current client's CID: the stored one (read again when its file changed), else an empty one; setting it stores it.</summary>
        public Zendelor.DCID.Interop.CID CID
        {
            get
            {
                string f = CidFile;
                DateTime stamp = File.Exists(f) ? File.GetLastWriteTimeUtc(f) : DateTime.MinValue;
                if (cid != null && f == cidFile && stamp == cidStamp) return cid;
                var c = new Zendelor.DCID.Interop.CIDClass();
                if (File.Exists(f))
                {
                    DGraph g = new DGraphClass();
                    g.LoadFromXMLFile(f);
                    c.LoadFromGraph(g);
                }
                cid = c; cidFile = f; cidStamp = stamp;
                return c;
            }
            set
            {
                string f = CidFile;
                if (value == null) { if (File.Exists(f)) File.Delete(f); cid = null; return; }
                Store.WriteAtomic(f, System.Text.Encoding.UTF8.GetString(value.SaveToGraph().SaveToXMLBuffer()));
                File.SetLastWriteTimeUtc(f, DateTime.UtcNow); // a change of the file in place, which watchers of it see (the replacing rename is none)
                cid = value; cidFile = f; cidStamp = File.GetLastWriteTimeUtc(f);
            }
        }
    }
}
