using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using Xunit;
using DContextEngine.Finders;

/// <summary>The page lines the address finder reads its multi-line addresses from.</summary>
public class AddressTests
{
    const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;

    [Fact]
    public void ALineBlockWithoutTheZipLineIsCopiedWithoutTrimming()
    {
        var pages = new Zendelor.DRecoResult.Interop.PagesClass();
        byte[] ft = Host.FreeText(100, "Muster GmbH", "Hauptstrasse 1", "12345 Berlin");
        pages.ReadBinaryBuffer(ref ft);
        Type pageItem = typeof(WordItem).Assembly.GetType("DContextEngine.Finders.PageItem");
        var page = (IList)Activator.CreateInstance(pageItem, Any, null, new object[] { pages, 0, "", 0 }, null);
        var zip = (WordItem)((IList)page[2])[0];
        // the zip word lies on the zip line, so that line and the lines above it are dropped
        object[] args = { 0, 2, 2, 0, 5, null, new List<WordItem> { zip } };
        var block = (IList)pageItem.GetMethod("RangeCopy", Any).Invoke(page, args);
        Assert.Empty(block);
        Assert.Equal(-1, args[5]);
    }
}
