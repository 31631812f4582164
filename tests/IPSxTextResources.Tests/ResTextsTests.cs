/*
 * Checks that typed properties of ResTexts return their English table strings.
 */
using IPSxText.Resources;
using Xunit;

public class ResTextsTests
{
    [Fact]
    public void TypedKeyReadsItsStringFromTheTable()
    {
        Assert.Equal("Align top", ResTexts.AlignTop);
        Assert.Equal("Brightness", ResTexts.Brightness);
    }
}
