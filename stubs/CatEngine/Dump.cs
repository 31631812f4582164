// Stand-in for the native CAT engine's master-data dump: a directory holding <TABLE>.xml per table
// (<Database><Table Name><Row><Col Name>value</Col>...) and a "version" file with the dump's version counter,
// as the ComCat2 compiler writes it. Each column's distinct values are its keys, in sorted order.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace cat
{
	public sealed class Table
	{
		public string Name;
		public string[] Columns;
		public List<string[]> Rows = new List<string[]>();
		public DateTime FileTime;
		/// <summary>Per column: the sorted distinct values, and per row the index of its value there.</summary>
		public string[][] Keys;
		public int[][] RowKeys;

		public void Index()
		{
			Keys = new string[Columns.Length][];
			RowKeys = new int[Columns.Length][];
			for (int c = 0; c < Columns.Length; c++)
			{
				string[] keys = Rows.Select(r => r[c]).Distinct(StringComparer.Ordinal).OrderBy(s => s, StringComparer.Ordinal).ToArray();
				var pos = new Dictionary<string, int>(StringComparer.Ordinal);
				for (int i = 0; i < keys.Length; i++) pos[keys[i]] = i;
				Keys[c] = keys;
				RowKeys[c] = Rows.Select(r => pos[r[c]]).ToArray();
			}
		}
	}

	public sealed class Dump
	{
		public const string VersionFile = "version";
		public string Dir;
		public long Version;
		public DateTime CompileTime;
		public List<Table> Tables = new List<Table>();
		public long CacheSize = -1;

		public static Dump Load(string dir)
		{
			if (!Directory.Exists(dir)) throw new DirectoryNotFoundException("no database at " + dir);
			var d = new Dump { Dir = dir };
			string vf = Path.Combine(dir, VersionFile);
			d.Version = File.Exists(vf) ? long.Parse(File.ReadAllText(vf).Trim(), CultureInfo.InvariantCulture) : 0;
			d.CompileTime = File.Exists(vf) ? File.GetLastWriteTime(vf) : Directory.GetLastWriteTime(dir);
			foreach (string f in Directory.GetFiles(dir, "*.xml").OrderBy(f => f, StringComparer.OrdinalIgnoreCase))
			{
				XElement t = XElement.Load(f).Element("Table");
				if (t == null) continue;
				var rows = t.Elements("Row").ToList();
				var tab = new Table
				{
					Name = (string)t.Attribute("Name") ?? Path.GetFileNameWithoutExtension(f),
					Columns = rows.Count == 0 ? new string[0] : rows[0].Elements("Col").Select(c => (string)c.Attribute("Name")).ToArray(),
					FileTime = File.GetLastWriteTime(f)
				};
				foreach (XElement r in rows)
				{
					var vals = new string[tab.Columns.Length];
					foreach (XElement c in r.Elements("Col"))
					{
						int i = Array.IndexOf(tab.Columns, (string)c.Attribute("Name"));
						if (i >= 0) vals[i] = c.Value;
					}
					for (int i = 0; i < vals.Length; i++) if (vals[i] == null) vals[i] = "";
					tab.Rows.Add(vals);
				}
				tab.Index();
				d.Tables.Add(tab);
			}
			return d;
		}

		public Table Tab(int i)
		{
			if (i < 0 || i >= Tables.Count) throw new ArgumentOutOfRangeException("table index " + i);
			return Tables[i];
		}

		/// <summary>Writes one table into the dump directory.</summary>
		public static void WriteTable(string dir, string name, string[] cols, IEnumerable<string[]> rows)
		{
			Directory.CreateDirectory(dir);
			var table = new XElement("Table", new XAttribute("Name", name),
				rows.Select(r => new XElement("Row", cols.Select((c, i) => new XElement("Col", new XAttribute("Name", c), r[i])))));
			new XElement("Database", table).Save(Path.Combine(dir, name + ".xml"));
		}

		public static long ReadVersion(string dir)
		{
			string vf = Path.Combine(dir, VersionFile);
			return File.Exists(vf) ? long.Parse(File.ReadAllText(vf).Trim(), CultureInfo.InvariantCulture) : 0;
		}

		public static void WriteVersion(string dir, long v)
		{
			File.WriteAllText(Path.Combine(dir, VersionFile), v.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Copies the dump at src into dst when dst lacks it or is at least minVerCnt versions behind; with rMinTimeDiff
		/// below 0 a copy of the same version is refreshed too. The copy goes to a temporary directory first.
		/// </summary>
		public static void Mirror(string src, string dst, int minVerCnt, double rMinTimeDiff)
		{
			if (!Directory.Exists(src)) throw new DirectoryNotFoundException("no database at " + src);
			long vs = ReadVersion(src);
			bool have = Directory.Exists(dst) && File.Exists(Path.Combine(dst, VersionFile));
			if (have && vs - ReadVersion(dst) < Math.Max(1, minVerCnt) && rMinTimeDiff >= 0) return;
			string tmp = dst.TrimEnd('/', '\\') + ".tmp";
			if (Directory.Exists(tmp)) Directory.Delete(tmp, true);
			Directory.CreateDirectory(tmp);
			foreach (string f in Directory.GetFiles(src)) File.Copy(f, Path.Combine(tmp, Path.GetFileName(f)));
			if (Directory.Exists(dst)) Directory.Delete(dst, true);
			Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(dst)));
			Directory.Move(tmp, dst);
		}

		/// <summary>Removes what an interrupted mirror left beside dir (its temporary copy); bRemove drops the dump itself too.</summary>
		public static void Clean(string dir, bool bRemove)
		{
			string tmp = dir.TrimEnd('/', '\\') + ".tmp";
			if (Directory.Exists(tmp)) Directory.Delete(tmp, true);
			if (bRemove && Directory.Exists(dir)) Directory.Delete(dir, true);
		}
	}

	/// <summary>One CSV source of a compile: file, table name, separator, and its columns (header in the file, name in the dump).</summary>
	public sealed class Source
	{
		public string File, Name;
		public char Separator;
		public List<KeyValuePair<string, string>> Columns = new List<KeyValuePair<string, string>>();

		public static Source FromFile(string csv)
		{
			string head = System.IO.File.ReadLines(csv, Encoding.UTF8).FirstOrDefault() ?? "";
			char sep = head.IndexOf(';') >= 0 ? ';' : head.IndexOf('\t') >= 0 ? '\t' : ',';
			var s = new Source { File = csv, Name = Path.GetFileNameWithoutExtension(csv), Separator = sep };
			foreach (string h in head.Split(sep).Select(h => h.Trim()).Where(h => h.Length > 0))
				s.Columns.Add(new KeyValuePair<string, string>(h, h));
			return s;
		}

		/// <summary>Compiles the source into the dump directory; rows whose field count differs from the header are skipped.</summary>
		public void Compile(string dumpDir, bool updateOnly)
		{
			string dst = Path.Combine(dumpDir, Name + ".xml");
			if (updateOnly && System.IO.File.Exists(dst) && System.IO.File.GetLastWriteTimeUtc(dst) >= System.IO.File.GetLastWriteTimeUtc(File)) return;
			string[] lines = System.IO.File.ReadAllLines(File, Encoding.UTF8);
			if (lines.Length == 0) throw new InvalidDataException("empty source " + File);
			string[] head = lines[0].Split(Separator).Select(h => h.Trim()).ToArray();
			var cols = Columns.Count > 0 ? Columns : head.Select(h => new KeyValuePair<string, string>(h, h)).ToList();
			int[] idx = cols.Select(c => Array.FindIndex(head, h => string.Equals(h, c.Key, StringComparison.OrdinalIgnoreCase))).ToArray();
			for (int i = 0; i < idx.Length; i++)
				if (idx[i] < 0) throw new InvalidDataException("column " + cols[i].Key + " missing in " + File);
			var rows = lines.Skip(1).Where(l => l.Trim().Length > 0).Select(l => l.Split(Separator)).Where(f => f.Length == head.Length)
				.Select(f => idx.Select(i => f[i]).ToArray());
			Dump.WriteTable(dumpDir, Name, cols.Select(c => c.Value).ToArray(), rows);
		}
	}
}
