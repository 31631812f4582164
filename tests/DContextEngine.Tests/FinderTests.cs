using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text.RegularExpressions;
using Xunit;
using DContextEngine.Finders;
using Zendelor.LibDGraph2.Interop;

/// <summary>The rules the geometric table search and the creditor search rest on, on the finders' own data.</summary>
public class FinderTests
{
    /// <summary>
    /// Covers both static and instance members of any visibility, so one flag set serves every
    /// lookup.
    /// </summary>
    const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;
    static readonly Assembly Engine = typeof(TableFinder).Assembly;

    /// <summary>A table finder whose columns are position (the key, required), text (optional) and total (required).</summary>
    static TableFinder ItemTable()
    {
        // No constructor runs, so every field except cpTable keeps its default value.
        var finder = (TableFinder)FormatterServices.GetUninitializedObject(typeof(TableFinder));
        Type rd = Engine.GetType("DContextEngine.RegionDefinition");
        var fields = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(rd));
        foreach (var f in new[] { Tuple.Create("Pos", true), Tuple.Create("Text", false), Tuple.Create("Total", true) })
        {
            // The second constructor argument is given as an empty string.
            object def = Activator.CreateInstance(rd, Any, null, new object[] { f.Item1, "" }, null);
            rd.GetProperty("Required").SetValue(def, f.Item2);
            fields.Add(def);
        }
        object cp = Activator.CreateInstance(Engine.GetType("DContextEngine.ContextParameters"), true);
        cp.GetType().GetField("SearchFields").SetValue(cp, fields);
        typeof(TableFinder).GetField("cpTable", Any).SetValue(finder, cp);
        return finder;
    }

    static IRecoItem Item(string value, int line, int left, int right)
    {
        // All three text arguments share the value. Line n is placed at y = 100 + 40n and is 30 px
        // high, so lines never touch.
        return (IRecoItem)Activator.CreateInstance(Engine.GetType("DContextEngine.Finders.RecoItemClass"),
            new object[] { value, value, value, 0, line, 0, true, true, new Rectangle(left, 100 + 40 * line, right - left, 30) });
    }

    static Dictionary<string, int> Call(TableFinder finder, string method, params object[] args)
    {
        return (Dictionary<string, int>)typeof(TableFinder).GetMethod(method, Any).Invoke(finder, args);
    }

    [Fact]
    public void TheTablePatternsSkipTheKeyColumnWhenItComesFirst()
    {
        // two rows on lines 3 and 4; the text runs into the total column
        var candidates = new List<List<IRecoItem>>
        {
            new List<IRecoItem> { Item("1", 3, 100, 160), Item("2", 4, 100, 160) },
            new List<IRecoItem> { Item("Schrauben", 3, 300, 950), Item("Muttern", 4, 300, 950) },
            new List<IRecoItem> { Item("20.00", 3, 900, 1000), Item("5.00", 4, 900, 1000) },
        };
        // Each candidate list becomes a column holding one group.
        var columns = candidates.Select(c => new List<List<IRecoItem>> { c }).ToList();
        TableFinder finder = ItemTable();

        object[] args = { 0, candidates, columns, 60L, null };
        var patterns = Call(finder, "BuildPermutations", args);
        Assert.Contains("0:0;0:0", patterns.Keys);
        Assert.All(patterns.Keys, k => Assert.EndsWith(";0:0", k));   // the total, not the text, is required

        // The counts passed in are all zero; only the keys decide the result.
        var longest = Call(finder, "Reduce2LongestTable", 0, candidates, new Dictionary<string, int> { { "0:0;0:0", 0 }, { "0:1;0:1", 0 } }, columns);
        Assert.Equal(new[] { "0:0;0:0" }, longest.Keys.ToArray());   // both totals lie on their key's line

        // Text spans x 300–950 and total spans x 900–1000, so they share 50 px. The key spans
        // 100–160 and touches neither.
        var apart = Call(finder, "ReduceOverlappingCandidates", 0, candidates, new Dictionary<string, int> { { "0:0;0:0", 0 }, { ";0:0", 0 } }, columns);
        Assert.Equal(new[] { ";0:0" }, apart.Keys.ToArray());        // text and total overlap, key and text don't
    }

    [Fact]
    public void TheTablePatternNearestTheKeyWins()
    {
        // The winner's offsets, 0 and 1, are smaller in absolute value than -1 and 2.
        var nearest = Call(ItemTable(), "Reduce2MinimalDistance", new Dictionary<string, int> { { "0:0;0:1", 0 }, { "0:-1;0:2", 0 } });
        Assert.Equal(new[] { "0:0;0:1" }, nearest.Keys.ToArray());
    }

    [Fact]
    public void ACreditorColumnMissingFromTheMappingIsLeftOut()
    {
        var creditor = (Creditor)FormatterServices.GetUninitializedObject(typeof(Creditor));
        DGraph cfg = new DGraphClass();
        cfg.Root.CreateDescendant("TABLES/BANK/TAB_NAME").SetValueString("Stamm_Bank");
        // The config holds only TAB_NAME, so the column path is missing and the result is null.
        Assert.Null(typeof(Creditor).GetMethod("CheckMasterColumn", Any).Invoke(creditor, new object[] { cfg, "Stamm_Bank", "TABLES/BANK/COL_COUNTRYCODE" }));
    }

    [Fact]
    public void ACityReadWithOneErrorIsFound()
    {
        // the city of the master data against the text after the zip code, as the address finder searches it
        Type fuzzy = Engine.GetType("DContextEngine.Finders.FuzzyRegex");
        object re = Activator.CreateInstance(fuzzy, "Berlin", RegexOptions.IgnoreCase | RegexOptions.Compiled);
        // DeclaredOnly keeps the lookup to members declared on FuzzyRegex itself, so an inherited
        // Match(string) cannot be picked.
        MethodInfo match = fuzzy.GetMethod("Match", BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly, null, new[] { typeof(string) }, null);
        // "Berl1n" differs from "Berlin" by one substituted character and still matches in full.
        var m = (Match)match.Invoke(re, new object[] { "Berl1n" });
        Assert.True(m.Success);
        Assert.Equal("Berl1n", m.Value);
        Assert.False(((Match)match.Invoke(re, new object[] { "Hamburg" })).Success);
    }
}
