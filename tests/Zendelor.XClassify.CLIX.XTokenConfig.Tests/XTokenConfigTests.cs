/*
 * Tests XTokenConfigFactory, which picks an XToken configuration kind from a type id and a global
 * flag and creates, writes and reads it as XML. It also covers the typed helpers for the word and
 * layout configurations, and the id and flag pairs the factory refuses. A last test checks that
 * each type descriptor hands out the same token descriptor every time, under the same name.
 */
using System;
using System.IO;
using Zendelor.XClassify.CLIX;
using Zendelor.XClassify.CLIX.Config.XToken;
using Zendelor.XClassify.CLIX.XTokenConfig;
using Xunit;

public class XTokenConfigTests
{
    [Fact]
    public void EveryConfigKindRoundTripsByTypeId()
    {
        // The global case covers ids 0 to 3 and the non-global case 0 to 3, 5 and 6, so ten pairs
        // are tested. Id 4 is in neither list.
        foreach (bool global in new[] { false, true })
            foreach (int id in global ? new[] { 0, 1, 2, 3 } : new[] { 0, 1, 2, 3, 5, 6 })
            {
                IXTokenConfigurationBase cfg = XTokenConfigFactory.CreateXTokenConfiguration(id, global);
                string xml = XTokenConfigFactory.XTokenConfigurationToXmlString(id, global, cfg);
                Assert.Contains("http://schema.zendelor.de/XClassify/CLIX/", xml);
                IXTokenConfigurationBase back = XTokenConfigFactory.XTokenConfigurationFromXmlString(id, global, xml);
                Assert.IsType(cfg.GetType(), back);
                // Writing the read-back object again must give the same text, so reading loses
                // nothing the writer emits.
                Assert.Equal(xml, XTokenConfigFactory.XTokenConfigurationToXmlString(id, global, back));
            }
    }

    [Fact]
    public void WordValuesSurviveTheXml()
    {
        var word = XTokenConfigFactory.CreateXTokenCfgWord();
        word.Word = "Rechnung";
        // MaxLocDist is an object with a Value, not a plain number, and it survives the XML with
        // its value 7.
        word.MaxLocDist.Value = 7;
        var back = XTokenConfigFactory.XTokenCfgWordFromXmlString(XTokenConfigFactory.XTokenCfgWordToXmlString(word));
        Assert.Equal("Rechnung", back.Word);
        Assert.Equal(7, back.MaxLocDist.Value);
    }

    [Fact]
    public void LayoutConfigRoundTripsThroughAFile()
    {
        string file = Path.GetTempFileName();
        try
        {
            var layout = XTokenConfigFactory.CreateXTokenCfgLayout();
            layout.ClusterId = 42;
            XTokenConfigFactory.XTokenCfgLayoutToXmlFile(layout, file);
            Assert.Equal(42, XTokenConfigFactory.XTokenCfgLayoutFromXmlFile(file).ClusterId);
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void GlobalDatabaseAndBarcodeAndUnknownIdsAreRejected()
    {
        Assert.Throws<InvalidOperationException>(() => XTokenConfigFactory.CreateXTokenConfiguration(5, true));
        Assert.Throws<InvalidOperationException>(() => XTokenConfigFactory.CreateXTokenConfiguration(4, false));
        // For the same pair (6, global), reading returns null while writing throws, so the two
        // directions report an unsupported pair differently.
        Assert.Null(XTokenConfigFactory.XTokenConfigurationFromXmlString(6, true, "<x/>"));
        Assert.Throws<InvalidOperationException>(() => XTokenConfigFactory.XTokenConfigurationToXmlString(6, true, null));
        // A layout configuration given for id 2 fails with InvalidCastException, so the writer
        // casts the object to the kind the id selects.
        Assert.Throws<InvalidCastException>(() => XTokenConfigFactory.XTokenConfigurationToXmlString(2, false, XTokenConfigFactory.CreateXTokenCfgLayout()));
    }

    [Fact]
    public void TypeDescriptorsNameTheirTokenDescriptor()
    {
        IXTokenTypeDescriptor[] types = { new BarcodeXTokenTypeDescriptor(), new PageGeomXTokenTypeDescriptor(), new LayoutXTokenTypeDescriptor(), new RegExpXTokenTypeDescriptor(), new DatabaseXTokenTypeDescriptor() };
        foreach (var t in types)
        {
            // Same asserts that the token descriptor is built once and then returned each time.
            Assert.Same(t.GetXTokenDescriptor(), t.GetXTokenDescriptor());
            Assert.Equal(t.Name, t.GetXTokenDescriptor().Name);
            Assert.False(string.IsNullOrEmpty(t.DisplayName));
        }
        Assert.True(new PageGeomXTokenTypeDescriptor().Complexity < new BarcodeXTokenTypeDescriptor().Complexity);
    }
}
