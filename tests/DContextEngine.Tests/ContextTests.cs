using System;
using Microsoft.VisualBasic;
using Xunit;
using DContextEngine;
using Zendelor.DRID.Interop;

public class ContextTests
{
    [Fact]
    public void CompleteDocResultIsRefusedWithoutLicence()
    {
        using (var h = new Host())
        {
            var ctx = (Context)Interaction.CreateObject("DContextEngine.Context");
            var connect = Assert.Throws<ApplicationException>(() => ctx.Connect(h.Controller));
            Assert.Equal("No license ContextEngine found", connect.Message);

            var doc = Host.Document(Host.FreeText(100, "Invoice No 4711", "Total EUR 119,00"));
            RID rid = new RIDClass { Name = "Invoice" };
            var complete = Assert.Throws<ApplicationException>(() => ctx.CompleteDocResult(doc, rid));
            Assert.Equal("No license ContextEngine found", complete.Message);
        }
    }

    [Fact]
    public void ASplitFieldGivesEachPartItsShareOfTheBox()
    {
        var f = new field { value = "AB1234", Left = 100, Right = 160 };
        var left = new field();
        left.AssignLeft(f, "AB");
        var right = new field();
        right.AssignRight(f, "1234");
        Assert.Equal(120, left.Right);
        Assert.Equal(120, right.Left);
    }
}
