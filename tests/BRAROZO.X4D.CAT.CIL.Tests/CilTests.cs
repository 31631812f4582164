/*
 * Exercises engine helpers, one area per test. OutputHub supplies memory figures, a live count of
 * unmanaged objects and disposal checks. The Data XML tree is checked with its typed child writers
 * and readers, and DbBase with its cache size strings and clamping. Pages and Ftxt join page text
 * and cut ranges from it. The count test needs the garbage collector settled first, since it
 * compares the live count before and after one Data.
 */
using System;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.Internal;
using Xunit;

public class CilTests
{
	// Job: engine diagnostics (memory, open handles, version, disposal checks).
	[Fact]
	public void Diagnostics_CountHandlesAndReportDisposal()
	{
		Assert.True(OutputHub.TotalRam > 0);
		GC.Collect(); GC.WaitForPendingFinalizers();   // objects other tests left are finalized now, not while counting
		int before = OutputHub.UnmanagedObjects;
		Data d = new Data("<Cfg><A>1</A></Cfg>");
		// Creating one Data raises the count by exactly one, and Dispose brings it back to before.
		Assert.Equal(before + 1, OutputHub.UnmanagedObjects);
		Assert.True(OutputHub.IsValid(d));
		d.Dispose();
		Assert.Equal(before, OutputHub.UnmanagedObjects);
		Assert.False(OutputHub.IsValid(d));
		Assert.Throws<ObjectDisposedException>(() => OutputHub.CheckDisposed(d, "Use"));
		Assert.Throws<NullReferenceException>(() => OutputHub.CheckNonNull(null, "Use"));
	}

	// Job: XML configuration tree (create children, read them back, defaults for absent children).
	[Fact]
	public void Data_WritesAndReadsChildren()
	{
		Data d = new Data();
		d.CreateChildStr("Name", "Invoice", new[] { new StrPair("Id", "7") });
		d.CreateChildInt("Pages", 3);
		d.CreateChildBool("Fuzzy", true);
		d.CreateChildDbl("Tolerance", 0.25);

		// Reading from the XML text of d rather than from d itself shows the values survive
		// serialization.
		Data e = new Data(d.ToXMLString(0));
		Assert.Equal("Invoice", e.GetChildValStr("Name", null));
		Assert.Equal(3, Data.ReadChildInt(e, "Pages", 0));
		Assert.True(Data.ReadChildBool(e, "Fuzzy", false));
		Assert.Equal(0.25, Data.ReadChildDbl(e, "Tolerance", 0));
		// An absent child yields the given default, 42.
		Assert.Equal(42, e.GetChildValInt("Missing", 42));
		Assert.Contains("Id=\"7\"", e.ToString());
	}

	[Fact]
	public void Data_ReadingChildLeavesCursorOnParent()
	{
		// The second read only finds B if the first read left the cursor on Cfg rather than inside
		// A.
		Data d = new Data("<Cfg><A>x</A><B>y</B></Cfg>");
		Assert.Equal("x", d.GetChildValStr("A", null));
		Assert.Equal("y", d.GetChildValStr("B", null));
	}

	[Fact]
	public void Data_UnreadableStoredValueThrows()
	{
		Data d = new Data("<Cfg><N>abc</N></Cfg>");
		// A present but unparsable value throws FormatException instead of falling back to the
		// default 5.
		Assert.Throws<FormatException>(() => Data.ReadChildInt(d, "N", 5));
	}

	[Fact]
	public void CacheSize_ParsesUnitsAndClampsTo1GiB()
	{
		// "256MB" is 256 << 20 = 268435456 bytes; "2 GB", with a space, is 2 << 30 = 2147483648.
		Assert.Equal(256L << 20, OutputHub.MemStrToSize("256MB"));
		Assert.Equal(2L << 30, OutputHub.MemStrToSize("2 GB"));
		DbBase db = new DbBase();
		db.SetCacheSize("4GB");
		// "4GB" is cut to the smaller of 1 GiB and a third of TotalRam, and the result is read
		// from the private _iMaxMem field by reflection.
		long max = Math.Min(1L << 30, OutputHub.TotalRam / 3);
		var f = typeof(DbBase).GetField("_iMaxMem", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
		Assert.Equal(max, (long)f.GetValue(db));
		// A negative size is stored as 0.
		db.SetCacheSize(-5);
		Assert.Equal(0L, (long)f.GetValue(db));
	}

	[Fact]
	public void FreeText_JoinsPagesAndCutsRanges()
	{
		Pages p = new Pages();
		var ms = new System.IO.MemoryStream();
		var w = new System.IO.BinaryWriter(ms);
		// This is the layout Load reads: an int page count, then each page as a length-prefixed
		// string.
		w.Write(2); w.Write("Invoice 42"); w.Write("Total 10,00"); w.Flush();
		ms.Position = 0;
		p.Load(ms);
		Ftxt t = new Ftxt();
		t.Init(p);
		// Pages are joined by a form feed; ToString(8, 10, 0) then takes characters 8 and 9 of
		// "Invoice 42", which are "42".
		Assert.Equal("Invoice 42\fTotal 10,00", t.ToString());
		Assert.Equal("42", t.ToString(8, 10, 0));
		var back = new System.IO.MemoryStream();
		// Dump with true writes back the exact bytes Load read.
		p.Dump(back, true);
		Assert.Equal(ms.ToArray(), back.ToArray());
	}
}
