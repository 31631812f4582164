// Stand-in for the classifier contract (IClassifier, IMatchItem) that the DocClassifier (056)
// implements and the script wrapper (011) calls.
using System.Collections.ObjectModel;

namespace Zendelor.XClassify.Interface
{
    /// <summary>One classification hit: engine, class and confidence.</summary>
    public interface IMatchItem
    {
        string EngineName { get; }
        string ClassName { get; }
        double Confidence { get; }
    }

    /// <summary>A document classifier working on SuperDocs of the capture engine.</summary>
    public interface IClassifier
    {
        void Initialize(object oController);
        void LoadClassifier(string universePath);
        ReadOnlyCollection<string> GetClassList();
        string ClassifySuperDocByFingerprints(object oSuperDoc);
        string ClassifySuperDocByFreetext(object oSuperDoc);
        ReadOnlyCollection<IMatchItem> ClassifySuperDocByFingerprintsEx(object oSuperDoc);
        ReadOnlyCollection<IMatchItem> ClassifySuperDocByFreetextEx(object oSuperDoc);
    }
}
