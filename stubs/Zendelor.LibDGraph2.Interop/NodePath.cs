// Stand-in for the path lookup of the capture engine's LibDGraph2 COM interop assembly.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Zendelor.LibDGraph2.Interop
{
    /// <summary>
    /// Paths: segments split by '/'; a segment is a node type, '*' (any type), '.' or '..',
    /// optionally followed by [n] (n-th child of that type, from 0) and [@NAME="value"] tests, all of which must hold.
    /// A leading '/' starts at the graph's root; its first segment may name the root itself.
    /// </summary>
    internal static class NodePath
    {
        private sealed class Segment
        {
            public string Type;
            public int Nth = -1;
            public readonly List<KeyValuePair<string, string>> Attributes = new List<KeyValuePair<string, string>>();

            public bool Matches(DNodeClass n)
            {
                if (Type != "*" && n.m_Type != Type) return false;
                return Attributes.All(a => n.HasAttribute(a.Key) && n.get_Attribute(a.Key) == a.Value);
            }
        }

        private static List<Segment> Parse(string path)
        {
            var result = new List<Segment>();
            foreach (var raw in Split(path ?? ""))
            {
                if (raw.Length == 0) continue;
                var seg = new Segment();
                int b = raw.IndexOf('[');
                seg.Type = b < 0 ? raw : raw.Substring(0, b);
                while (b >= 0)
                {
                    int e = raw.IndexOf(']', b);
                    if (e < 0) throw new ArgumentException("Invalid path: " + path);
                    var pred = raw.Substring(b + 1, e - b - 1).Trim();
                    if (pred.StartsWith("@"))
                    {
                        int eq = pred.IndexOf('=');
                        seg.Attributes.Add(new KeyValuePair<string, string>(pred.Substring(1, eq - 1).Trim(), pred.Substring(eq + 1).Trim().Trim('"', '\'')));
                    }
                    else seg.Nth = int.Parse(pred, CultureInfo.InvariantCulture);
                    b = raw.IndexOf('[', e);
                }
                result.Add(seg);
            }
            return result;
        }

        // splits on '/' outside of [...] predicates
        private static IEnumerable<string> Split(string path)
        {
            int depth = 0, start = 0;
            for (int i = 0; i < path.Length; i++)
            {
                if (path[i] == '[') depth++;
                else if (path[i] == ']') depth--;
                else if (path[i] == '/' && depth == 0) { yield return path.Substring(start, i - start).Trim(); start = i + 1; }
            }
            yield return path.Substring(start).Trim();
        }

        private static DNodeClass Start(DNodeClass node, string path, List<Segment> segs)
        {
            if (!(path ?? "").TrimStart().StartsWith("/")) return node;
            var root = node;
            while (root.m_Parent != null) root = root.m_Parent;
            return SkipRoot(root, segs);
        }

        /// <summary>The first segment may name the start node itself when no child matches it.</summary>
        private static DNodeClass SkipRoot(DNodeClass root, List<Segment> segs)
        {
            if (segs.Count > 0 && segs[0].Matches(root) && segs[0].Nth <= 0 && !root.m_Children.Exists(c => segs[0].Matches(c)))
                segs.RemoveAt(0);
            return root;
        }

        private static IEnumerable<DNodeClass> Step(DNodeClass n, Segment s)
        {
            if (s.Type == ".") { yield return n; yield break; }
            if (s.Type == "..") { if (n.m_Parent != null) yield return n.m_Parent; yield break; }
            int k = 0;
            foreach (var c in n.m_Children)
            {
                if (!s.Matches(c)) continue;
                if (s.Nth < 0 || k == s.Nth) yield return c;
                k++;
            }
        }

        public static List<DNodeClass> Find(DNodeClass node, string path, bool firstOnly)
        {
            var segs = Parse(path);
            var current = new List<DNodeClass> { Start(node, path, segs) };
            foreach (var s in segs)
            {
                var next = new List<DNodeClass>();
                foreach (var n in current)
                    foreach (var c in Step(n, s)) { next.Add(c); }
                current = next;
                if (current.Count == 0) break;
            }
            if (segs.Count == 0) return new List<DNodeClass>();
            if (firstOnly && current.Count > 1) current.RemoveRange(1, current.Count - 1);
            return current;
        }

        public static DNodeClass Create(DNodeClass node, string path)
        {
            var segs = Parse(path);
            var n = Start(node, path, segs);
            foreach (var s in segs)
            {
                DNodeClass found = null;
                foreach (var c in Step(n, s)) { found = c; break; }
                if (found == null)
                {
                    if (s.Type == "*" || s.Type == "." || s.Type == "..") throw new ArgumentException("Cannot create node for path " + path);
                    int have = 0;
                    foreach (var c in n.m_Children) if (s.Matches(c)) have++;
                    int want = s.Nth < 0 ? 1 : s.Nth + 1;
                    for (; have < want; have++)
                    {
                        found = n.AddChild(s.Type);
                        foreach (var a in s.Attributes) found.set_Attribute(a.Key, a.Value);
                    }
                }
                n = found;
            }
            return n;
        }

        /// <summary>Segments of a graph-level path: graph paths always start at the root.</summary>
        public static string Absolute(string path)
        {
            path = path ?? "";
            return path.TrimStart().StartsWith("/") ? path : "/" + path;
        }
    }
}
