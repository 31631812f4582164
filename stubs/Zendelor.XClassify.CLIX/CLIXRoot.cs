// Stand-in for the CLIX universe (CLIXRoot) of the mixed-mode classification engine (049), whose
// native half is missing: a universe of classes and training documents, persisted through
// IPersistObject, classifying by free text (word vectors) or fingerprints (byte-pair vectors).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using Zendelor.Configuration.Framework;
using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.CLIX.Config.MatchCfg;
using Zendelor.XClassify.CLIX.Config.MatchResult;

namespace Zendelor.XClassify.CLIX
{
    [Serializable]
    internal class UniverseClass { public int Id; public string Name; }

    [Serializable]
    internal class UniverseDoc
    {
        public int DocId; public int ClassId; public string Source;
        public Dictionary<string, int> Words = new Dictionary<string, int>();
        public List<Dictionary<int, int>> PagePrints = new List<Dictionary<int, int>>();
    }

    [Serializable]
    internal class UniverseData
    {
        public List<UniverseClass> Classes = new List<UniverseClass>();
        public List<UniverseDoc> Docs = new List<UniverseDoc>();
        public Dictionary<int, Dictionary<int, string>> XTokens = new Dictionary<int, Dictionary<int, string>>();
        public string MatchCfgXml;
        public int NextDocId;
        public int NextXTokenId;
    }

    public class CLIXRoot : IPersistObject, IDisposable
    {
        /// <summary>Classifier engine ids of MatchCfg/MatchResult.</summary>
        public const int FreetextEngineId = 0;
        public const int FingerprintEngineId = 1;
        private const string UniverseItem = "clix::universe";
        private const string FileExtension = ".clix";

        internal UniverseData _data = new UniverseData();
        private string _universeName;
        private string _baseFolder;
        private string _databasePath;
        private bool _disposed;
        private readonly DocSet _trainSet;
        private readonly XTokenServer _xtokenServer;
        private readonly FingerprintClusterServer _fpClusterServer;

        public delegate void CallbackEventHandler(object sender, ClixCallbackEventArgs eventArgs);
        public delegate void ClixProgressEventHandler(object sender, ClixProgressEventArgs eventArgs);

        public event ClixProgressEventHandler OnProgress;
        public event CallbackEventHandler OnCallback;

        public CLIXRoot()
        {
            _trainSet = new DocSet(this);
            _xtokenServer = new XTokenServer(this);
            _fpClusterServer = new FingerprintClusterServer(this);
        }

        public string UniverseName
        {
            get { return _universeName; }
            set
            {
                if (string.IsNullOrEmpty(value)) throw new ArgumentNullException("universeName");
                _universeName = value;
            }
        }

        public string BaseFolder { get { return _baseFolder; } }
        public DocSet TrainSet { get { checkDisposed("TrainSet"); return _trainSet; } }
        public XTokenServer XTokenServer { get { return _xtokenServer; } }
        public FingerprintClusterServer FingerprintClusterServer { get { return _fpClusterServer; } }
        public string DatabasePath { get { return _databasePath; } }
        public bool DatabaseAvailable { get { return !string.IsNullOrEmpty(_databasePath); } }

        /// <summary>Master data folder for the Database XTokens; it must exist.</summary>
        public void SetDatabasePath(string path)
        {
            checkDisposed("SetDatabasePath");
            if (!Directory.Exists(path)) throw new DirectoryNotFoundException(path);
            _databasePath = path;
        }

        private static string universeFile(string name, string path)
        {
            return Path.Combine(path, name + FileExtension);
        }

        /// <summary>True when creating the universe here would overwrite an existing one.</summary>
        public bool CreateDestroysData(string name, string path)
        {
            return File.Exists(universeFile(name, path));
        }

        /// <summary>Creates an empty universe and its working file in path.</summary>
        public void Create(string name, string path)
        {
            checkDisposed("Create");
            if (CreateDestroysData(name, path)) throw new ClixException("universe exists: " + universeFile(name, path));
            UniverseName = name;
            _baseFolder = path;
            _data = new UniverseData();
            Directory.CreateDirectory(path);
            File.WriteAllBytes(universeFile(name, path), serialize(_data));
        }

        /// <summary>Removes the universe's working file.</summary>
        public void DestroyData(string name, string path)
        {
            string file = universeFile(name, path);
            if (File.Exists(file)) File.Delete(file);
            if (name == _universeName) _data = new UniverseData();
        }

