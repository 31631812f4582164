/*
 * Wraps a managed cat.DataTree in Node objects that reach it through a NativeMethods pointer, and
 * lets Serializer move ISerialisable objects to and from byte buffers through those nodes. Every
 * Node member goes through Tree, which resolves the pointer on each call. Serializer builds a root
 * Node, lets the object read or fill it, and disposes it before returning.
 */
using System;

namespace BRAROZO.X4D.Serializer
{
	/// <summary>The native-calling half of Node: each Node owns one engine block that refers to its tree node.</summary>
	public partial class Node
	{
		public unsafe Node() : this(new cat.DataTree()) { }
		internal unsafe Node(cat.DataTree tree) { m_pData = NativeMethods.NewData(tree); }
		~Node() { Dispose(false); }

		internal unsafe cat.DataTree Tree
		{
			get
			{
				// Once m_pData is null, every member that uses Tree throws instead of touching the
				// freed block.
				if (m_pData == null) throw new ObjectDisposedException("Node");
				return NativeMethods.Tree(m_pData);
			}
		}

		public bool TryGetValue(string name, int index, out int v1, out int v2, out int v3, out int v4)
		{
			int[] a;
			bool found = Tree.TryGet(name, index, out a);
			// When the name is missing all four outputs are zero; when found, the stored array
			// must hold at least four entries.
			v1 = found ? a[0] : 0; v2 = found ? a[1] : 0; v3 = found ? a[2] : 0; v4 = found ? a[3] : 0;
			return found;
		}
		public bool TryGetValue(string name, int index, out bool value) { return Tree.TryGet(name, index, out value); }
		public bool TryGetValue(string name, int index, out double value) { return Tree.TryGet(name, index, out value); }
		public bool TryGetValue(string name, int index, out int value) { return Tree.TryGet(name, index, out value); }
		public bool TryGetValue(string name, int index, out string value) { return Tree.TryGet(name, index, out value); }

		public bool TryGetSubnode(string name, int index, out Node node)
		{
			cat.DataTree child;
			node = Tree.TryGet(name, index, out child) ? new Node(child) : null;
			return node != null;
		}

		public void AddValue(string name, int v1, int v2, int v3, int v4) { Tree.AddValue(name, new[] { v1, v2, v3, v4 }); }
		public void AddValue(string name, bool value) { Tree.AddValue(name, value); }
		public void AddValue(string name, double value) { Tree.AddValue(name, value); }
		public void AddValue(string name, int value) { Tree.AddValue(name, value); }
		/// <summary>
		/// A null string is stored as an empty one, so null never reaches the tree.
		/// </summary>
		public void AddValue(string name, string value) { Tree.AddValue(name, value ?? ""); }

		public Node AddSubnode(string name) { return new Node(Tree.AddSubnode(name)); }
		public int GetSubnodeCount(string name) { return Tree.Count<cat.DataTree>(name); }
	}

	public partial class Serializer
	{
		/// <summary>Reads the tree in buffer and hands its root to obj.ReadValues.</summary>
		public void ReadFromBinaryBuffer(ISerialisable obj, byte[] buffer)
		{
			if (obj == null) throw new ArgumentNullException("obj");
			// The node is disposed when ReadValues returns, so obj must not keep it for later use.
			using (var node = new Node(cat.DataTree.Load(buffer))) obj.ReadValues(node);
		}

		/// <summary>Lets obj.WriteValues fill a new tree and returns it as a buffer.</summary>
		public byte[] WriteToBinaryBuffer(ISerialisable obj)
		{
			if (obj == null) throw new ArgumentNullException("obj");
			using (var node = new Node())
			{
				obj.WriteValues(node);
				// Save runs inside the using block, before the node is disposed.
				return node.Tree.Save();
			}
		}
	}
}
