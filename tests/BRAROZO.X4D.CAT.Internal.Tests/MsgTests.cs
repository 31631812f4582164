/*
 * Checks Msg's text builders. Exception and ExTxt combine method, class and reason into one
 * "failed. Reason:" message, or return the bare text. Fmt joins only non-empty parts, and Line
 * ends a line without doubling a newline already there. Assert throws only on false, and Trace
 * must return without throwing.
 */
using System;
using BRAROZO.X4D.CAT.Internal;
using Xunit;

public class MsgTests
{
    [Fact]
    public void ExceptionTextNamesMethodAndReason()
    {
        ApplicationException ex = Msg.Exception("Run", "Sets", "bad key");

        Assert.Equal("BRAROZO.X4D.CAT.Sets.Run failed. Reason: bad key", ex.Message);
    }

    [Fact]
    public void ExceptionTextWithoutMethodIsTheBareMessage()
    {
        Assert.Equal("bad key", Msg.Exception("bad key").Message);
        Assert.Equal("", Msg.ExTxt(null, "Sets", null));
    }

    [Fact]
    public void FmtJoinsOnlyNonEmptyPartsAndEndsTheLineOnce()
    {
        Assert.Equal("A.B: x" + Environment.NewLine, Msg.Fmt("A", "B", "x"));
        Assert.Equal("x" + Environment.NewLine, Msg.Fmt(null, "", "x"));
        Assert.Equal("y" + Environment.NewLine, Msg.Line("y" + Environment.NewLine));
    }

    [Fact]
    public void FailedAssertThrowsWithInfoAndMethod()
    {
        Msg.Assert(true, "never", "M");

        var ex = Assert.Throws<ApplicationException>(() => Msg.Assert(false, "index out of range", "Lookup"));
        Assert.Equal("assertion failure: index out of range in Lookup", ex.Message);
    }

    [Fact]
    public void TraceSwallowsTheMissingDebugMonitor()
    {
        Msg.Trace("Search", new InvalidOperationException("boom"));
    }
}
