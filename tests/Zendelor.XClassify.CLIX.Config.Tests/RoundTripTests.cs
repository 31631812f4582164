/*
 * Round-trip tests of ConfigFactory's XML readers and writers for the classifier configuration and
 * result types. Each test builds an object, writes it to an XML string (or once to a file), reads
 * it back, and compares the fields it set. Three tests go beyond plain round trips. One feeds XML
 * with the wrong root element to a reader. One shows that an unset covariance value is still
 * written as 0. One shows that an unset Conf is left out of the XML and reads back as not
 * specified.
 */
using System;
using System.IO;
using Zendelor.XClassify.CLIX.Config;
using Xunit;
using MC = Zendelor.XClassify.CLIX.Config.MatchCfg;
using MR = Zendelor.XClassify.CLIX.Config.MatchResult;
using VR = Zendelor.XClassify.CLIX.Config.VotingResult;
using CR = Zendelor.XClassify.CLIX.Config.CustomRules;
using TM = Zendelor.XClassify.CLIX.Config.TokenMatchInfo;

public class RoundTripTests
{
    [Fact]
    public void MatchCfg()
    {
        var cfg = ConfigFactory.CreateMatchCfg();
        cfg.Add(new MC.Classifier { Id = 3, Engine = "Fingerprint", Use = true });
        // Write and read are chained, so any field the writer drops or the reader ignores shows up
        // as a failed assertion below.
        var back = ConfigFactory.MatchCfgFromXmlString(ConfigFactory.MatchCfgToXmlString(cfg));
        // The match configuration is itself the collection of classifiers, so the one classifier
        // added comes back at index 0.
        Assert.Equal(1, back.Count);
        Assert.Equal("Fingerprint", back[0].Engine);
        Assert.Equal(3, back[0].Id);
        Assert.True(back[0].Use);
    }

    [Fact]
    public void MatchResult()
    {
        var res = ConfigFactory.CreateMatchResult();
        res.ResultClassId = 7;
        var c = new MR.Classifier { Id = 1, Name = "Freetext", ResultClassId = 7 };
        c.MatchItemCollection.Add(new MR.MatchItem { ClassId = 7, Conf = 0.75, DocId = 12 });
        res.ClassifierCollection.Add(c);
        var back = ConfigFactory.MatchResultFromXmlString(ConfigFactory.MatchResultToXmlString(res));
        Assert.Equal(7, back.ResultClassId);
        Assert.Equal("Freetext", back.ClassifierCollection[0].Name);
        // 0.75, 0.5 and 0.25 are exact in binary floating point, so exact equality after the text
        // round trip is a fair check.
        Assert.Equal(0.75, back.ClassifierCollection[0].MatchItemCollection[0].Conf);
        Assert.Equal(12, back.ClassifierCollection[0].MatchItemCollection[0].DocId);
    }

    [Fact]
    public void ClusterCfgThroughFile()
    {
        // GetTempFileName creates an empty file, and the finally block deletes it even when an
        // assertion fails.
        var path = Path.GetTempFileName();
        try
        {
            // The constructor arguments (true, 5, 20, 3) come back as ClassUsage, ClusterMinSize,
            // MaxClusterCount and MaxPages, in that order.
            ConfigFactory.ClusterCfgToXmlFile(new Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg(true, 5, 20, 3), path);
            var back = ConfigFactory.ClusterCfgFromXmlFile(path);
            Assert.True(back.ClassUsage);
            // The expected values use uint literals, so the comparisons are made as uint.
            Assert.Equal(5u, back.ClusterMinSize);
            Assert.Equal(20u, back.MaxClusterCount);
            Assert.Equal(3u, back.MaxPages);
        }
        finally { File.Delete(path); }
    }

