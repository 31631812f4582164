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
}
