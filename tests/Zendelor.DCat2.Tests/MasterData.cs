using System.IO;
using System.Text;
using Zendelor.ComCat2.Interop;

namespace Zendelor.DCat2.Tests
{
    /// <summary>Compiles a small vendor CSV into &lt;share&gt;/Default/x4d_db with the ComCat2 compiler, as the DB manager does.</summary>
    internal static class MasterData
    {
        internal static string Make(out string share)
        {
            share = Path.Combine(Path.GetTempPath(), "cat_" + Path.GetRandomFileName());
            string src = Path.Combine(share, "src");
            Directory.CreateDirectory(src);
            File.WriteAllText(Path.Combine(src, "Vendors.csv"), "ID;NAME;CITY\n1;Müller GmbH;Berlin\n2;Meier AG;Hamburg\n3;Schmidt KG;Berlin\n", Encoding.UTF8);
            var glb = new GlbClass();
            Config cfg = glb.CreateConfig();
            cfg.CreateChildStr("SrcPath", src);
            string db = Path.Combine(share, "Default", "x4d_db");
            cfg.CreateChildStr("DbPath", db);
            Config tab = cfg.CreateChild("Tab");
            tab.CreateChildStr("Name", "Vendors");
            foreach (string c in new[] { "ID", "NAME", "CITY" }) tab.CreateChildStr("Col", c);
            glb.CreateDatabase().Compile(cfg);
            return db;
        }
    }
}
