/*
 * Tests the context engine's Context object and the steps behind it, on a host built by Host.
 * Connect and CompleteDocResult fail with the licence message. Other tests cover splitting a
 * field's box, the page model built from a blank recognition result, a field search that uses a
 * client's trained value pattern, and peeking at the word under a verifier's click. Where the
 * public entry points stop at the licence check, the tests reach internal types by reflection and
 * call the later steps themselves. Disposing each Host disconnects its controller and deletes its
 * store.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using Microsoft.Win32;
using Microsoft.VisualBasic;
using Xunit;
using DContextEngine;
using DContextEngine.Finders;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;

public class ContextTests
{
    [Fact]
    public void CompleteDocResultIsRefusedWithoutLicence()
    {
        using (var h = new Host())
        {
            // The engine is created through its COM ProgID, the way a script host would create it,
            // rather than with new.
            var ctx = (Context)Interaction.CreateObject("DContextEngine.Context");
            var connect = Assert.Throws<ApplicationException>(() => ctx.Connect(h.Controller));
            Assert.Equal("No license ContextEngine found", connect.Message);

            // A one-page document whose page holds two lines of free text, starting 100 px from
            // the top.
            var doc = Host.Document(Host.FreeText(100, "Invoice No 4711", "Total EUR 119,00"));
            RID rid = new RIDClass { Name = "Invoice" };
            // CompleteDocResult fails with the same message even though Connect never succeeded,
            // so the document and RID are never examined.
            var complete = Assert.Throws<ApplicationException>(() => ctx.CompleteDocResult(doc, rid));
            Assert.Equal("No license ContextEngine found", complete.Message);
        }
    }

    [Fact]
    public void ASplitFieldGivesEachPartItsShareOfTheBox()
    {
        // The value is six characters spread over 60 px, so each character's share is 10 px.
        var f = new field { value = "AB1234", Left = 100, Right = 160 };
        var left = new field();
        // "AB" takes 2 of the 6 shares, so the left part runs from 100 to 100 + 2 × 10 = 120, and
        // the right part starts at that same 120.
        left.AssignLeft(f, "AB");
        var right = new field();
        right.AssignRight(f, "1234");
        Assert.Equal(120, left.Right);
        Assert.Equal(120, right.Left);
    }

    [Fact]
    public void APageWithoutVisibleTextGivesAnEmptyPage()
    {
        // one line whose only segment the recognition read as a blank
        var reco = new BRAROZO.X4D.CAT.FreeTextBuilder.RecoResult { RecoName = "text" };
        // A single raw line whose box matches the blank's character box.
        var page = new BRAROZO.X4D.CAT.FreeTextBuilder.Page { ResolutionX = 300, ResolutionY = 300, Width = 2480, Height = 3508, RawLines = new List<Rectangle> { new Rectangle(100, 100, 18, 30) } };
        var blank = new BRAROZO.X4D.CAT.FreeTextBuilder.FuzzyString { RawLineIndex = 0 };
        blank.Add(new BRAROZO.X4D.CAT.FreeTextBuilder.FuzzyChar { Value = " ", BoundingBox = new Rectangle(100, 100, 18, 30) });
        reco.Add(blank);
        page.Add(reco);
        var ft = new BRAROZO.X4D.CAT.FreeText.FreeText();
        // The page goes through the builder's buffer format and back, the same path that
        // Host.FreeText output takes.
        ft.ReadFromBuffer(new BRAROZO.X4D.CAT.FreeTextBuilder.AbstractFreeText { page }.WriteToBuffer());

        // the page as the field finder prepares it
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
        Assembly a = typeof(Context).Assembly;
        // The true argument lets Activator use a non-public parameterless constructor.
        object text = Activator.CreateInstance(a.GetType("DContextEngine.CRecoText"), true);
        object cft = Activator.CreateInstance(typeof(DContextEngine.Finders.CFreeText), Any, null, new object[] { ft }, null);
        // Reset is looked up by its exact parameter types; the string argument is passed as null.
        text.GetType().GetMethod("Reset", Any, null, new[] { cft.GetType(), typeof(string) }, null).Invoke(text, new object[] { cft, null });
        Type enhanced = a.GetType("DContextEngine.CEnhancedText");
        object et = Activator.CreateInstance(enhanced, Any, null, new[] { text }, null);
        // Page index 0 is the only page built above.
        object cpage = enhanced.GetMethod("GetPage", Any).Invoke(et, new object[] { 0 });
        object lines = cpage.GetType().GetField("Lines", Any).GetValue(cpage);
        Assert.Equal(0, lines.GetType().GetProperty("Count").GetValue(lines));   // the blank is no line
        // With no lines there is nothing to average, and the average line height is 0.0 rather
        // than an error.
        Assert.Equal(0.0, cpage.GetType().GetField("AverageLineHeight").GetValue(cpage));
    }

    [Fact]
    public void TheFieldSearchUsesTheTrainedValuePatternAndCase()
    {
        using (var h = new Host())
        {
            // the client's trainings: order number of creditor 4711 trained as ABC, either case
            Directory.CreateDirectory(Path.Combine(h.Root, "Config", "UserTables"));
            // The table schema declares which columns the CustomSearch row below may fill;
            // CLIENT_ID and MODE are given VarType 3.
            File.WriteAllText(Path.Combine(h.Root, "Config", "UserTables", "CustomSearch.xml"), "<UserTable><Column Name=\"CLIENT_ID\" VarType=\"3\"/><Column Name=\"CRED_ID\"/><Column Name=\"FIELD\"/><Column Name=\"MODE\" VarType=\"3\"/><Column Name=\"REGEXP\"/><Column Name=\"NOCASE\"/></UserTable>");
            // The row ties client, creditor 4711 and field OrderNo to the pattern "^abc$" with
            // NOCASE "1".
            h.Controller.Config.AddUserParameterTableRow("CustomSearch", new object[] { new object[] { "CLIENT_ID", h.Controller.Config.ClientId }, new object[] { "CRED_ID", "4711" },
                new object[] { "FIELD", "OrderNo" }, new object[] { "MODE", 0 }, new object[] { "REGEXP", "^abc$" }, new object[] { "NOCASE", "1" } });
            // The search-field engine is started before Connect, as the runtime orders it.
            h.StartSearchFields();
            Assert.Throws<ApplicationException>(() => new Context().Connect(h.Controller));   // no licence; Connect has reset the training before

            // the configured search: digits after "Order", case kept
            var sf = new CSearchField { TargetField = "OrderNo" };
            sf.KeyMatchParams.RegExp = "^Order$";
            sf.KeyMatchParams.MergeLength = 1;
            sf.ValueMatchParams.MergeLength = 1;
            sf.ValueMatchParams.RegExp = "^[0-9]+$";
            sf.ValueMatchParams.bNoCase = false;
            RID rid = new RIDClass { Name = "Invoice" };
            rid.Sheets.Create();
            ((IField)rid.Regions.Create("CreditorId", ERegionType.riField)).Value.Text = "4711";
            var orderNo = (IField)rid.Regions.Create("OrderNo", ERegionType.riField);
            // A bare level-0 page with no parent document is enough for the field finder.
            SuperDoc doc = new SuperDocClass { Id = Guid.NewGuid().ToString("N"), Level = 0 };   // one page
            doc.set_UserProperty("FFreeText", Host.FreeText(100, "Order ABC"));

            // what Reset and ExtractSearchField do after their licence checks
            typeof(Context).Assembly.GetType("DContextEngine.RegBase").GetMethod("Reset", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
            typeof(Context).Assembly.GetType("DContextEngine.ContextEnvironment").GetMethod("Init", BindingFlags.NonPublic | BindingFlags.Static, null, new[] { typeof(RID), typeof(SuperDoc) }, null).Invoke(null, new object[] { rid, doc });
            // The configured value pattern "^[0-9]+$" cannot match "ABC". The success and the
            // value "ABC" therefore come from the trained "^abc$" for creditor 4711, matched
            // without case.
            Assert.True(new FieldFinder(doc).SearchField(doc, rid, sf, null, true));
            Assert.Equal("ABC", orderNo.Value.Text);
        }
    }

    /// <summary>The verifier's component: shows the page and the field the user is on.</summary>
    class Verifier : System.Runtime.Remoting.Proxies.RealProxy, System.Runtime.Remoting.IRemotingTypeInfo
    {
        /// <summary>
        /// Set by the test after the proxy is attached, and read on every property call.
        /// </summary>
        public object Page, Field;
        public Verifier() : base(typeof(MarshalByRefObject)) { }
        public string TypeName { get; set; }
        /// <summary>
        /// Casts of the transparent proxy pass only for IVerifyCore.
        /// </summary>
        public bool CanCastTo(Type t, object o) { return t == typeof(Zendelor.Verify.Interop.IVerifyCore); }
        public override System.Runtime.Remoting.Messaging.IMessage Invoke(System.Runtime.Remoting.Messaging.IMessage msg)
        {
            var call = (System.Runtime.Remoting.Messaging.IMethodCallMessage)msg;
            // get_CurrentPage and get_CurrentRegion return the stored objects; every other call
            // returns null with no out arguments.
            return new System.Runtime.Remoting.Messaging.ReturnMessage(call.MethodName == "get_CurrentPage" ? Page : call.MethodName == "get_CurrentRegion" ? Field : null, null, 0, null, call);
        }
    }

    [Fact]
    public void APeekThatMustNotWriteKeepsTheFieldValue()
    {
        using (var h = new Host())
        {
            // The verifier profile points at the host's own store root, so both sides share one
            // store.
            using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Verify\CtxPeek\ConnectorProfile"))
                cp.SetValue("Root", h.Root);
            var verifier = new Verifier();
            // The transparent proxy, not the Verifier itself, is what the controller holds.
            h.Controller.Attach(@"Verify\CtxPeek", verifier.GetTransparentProxy());
            var ctx = new Context();
            Assert.Throws<ApplicationException>(() => ctx.Connect(h.Controller));   // no licence; the core is connected before
            var doc = Host.Document(Host.FreeText(100, "Invoice No 4711"));
            verifier.Page = ((Sheet)doc.Children[0].ClassData).FrontPage;
            RID rid = new RIDClass { Name = "Invoice" };
            var field = (IField)rid.Regions.Create("InvoiceNo", ERegionType.riField);
            field.Value.Text = "0815";
            verifier.Field = field;

            // In Host.FreeText, "Invoice" occupies x 100–238 and "No" 260–298, and "4711" starts
            // at x 320 on the line spanning y 100–130. The point (330, 110) therefore falls in the
            // "4" of "4711". The false argument is the no-write case, checked on the next line.
            Assert.Equal("4711", ctx.PeekFieldText(null, 330, 110, false).Value);   // the word under the click
            Assert.Equal("0815", field.Value.Text);
        }
    }
}
