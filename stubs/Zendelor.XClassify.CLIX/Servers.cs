// Stand-in for the XToken registry, the fingerprint cluster server and the RecoEngine statics of
// the mixed-mode CLIX engine (049).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using Zendelor.XClassify.CLIX.XTokenConfig;

namespace Zendelor.XClassify.CLIX
{
    public class XTokenServer : IDisposable
    {
        /// <summary>Embedded XToken engines by type id: PageGeom, Layout, Word, Regexp, Database, Barcode.</summary>
        private static readonly int[] EmbeddedEngineIds = { 0, 1, 2, 3, 5, 6 };
        private readonly CLIXRoot _root;

        internal XTokenServer(CLIXRoot root)
        {
            _root = root;
        }

        public ReadOnlyCollection<int> GetEngineIdList()
        {
            return new List<int>(EmbeddedEngineIds).AsReadOnly();
        }

        internal void checkEngineTypeId(int xtokenTypeId)
        {
            if (!EmbeddedEngineIds.Contains(xtokenTypeId)) throw new ArgumentException("xtokenTypeId");
        }

        /// <summary>Adds an XToken of an engine from its XML configuration; returns its id.</summary>
        public int CreateXToken(int xtokenTypeId, string configurationXml)
        {
            checkEngineTypeId(xtokenTypeId);
            if (XTokenConfigFactory.XTokenConfigurationFromXmlString(xtokenTypeId, false, configurationXml) == null)
                throw new ArgumentException("configurationXml");
            Dictionary<int, string> tokens;
            if (!_root._data.XTokens.TryGetValue(xtokenTypeId, out tokens))
                _root._data.XTokens[xtokenTypeId] = tokens = new Dictionary<int, string>();
            int id = _root._data.NextXTokenId++;
            tokens[id] = configurationXml;
            return id;
        }

        public ReadOnlyCollection<int> GetXTokenIdList(int xtokenTypeId)
        {
            checkEngineTypeId(xtokenTypeId);
            Dictionary<int, string> tokens;
            if (!_root._data.XTokens.TryGetValue(xtokenTypeId, out tokens)) return new List<int>().AsReadOnly();
            return tokens.Keys.OrderBy(k => k).ToList().AsReadOnly();
        }

        public void Dispose()
        {
        }
    }

    public class FingerprintClusterServer : IDisposable
    {
        /// <summary>Pages of at least this similarity join a cluster.</summary>
        public const double ClusterSimilarity = 0.8;
        private readonly CLIXRoot _root;

        internal FingerprintClusterServer(CLIXRoot root)
        {
            _root = root;
        }

        /// <summary>
        /// Clusters of the training pages: each page joins the first cluster whose representative
        /// (its first page) is similar enough, else it starts a new cluster. Ids count from 0.
        /// </summary>
        private List<List<FingerprintId>> clusters()
        {
            List<List<FingerprintId>> result = new List<List<FingerprintId>>();
            List<Dictionary<int, int>> reps = new List<Dictionary<int, int>>();
            foreach (UniverseDoc d in _root._data.Docs)
                for (int p = 0; p < d.PagePrints.Count; p++)
                {
                    int c = reps.FindIndex(r => CLIXRoot.Cosine(r, d.PagePrints[p]) >= ClusterSimilarity);
                    if (c < 0) { reps.Add(d.PagePrints[p]); result.Add(new List<FingerprintId>()); c = result.Count - 1; }
                    result[c].Add(new FingerprintId(d.DocId, p));
                }
            return result;
        }

        public int ClusterCount { get { return clusters().Count; } }

        public ReadOnlyCollection<FingerprintId> GetClusterFingerprints(int clusterId)
        {
            return GetClusterFingerprints(clusterId, ClusterMemberFlags.NonClusterRepresentative | ClusterMemberFlags.ClusterRepresentative);
        }

        public ReadOnlyCollection<FingerprintId> GetClusterFingerprints(int clusterId, ClusterMemberFlags flags)
        {
            _root.checkDisposed("GetClusterFingerprints");
            List<List<FingerprintId>> all = clusters();
            if (clusterId < 0 || clusterId >= all.Count) throw new ArgumentOutOfRangeException("clusterId");
            List<FingerprintId> members = all[clusterId];
            List<FingerprintId> result = new List<FingerprintId>();
            for (int i = 0; i < members.Count; i++)
                if ((i == 0 && (flags & ClusterMemberFlags.ClusterRepresentative) != 0)
                    || (i > 0 && (flags & ClusterMemberFlags.NonClusterRepresentative) != 0))
                    result.Add(members[i]);
            return result.AsReadOnly();
        }

        public void Dispose()
        {
        }
    }

    public class RecoEngine : IDisposable
    {
        /// <summary>An id of a recognition configuration: the hex SHA-1 of its bytes.</summary>
        public static string CalculateRecoConfigId(byte[] recoCfg)
        {
            if (recoCfg == null || recoCfg.Length == 0) throw new ArgumentNullException("recoCfg");
            using (SHA1 sha = SHA1.Create())
                return BitConverter.ToString(sha.ComputeHash(recoCfg)).Replace("-", "");
        }

        /// <summary>Writes page free texts as one document free text, pages split by form feed.</summary>
        public static void Pft2DftFile(byte[][] pageFreetexts, string outFile)
        {
            using (FileStream fs = new FileStream(outFile, FileMode.CreateNew))
                for (int i = 0; i < pageFreetexts.Length; i++)
                {
                    if (i > 0) fs.WriteByte((byte)'\f');
                    if (pageFreetexts[i] != null) fs.Write(pageFreetexts[i], 0, pageFreetexts[i].Length);
                }
        }

        public void Dispose()
        {
        }
    }
}