        void IPersistObject.Load(IStorageManager persistenceManager, object objectId)
        {
            checkDisposed("Load");
            byte[] bytes = persistenceManager.GetItemData(objectId, UniverseItem);
            if (bytes == null) throw new ClixException("universe data missing");
            using (MemoryStream ms = new MemoryStream(bytes))
                _data = (UniverseData)new BinaryFormatter().Deserialize(ms);
        }

        void IPersistObject.Save(IStorageManager persistenceManager, object objectId)
        {
            checkDisposed("Save");
            persistenceManager.WriteItem(objectId, UniverseItem, serialize(_data));
            if (_baseFolder != null && _universeName != null && Directory.Exists(_baseFolder))
                File.WriteAllBytes(universeFile(_universeName, _baseFolder), serialize(_data));
        }

        private static byte[] serialize(UniverseData data)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                new BinaryFormatter().Serialize(ms, data);
                return ms.ToArray();
            }
        }

        // ---- classes ----

        public ReadOnlyCollection<int> GetClassIdList()
        {
            checkDisposed("GetClassIdList");
            return _data.Classes.Select(c => c.Id).ToList().AsReadOnly();
        }

        public string GetClassName(int classId)
        {
            checkDisposed("GetClassName");
            UniverseClass c = _data.Classes.FirstOrDefault(x => x.Id == classId);
            if (c == null) throw new ArgumentException("unknown class id " + classId, "classId");
            return c.Name;
        }

        /// <summary>Adds a class, or returns the id of the class of that name.</summary>
        public int AddClass(string className)
        {
            checkDisposed("AddClass");
            UniverseClass c = _data.Classes.FirstOrDefault(x => x.Name == className);
            if (c != null) return c.Id;
            c = new UniverseClass { Id = _data.Classes.Count == 0 ? 0 : _data.Classes.Max(x => x.Id) + 1, Name = className };
            _data.Classes.Add(c);
            return c.Id;
        }

        public string GetEngineName(int engineId)
        {
            switch (engineId)
            {
                case FreetextEngineId: return "Freetext";
                case FingerprintEngineId: return "Fingerprint";
                default: throw new ArgumentException("unknown engine id " + engineId, "engineId");
            }
        }

        /// <summary>At least one class holds training documents.</summary>
        public bool ReadyToMatch
        {
            get { return !_disposed && _data.Docs.Count > 0; }
        }

        /// <summary>The match configuration stored in the universe, or null.</summary>
        public MatchCfg MatchConfig
        {
            get { return string.IsNullOrEmpty(_data.MatchCfgXml) ? null : ConfigFactory.MatchCfgFromXmlString(_data.MatchCfgXml); }
            set { _data.MatchCfgXml = value == null ? null : ConfigFactory.MatchCfgToXmlString(value); }
        }

        /// <summary>A configuration that uses every engine for which training data exists.</summary>
        public MatchCfg GetTrainedCfg()
        {
            checkDisposed("GetTrainedCfg");
            MatchCfg cfg = ConfigFactory.CreateMatchCfg();
            if (_data.Docs.Any(d => d.Words.Count > 0))
                cfg.Add(new Config.MatchCfg.Classifier { Id = FreetextEngineId, Engine = GetEngineName(FreetextEngineId), Use = true });
            if (_data.Docs.Any(d => d.PagePrints.Count > 0))
                cfg.Add(new Config.MatchCfg.Classifier { Id = FingerprintEngineId, Engine = GetEngineName(FingerprintEngineId), Use = true });
            return cfg;
        }

        // ---- matching ----

        public MatchResult MatchByFreetext(byte[][] pageFreetexts, MatchCfg matchCfg, bool withClassifierResults)
        {
            checkDisposed("MatchByFreetext");
            return match(FreetextEngineId, pageFreetexts, matchCfg, withClassifierResults);
        }

        public MatchResult MatchByDocFreetext(byte[] docFreetext, MatchCfg matchCfg, bool withClassifierResults)
        {
            checkDisposed("MatchByDocFreetext");
            return match(FreetextEngineId, new byte[][] { docFreetext }, matchCfg, withClassifierResults);
        }

        public MatchResult MatchByFingerprints(byte[][] pageFingerprints, MatchCfg matchCfg, bool withClassifierResults)
        {
            checkDisposed("MatchByFingerprints");
            return match(FingerprintEngineId, pageFingerprints, matchCfg, withClassifierResults);
        }

        private MatchResult match(int engineId, byte[][] pages, MatchCfg matchCfg, bool withClassifierResults)
        {
            if (pages == null) throw new ArgumentNullException("pages");
            if (!ReadyToMatch) throw new ClixException("universe is not trained");
            MatchResult result = ConfigFactory.CreateMatchResult();
            result.ResultClassId = -1;
            bool use = matchCfg == null || matchCfg.ClassifierCollection.Cast<Config.MatchCfg.Classifier>().Any(c => c.Use && c.Id == engineId);
            if (!use) return result;

            // score of each class: best cosine similarity over its documents
            Dictionary<int, double> scores = new Dictionary<int, double>();
            if (engineId == FreetextEngineId)
            {
                Dictionary<string, int> words = WordVector(pages);
                foreach (UniverseDoc d in _data.Docs)
                    addScore(scores, d.ClassId, Cosine(words, d.Words));
            }
            else
            {
                List<Dictionary<int, int>> prints = pages.Select(p => PrintVector(p)).ToList();
                foreach (UniverseDoc d in _data.Docs)
                {
                    double sum = 0;
                    foreach (Dictionary<int, int> p in prints)
                        sum += d.PagePrints.Count == 0 ? 0 : d.PagePrints.Max(dp => Cosine(p, dp));
                    addScore(scores, d.ClassId, prints.Count == 0 ? 0 : sum / prints.Count);
                }
            }

            Config.MatchResult.Classifier cl = new Config.MatchResult.Classifier();
            cl.Id = engineId;
            cl.Name = GetEngineName(engineId);
            foreach (KeyValuePair<int, double> s in scores.OrderByDescending(x => x.Value))
            {
                if (s.Value <= 0) continue;
                MatchItem mi = new MatchItem();
                mi.EngineId = engineId;
                mi.ClassId = s.Key;
                mi.Conf = s.Value;
                if (result.ResultClassId < 0) result.ResultClassId = s.Key;
                result.MatchItemCollection.Add(mi);
                cl.MatchItemCollection.Add(mi);
            }
            cl.ResultClassId = result.ResultClassId;
            cl.Matches = cl.MatchItemCollection.Count;
            if (withClassifierResults) result.ClassifierCollection.Add(cl);
            return result;
        }

        private static void addScore(Dictionary<int, double> scores, int classId, double value)
        {
            double old;
            if (!scores.TryGetValue(classId, out old) || value > old) scores[classId] = value;
        }

        internal static Dictionary<string, int> WordVector(IEnumerable<byte[]> pages)
        {
            Dictionary<string, int> v = new Dictionary<string, int>();
            foreach (byte[] page in pages)
            {
                if (page == null) continue;
                foreach (string w in Encoding.UTF8.GetString(page).ToLowerInvariant()
                         .Split((char[])null, StringSplitOptions.RemoveEmptyEntries))
                {
                    string t = w.Trim('.', ',', ';', ':', '!', '?', '"', '\'', '(', ')');
                    if (t.Length == 0) continue;
                    int n; v.TryGetValue(t, out n); v[t] = n + 1;
                }
            }
            return v;
        }

        internal static Dictionary<int, int> PrintVector(byte[] page)
        {
            Dictionary<int, int> v = new Dictionary<int, int>();
            if (page == null) return v;
            for (int i = 0; i + 1 < page.Length; i++)
            {
                int k = (page[i] << 8) | page[i + 1];
                int n; v.TryGetValue(k, out n); v[k] = n + 1;
            }
            return v;
        }

        internal static double Cosine<T>(Dictionary<T, int> a, Dictionary<T, int> b)
        {
            if (a.Count == 0 || b.Count == 0) return 0;
            double dot = 0;
            foreach (KeyValuePair<T, int> x in a)
            {
                int y;
                if (b.TryGetValue(x.Key, out y)) dot += (double)x.Value * y;
            }
            double na = Math.Sqrt(a.Values.Sum(x => (double)x * x));
            double nb = Math.Sqrt(b.Values.Sum(x => (double)x * x));
            return dot / (na * nb);
        }

        // ---- events ----

        internal bool RaiseProgress(ClixProgressEventArgs e)
        {
            ClixProgressEventHandler h = OnProgress;
            if (h != null) h(this, e);
            return e.Cancel;
        }

        internal void RaiseCallback(ClixCallbackEventArgs e)
        {
            CallbackEventHandler h = OnCallback;
            if (h != null) h(this, e);
        }

        internal void checkDisposed(string methodName)
        {
            if (_disposed) throw new ObjectDisposedException("CLIXRoot", methodName);
        }

        public void Dispose()
        {
            _disposed = true;
            GC.SuppressFinalize(this);
        }
    }
}
