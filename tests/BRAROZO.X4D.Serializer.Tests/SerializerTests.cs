/*
 * Round-trips a list of typed settings objects through Serializer's binary buffer and probes
 * Node's lookup rules, its rejection of malformed buffers and its disposal. Zone writes its values
 * into a Node, and ZoneList writes one "Zone" subnode per entry, so the tree has the shape of the
 * callers' settings.
 */
using System.Collections.Generic;
using System.IO;
using BRAROZO.X4D.Serializer;
using Xunit;

public class SerializerTests
{
	// A settings object shaped like the callers' (a list of children, each with typed values).
	class Zone : ISerialisable
	{
		public string Name; public int Index; public double Factor; public bool IsSet; public int X, Y, W, H;
		public void ReadValues(Node node)
		{
			node.TryGetValue("Name", out Name); node.TryGetValue("ImageIndex", out Index);
			node.TryGetValue("Factor", out Factor); node.TryGetValue("IsSet", out IsSet);
			// The four box ints are stored under one key and read back by the overload with four
			// out parameters.
			node.TryGetValue("BoundingBox", out X, out Y, out W, out H);
		}
		public void WriteValues(Node node)
		{
			node.AddValue("Name", Name); node.AddValue("ImageIndex", Index); node.AddValue("Factor", Factor);
			node.AddValue("IsSet", IsSet); node.AddValue("BoundingBox", X, Y, W, H);
		}
	}
	class ZoneList : List<Zone>, ISerialisable
	{
		public void ReadValues(Node node)
		{
			// Clearing first means reading into a filled list replaces its contents.
			Clear();
			for (int i = 0; i < node.GetSubnodeCount("Zone"); i++)
			{
				// This takes the i-th subnode named Zone, in the order WriteValues added them, so
				// the list order survives.
				Node n; node.TryGetSubnode("Zone", i, out n);
				var z = new Zone(); z.ReadValues(n); Add(z);
			}
		}
		public void WriteValues(Node node) { foreach (var z in this) z.WriteValues(node.AddSubnode("Zone")); }
	}

	[Fact]
	public void SettingsTreeRoundTripsThroughBinaryBuffer()
	{
		var list = new ZoneList
		{
			new Zone { Name = "a", Index = 3, Factor = 1.5, IsSet = true, X = 1, Y = 2, W = 30, H = 40 },
			new Zone { Name = "b", Index = 7, Factor = -0.25, X = 5, Y = 6, W = 7, H = 8 },
		};
		var s = new Serializer();
		byte[] buffer = s.WriteToBinaryBuffer(list);

		var back = new ZoneList();
		s.ReadFromBinaryBuffer(back, buffer);

		Assert.Equal(2, back.Count);
		Assert.Equal("b", back[1].Name);
		Assert.Equal(7, back[1].Index);
		Assert.Equal(1.5, back[0].Factor);
		Assert.True(back[0].IsSet);
		Assert.False(back[1].IsSet);
		Assert.Equal(new[] { 5, 6, 7, 8 }, new[] { back[1].X, back[1].Y, back[1].W, back[1].H });
	}

	[Fact]
	public void LookupTakesTheIndexthEntryOfThatNameAndType()
	{
		using (var node = new Node())
		{
			// There are three entries named v: int 1, a string and int 2. The index counts only
			// entries of the requested type, so int index 1 is 2 and int index 2 does not exist.
			node.AddValue("v", 1); node.AddValue("v", "text"); node.AddValue("v", 2);
			int i; string t; double d;
			Assert.True(node.TryGetValue("v", 1, out i)); Assert.Equal(2, i);
			Assert.True(node.TryGetValue("v", out t)); Assert.Equal("text", t);
			// No double named v exists, so the lookup fails even though ints of that name do.
			Assert.False(node.TryGetValue("v", out d));
			Assert.False(node.TryGetValue("v", 2, out i));
			// Values are not subnodes, so the subnode count for v is zero.
			Assert.Equal(0, node.GetSubnodeCount("v"));
		}
	}

	[Fact]
	public void BufferThatHoldsNoTreeIsRejected()
	{
		var s = new Serializer();
		var buffer = s.WriteToBinaryBuffer(new ZoneList { new Zone { Name = "x" } });
		// Five arbitrary bytes and a valid buffer cut short by three bytes are both refused with
		// InvalidDataException.
		Assert.Throws<InvalidDataException>(() => s.ReadFromBinaryBuffer(new ZoneList(), new byte[] { 1, 2, 3, 4, 1 }));
		Assert.Throws<InvalidDataException>(() => s.ReadFromBinaryBuffer(new ZoneList(), new List<byte>(buffer).GetRange(0, buffer.Length - 3).ToArray()));
	}

	[Fact]
	public void DisposedNodeRefusesUse()
	{
		var node = new Node();
		node.Dispose();
		// A second Dispose does not throw; only using the node after disposal throws.
		node.Dispose();
		Assert.Throws<System.ObjectDisposedException>(() => node.AddValue("x", 1));
	}
}
