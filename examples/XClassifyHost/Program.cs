using System;
using System.IO;
using Zendelor.Configuration.Framework;
using Zendelor.Configuration.XClassify;

/// <summary>
/// Does the capture engine's part for the COM classes: stores a universe trained from a folder tree
/// (one sub-folder per class) through CManager/XFS, creates the DocClassifier by its ProgId, loads
/// the universe and classifies a document free text.
/// Usage: XClassifyHost.exe &lt;trainingFolder&gt; &lt;universeFolder&gt; &lt;document.txt&gt;
/// </summary>
static class Program
{
    static int Main(string[] args)
    {
        if (args.Length != 3)
        {
            Console.Error.WriteLine("usage: XClassifyHost <trainingFolder> <universeFolder> <document.txt>");
            return 2;
        }
        if (Directory.Exists(args[1]))
        {
            Console.Error.WriteLine("the universe folder already exists, give a new one: " + args[1]);
            return 1;
        }
        IStorageManager sm = new CManager();
        sm.OpenStorage("XFS");
        sm.SetRepositoryRoot(args[1]);
        using (DDRoot dd = new DDRoot(Path.GetFileName(Path.GetFullPath(args[1])), args[1], sm))
        {
            dd.CLIX.TrainSet.InsertTree(args[0]);
            dd.Save();
        }
        dynamic classifier = Microsoft.VisualBasic.Interaction.CreateObject("Zendelor.XClassify.DocClassifier", string.Empty);
        classifier.LoadClassifier(args[1]);
        object[] items = classifier.ClassifyDocumentByDocFreetextEx(File.ReadAllBytes(args[2]));
        Console.WriteLine("class: " + classifier.ClassifyDocumentByDocFreetext(File.ReadAllBytes(args[2])));
        if (items != null)
            foreach (dynamic m in items) Console.WriteLine("  {0} {1} {2:0.000}", m.EngineName, m.ClassName, m.Confidence);
        classifier.Dispose();
        return 0;
    }
}