    [Fact]
    public void VotingResult()
    {
        var vr = ConfigFactory.CreateVotingResult();
        // Add returns the item it added, so the classifier, class and covariance can be nested
        // without extra variables.
        var cl = vr.Add(new VR.Classifier { Id = 2, Name = "Layout", Hits = 9 });
        var k = cl.ClassCollection.Add(new VR.Class { Id = 4, Confidence = 0.5 });
        k.CovarianceCollection.Add(new VR.Covariance { Id = 5, Value = 0.25 });
        var back = ConfigFactory.VotingResultFromXmlString(ConfigFactory.VotingResultToXmlString(vr));
        Assert.Equal(9, back[0].Hits);
        Assert.Equal(0.5, back[0].ClassCollection[0].Confidence);
        Assert.Equal(0.25, back[0].ClassCollection[0].CovarianceCollection[0].Value);
    }

    [Fact]
    public void CustomRule()
    {
        var rule = ConfigFactory.CreateCustomRule();
        rule.Excluding = true;
        rule.Arg.Fct = "and";
        // rule.Arg is both a node with its own Fct and the collection of its child arguments, so
        // an "and" node holding one negated "class" argument round-trips.
        rule.Arg.Add(new CR.Arg { Fct = "class", Value = "Invoice", Negate = true });
        var back = ConfigFactory.CustomRuleFromXmlString(ConfigFactory.CustomRuleToXmlString(rule));
        Assert.True(back.Excluding);
        Assert.Equal("and", back.Arg.Fct);
        Assert.Equal("Invoice", back.Arg[0].Value);
        Assert.True(back.Arg[0].Negate);
    }

    [Fact]
    public void TokenMatchInfo()
    {
        var info = new TM.TokenMatchInfo();
        var w = info.Words.WordCollection.Add(new TM.WordToken { Id = 1, Word = "Rechnung" });
        w.BoundingBoxCollection.Add(new TM.BoundingBox { Page = 1, Left = 10, Top = 20, Right = 90, Bottom = 40 });
        var x = info.XTokens.XTokenCollection.Add(new TM.XToken { XTokenId = 8, Type = 2 });
        var m = x.MatchCollection.Add(new TM.Match { Page = 1, Word = "Rechnung" });
        m.MatchFragmentCollection.Add(new TM.MatchFragment { Text = "Rech", Left = 10, Right = 50 });
        var back = ConfigFactory.TokenMatchInfoFromXmlString(ConfigFactory.TokenMatchInfoToXmlString(info));
        Assert.Equal("Rechnung", back.Words.WordCollection[0].Word);
        Assert.Equal(90, back.Words.WordCollection[0].BoundingBoxCollection[0].Right);
        Assert.Equal(8, back.XTokens.XTokenCollection[0].XTokenId);
        Assert.Equal("Rech", back.XTokens.XTokenCollection[0].MatchCollection[0].MatchFragmentCollection[0].Text);
    }

    [Fact]
    public void WrongRootIsRejected()
    {
        var cluster = ConfigFactory.ClusterCfgToXmlString(ConfigFactory.CreateClusterCfg());
        // XML whose root is a cluster configuration is refused by the match configuration reader
        // with an InvalidOperationException instead of giving an empty object.
        Assert.Throws<InvalidOperationException>(() => ConfigFactory.MatchCfgFromXmlString(cluster));
    }

    [Fact]
    public void VotingResultWritesUnsetCovarianceValues()
    {
        var vr = ConfigFactory.CreateVotingResult();
        // Only the covariance Id is set, yet the written XML carries its value as 0. This differs
        // from Conf below, which is left out when unset.
        vr.Add(new VR.Classifier()).ClassCollection.Add(new VR.Class()).CovarianceCollection.Add(new VR.Covariance { Id = 5 });
        Assert.Contains(">0</Covariance>", ConfigFactory.VotingResultToXmlString(vr));
    }

    [Fact]
    public void UnsetValuesAreNotWritten()
    {
        var rule = ConfigFactory.CreateCustomRule();
        rule.Arg.Fct = "class";
        var xml = ConfigFactory.CustomRuleToXmlString(rule);
        Assert.DoesNotContain("Conf", xml);
        // With no Conf in the XML, the reader leaves __ConfSpecified false, so "not given" stays
        // distinct from a given zero.
        Assert.False(ConfigFactory.CustomRuleFromXmlString(xml).Arg.__ConfSpecified);
    }
}
