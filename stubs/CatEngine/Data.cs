// Stand-in for the native CAT engine's settings tree (cat::Data, cat::Data::Base, cat::StrBase) behind the Serializer
// assembly (047_BRAROZO): a tree of named, typed values and subnodes that round-trips through a binary buffer,
// the binary graph that the designer keeps in a DGraph custom node (stubs/Zendelor.LibDGraph2.Interop reads and writes it).
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace cat
{
	/// <summary>The handle of a settings tree node: a block holding a handle to its <see cref="DataTree"/> (see Heap).</summary>
	public struct Data
	{
		private IntPtr _h;
		/// <summary>The base part of the node block.</summary>
		public struct Base { private IntPtr _h; }
	}

	/// <summary>The base part of an engine text.</summary>
	public struct StrBase { private IntPtr _h; }

	/// <summary>One node of a settings tree: named entries (values of type int, bool, double, string, int[4], or subnodes) in the order they were added.</summary>
	public sealed class DataTree
	{
		private const uint Magic = 0x42324744; // "DG2B"
		private enum Kind : byte { Node = 0, Int = 1, Bool = 2, Double = 3, String = 4, Int4 = 5 }

		private readonly List<KeyValuePair<string, object>> _entries = new List<KeyValuePair<string, object>>();

		public void AddValue(string name, object value)
		{
			if (name == null) throw new ArgumentNullException("name");
			KindOf(value);
			_entries.Add(new KeyValuePair<string, object>(name, value));
		}

		public DataTree AddSubnode(string name)
		{
			if (name == null) throw new ArgumentNullException("name");
			var child = new DataTree();
			_entries.Add(new KeyValuePair<string, object>(name, child));
			return child;
		}

		/// <summary>The index-th entry of that name whose value is a T; false when there is none.</summary>
		public bool TryGet<T>(string name, int index, out T value)
		{
			value = default(T);
			if (index < 0) return false;
			foreach (var e in _entries)
			{
				if (e.Key != name || !(e.Value is T)) continue;
				if (index-- == 0) { value = (T)e.Value; return true; }
			}
			return false;
		}

		public int Count<T>(string name)
		{
			int n = 0;
			foreach (var e in _entries) if (e.Key == name && e.Value is T) n++;
			return n;
		}

		public byte[] Save()
		{
			using (var ms = new MemoryStream())
			{
				using (var w = new BinaryWriter(ms, Encoding.UTF8, true))
				{
					w.Write(Magic);
					w.Write((byte)1);
					Write(w, "", this);
				}
				return ms.ToArray();
			}
		}

		public static DataTree Load(byte[] buffer)
		{
			if (buffer == null) throw new ArgumentNullException("buffer");
			try
			{
				using (var r = new BinaryReader(new MemoryStream(buffer), Encoding.UTF8))
				{
					if (r.ReadUInt32() != Magic) throw new InvalidDataException("Buffer holds no settings tree.");
					int version = r.ReadByte();
					if (version != 1) throw new InvalidDataException("Unknown settings tree version " + version);
					r.ReadString();
					return (DataTree)ReadNode(r);
				}
			}
			catch (EndOfStreamException e) { throw new InvalidDataException("Settings tree buffer is truncated.", e); }
		}

		private static Kind KindOf(object v)
		{
			if (v is DataTree) return Kind.Node;
			if (v is int) return Kind.Int;
			if (v is bool) return Kind.Bool;
			if (v is double) return Kind.Double;
			if (v is string) return Kind.String;
			if (v is int[] a && a.Length == 4) return Kind.Int4;
			throw new ArgumentException("Unsupported value type " + (v == null ? "null" : v.GetType().Name));
		}

		// The buffer is a binary graph of the LibDGraph2 layout, so a graph custom node stores and returns it as it is:
		// node = type (the entry name), attribute count (0), value type, value, child count, children.
		// A subnode is an empty-valued node; an int[4] is a 16-byte blob.
		private static readonly byte[] GraphType = { 0, 1, 6, 3, 5, 8 }; // by Kind: empty, int, bool, double, string, blob

		private static void Write(BinaryWriter w, string name, object v)
		{
			w.Write(name);
			w.Write(0);
			var k = KindOf(v);
			w.Write(GraphType[(int)k]);
			switch (k)
			{
				case Kind.Int: w.Write((int)v); break;
				case Kind.Bool: w.Write((bool)v); break;
				case Kind.Double: w.Write((double)v); break;
				case Kind.String: w.Write((string)v); break;
				case Kind.Int4: w.Write(16); foreach (int i in (int[])v) w.Write(i); break;
			}
			var n = v as DataTree;
			w.Write(n == null ? 0 : n._entries.Count);
			if (n != null) foreach (var e in n._entries) Write(w, e.Key, e.Value);
		}

		private static object ReadNode(BinaryReader r)
		{
			for (int a = r.ReadInt32(); a > 0; a--) { r.ReadString(); r.ReadString(); }
			object v;
			switch (r.ReadByte())
			{
				case 0: v = new DataTree(); break;
				case 1: v = r.ReadInt32(); break;
				case 3: v = r.ReadDouble(); break;
				case 5: v = r.ReadString(); break;
				case 6: v = r.ReadBoolean(); break;
				case 8:
					if (r.ReadInt32() != 16) throw new InvalidDataException("Blob in settings tree is no int[4].");
					v = new[] { r.ReadInt32(), r.ReadInt32(), r.ReadInt32(), r.ReadInt32() }; break;
				default: throw new InvalidDataException("Unknown entry type in settings tree.");
			}
			int count = r.ReadInt32();
			if (count < 0) throw new InvalidDataException("Negative entry count.");
			for (int i = 0; i < count; i++)
			{
				string name = r.ReadString();
				var n = v as DataTree;
				if (n == null) throw new InvalidDataException("A value node has children.");
				n._entries.Add(new KeyValuePair<string, object>(name, ReadNode(r)));
			}
			return v;
		}
	}
}
