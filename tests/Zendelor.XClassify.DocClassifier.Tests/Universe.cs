/*
 * Test helpers that build a trained universe and a connected DCore controller. Create writes one
 * training text per class under root/train/<class>, inserts that tree into a DDRoot at
 * root/Classification through an XFS storage manager, and saves it. Connect writes a Config.xml
 * that enables only cfConfigurationAccess, registers a uniquely named connector profile under
 * HKEY_LOCAL_MACHINE, then attaches and connects a controller to it. Writing under
 * HKEY_LOCAL_MACHINE usually needs elevated rights.
 */
using System;
using System.IO;
using Microsoft.Win32;
using Zendelor.Configuration.Framework;
using Zendelor.Configuration.XClassify;
using Zendelor.DCore.Interop;

/// <summary>A trained universe folder and an unlicensed DCore controller, made by the tests.</summary>
internal static class Universe
{
    /// <summary>Two classes, Invoice and Letter, trained from one text each; returns the universe path.</summary>
    public static string Create(string root, Action<DDRoot> more = null)
    {
        // Each pair is a folder name and its single training text; the tests expect the class
        // names Invoice and Letter from these folders.
        foreach (string[] d in new[] { new[] { "Invoice", "invoice number total amount due payable" }, new[] { "Letter", "dear sir kind regards yours sincerely" } })
        {
            Directory.CreateDirectory(Path.Combine(root, "train", d[0]));
            File.WriteAllText(Path.Combine(root, "train", d[0], "1.txt"), d[1]);
        }
        string uni = Path.Combine(root, "Classification");
        IStorageManager sm = new CManager();
        sm.OpenStorage("XFS");
        sm.SetRepositoryRoot(uni);
        using (DDRoot dd = new DDRoot("U", uni, sm))
        {
            dd.CLIX.TrainSet.InsertTree(Path.Combine(root, "train"));
            // The callback runs after training data is inserted and before Save, so whatever it
            // adds is persisted with the universe.
            if (more != null) more(dd);
            dd.Save();
        }
        return uni;
    }

    public static Controller Connect(string root)
    {
        Directory.CreateDirectory(Path.Combine(root, "Config"));
        File.WriteAllText(Path.Combine(root, "Config", "Config.xml"),
            "<Config><Features><Feature Name=\"cfConfigurationAccess\"/></Features></Config>");
        // Each call gets a new profile name, so tests sharing the registry never reuse a key.
        string name = "X" + Guid.NewGuid().ToString("N");
        using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Classify\" + name))
        {
            k.SetValue("Connector", "ConnectorFS.Connector");
            using (RegistryKey cp = k.CreateSubKey("ConnectorProfile")) cp.SetValue("Root", root);
        }
        Controller c = new ControllerClass();
        // This is the same registry path written above, given with the hive name and a leading
        // backslash.
        c.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Classify\" + name);
        c.Connect(1);
        return c;
    }
}
