/*
 * Checks the legacy version type in three ways. It checks that a binary-formatter round trip keeps
 * its numbers and description. It checks that equality and ordering look only at major, minor and
 * revision. It checks that a version built from a CID control's current version takes its numbers
 * from it and is then compared against that control version.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Zendelor.Configuration.Framework;
using Xunit;
using LegacyVersion = Zendelor.Configuration.TestImpl.Version;

public class VersionTests
{
    [Fact]
    public void StoredLegacyVersionIsReadBack()
    {
        // The default ToString joins only the three numbers with underscores, giving "1_2_3". The
        // description appears only through the fourth placeholder of the format overload.
        var v = new LegacyVersion { Major = 1, Minor = 2, Revision = 3, Description = "release" };
        var bf = new BinaryFormatter();
        var ms = new MemoryStream();
        bf.Serialize(ms, v);
        // Serialize leaves the stream at its end, so it is rewound before Deserialize reads from
        // it.
        ms.Position = 0;
        object back = bf.Deserialize(ms);

        var read = Assert.IsType<LegacyVersion>(back);
        Assert.Equal("1_2_3", read.ToString());
        Assert.Equal("v1.2.3 release", read.ToString("v{0}.{1}.{2} {3}"));
    }

    [Fact]
    public void VersionsCompareByNumbersOnly()
    {
        IVersion a = new LegacyVersion { Major = 1, Minor = 9, Revision = 9, Description = "a" };
        IVersion b = new LegacyVersion { Major = 2, Minor = 0, Revision = 0 };
        IVersion a2 = new LegacyVersion { Major = 1, Minor = 9, Revision = 9, Description = "other" };

        Assert.True(a.CompareTo(b) < 0);
        // a and a2 differ only in Description, yet they count as equal and compare as 0.
        Assert.True(a.Equals(a2));
        Assert.Equal(0, a.CompareTo(a2));
        Assert.False(a.Equals(null));
        // Null is handled two ways: Equals(null) gives false, while CompareTo(null) throws
        // ArgumentNullException.
        Assert.Throws<ArgumentNullException>(() => a.CompareTo(null));
    }

    [Fact]
    public void VersionIsTakenFromTheProjectConfiguration()
    {
        var cid = new Zendelor.DCID.Interop.CIDClass();
        cid.Control.CurrentVersion.Major = 0;
        cid.Control.CurrentVersion.Minor = 4;
        cid.Control.CurrentVersion.Revision = 2;

        var v = new LegacyVersion(cid.Control.CurrentVersion);
        Assert.Equal("0_4_2", v.ToString());
        Assert.True(v.Equals(cid.Control.CurrentVersion));
        // v is expected to keep the 0.4.2 it was built with, so raising the source's revision to 3
        // makes v compare lower.
        cid.Control.CurrentVersion.Revision = 3;
        Assert.True(v.CompareTo(cid.Control.CurrentVersion) < 0);
    }
}
