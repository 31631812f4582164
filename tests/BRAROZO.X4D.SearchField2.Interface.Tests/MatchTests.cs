/*
 * Checks equality, cloning and ToString for SimpleMatch and SearchResult. Match builds matches
 * that differ only in value and, optionally, x, and all of them have RowId 3.
 */
using System.Collections.Generic;
using System.Drawing;
using BRAROZO.X4D.SearchField2.Interface;
using Xunit;

public class MatchTests
{
    static SimpleMatch Match(string value, int x = 10)
    {
        return new SimpleMatch { Value = value, RawText = value, BoundingBox = new Rectangle(x, 20, 50, 12), RowId = 3 };
    }

    [Fact]
    public void CloneOfResultIsDeepAndEqual()
    {
        var result = new SearchResult(Match("4711")) { SearchName = "InvoiceNo", Alternatives = new List<SimpleMatch> { Match("4712") } };

        SearchResult clone = result.Clone();
        // Changing the clone's alternative must leave the original's alternative alone, so Clone
        // copies the matches and not just the list reference.
        clone.Alternatives[0].Value = "changed";

        Assert.True(result.Clone().Equals(result));
        Assert.Equal("4712", result.Alternatives[0].Value);
        Assert.Equal("InvoiceNo", clone.SearchName);
    }

    [Fact]
    public void MatchesCompareTextIgnoringCaseButNotTheBox()
    {
        SimpleMatch a = Match("abc");
        SimpleMatch b = Match("ABC");
        // The RowId differs and the text differs only by case, yet the matches are equal; a
        // one-pixel shift of the box makes them unequal.
        b.RowId = 99;

        Assert.True(a.Equals(b));
        Assert.False(a.Equals(Match("abc", x: 11)));
    }

    [Fact]
    public void ResultsWithAlternativesInOtherOrderDiffer()
    {
        var r1 = new SearchResult(Match("1")) { Alternatives = new List<SimpleMatch> { Match("2"), Match("3") } };
        var r2 = new SearchResult(Match("1")) { Alternatives = new List<SimpleMatch> { Match("3"), Match("2") } };

        // Alternatives are compared in order.
        Assert.False(r1.Equals(r2));
    }

    [Fact]
    public void ResultWithOnlyAlternativesIsNotEmpty()
    {
        var empty = new SearchResult { SearchName = "Date" };
        var withAlt = new SearchResult { SearchName = "Date", Alternatives = new List<SimpleMatch> { Match("01.02.2024") } };

        Assert.Equal("Date: Empty match", empty.ToString());
        // A result with no main match but one alternative is not empty.
        Assert.False(withAlt.IsEmpty);
        Assert.Contains("alts { \"01.02.2024\" }", withAlt.ToString());
    }
}
