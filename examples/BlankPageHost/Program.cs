// Does the capture engine's part for the blank-page COM plug-in: creates it by ProgId,
// hands it the configuration and each page as bytes, prints the verdict.
// Usage: BlankPageHost.exe <mask image> <page image>...   (one blank-page definition with default settings)
using System;
using System.IO;
using Microsoft.VisualBasic;
using Zendelor.BlankPageDetection;

class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine("usage: BlankPageHost <mask image> <page image>...");
            return 2;
        }
        var detection = (IBlankPageDetection)Interaction.CreateObject("Zendelor.BlankPageDetection");
        var config = new BlankPagesPar();
        config.blankPageParList.Add(new BlankPagePar { id = 1, name = config.NewDefaultName(), maskTiffG4 = File.ReadAllBytes(args[0]) });
        var stream = new MemoryStream();
        config.Serialize(stream);
        detection.SetConfiguration(stream.ToArray());
        if (detection.NoBlankPagesDefined())
        {
            Console.WriteLine("no blank pages defined");
            return 0;
        }
        for (int i = 1; i < args.Length; i++)
        {
            detection.SetImage(File.ReadAllBytes(args[i]));
            Console.WriteLine(args[i] + ": " + (detection.IsBlankPage() ? "blank" : "not blank"));
        }
        return 0;
    }
}
