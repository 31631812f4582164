using System;
using System.IO;
using System.Xml.Linq;

/// <summary>An empty WOM server below a folder of the test: the configuration user tables with one config space "Main".</summary>
internal static class WomServer
{
    /// <summary>Points the WOM client at <paramref name="root"/>; with <paramref name="client"/> the server has several clients, that one among them (id 1).</summary>
    public static void Prepare(string root, string client = null)
    {
        Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", root);
        string tables = Path.Combine(root, "Config", "UserTables");
        Directory.CreateDirectory(tables);
        Table(tables, "XConfigCatalog", "Main");
        Table(tables, "XConfigRoot");
        Table(tables, "XConfigData");
        Table(tables, "Clients", client);
        if (client != null)
        {
            Directory.CreateDirectory(Path.Combine(root, "WOM"));
            new XElement("Server", new XElement("Param", new XAttribute("Name", "Features"), new XAttribute("Type", "int"), 4))
                .Save(Path.Combine(root, "WOM", "Server.xml"));
        }
    }

    static void Table(string dir, string name, string rowName = null)
    {
        XElement t = new XElement("Table");
        if (rowName != null)
            t.Add(new XElement("Row", new XAttribute("Id", 1), new XElement("Cell", new XAttribute("Name", "Name"), new XAttribute("Type", "string"), rowName)));
        t.Save(Path.Combine(dir, name + ".xml"));
    }
}
