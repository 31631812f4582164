/*
 * Round-trips the host's binary "Args" blob through PageRecognitionArgs. HostBlob writes a blob
 * with BinaryWriter and Deserialize reads it. A change is made through ReaderPars, and Serialize
 * followed by a fresh Deserialize shows the change travels back. Further cases check that an
 * assigned ReaderPar replaces the old entry and comes back with its step name trimmed. An empty
 * step name, indexing an emptied list and serializing after Dispose each raise
 * ApplicationException.
 */
using System;
using System.IO;
using BRAROZO.X4D.AnalyzeEvents;
using BRAROZO.X4D.RecoParameters;
using Xunit;

public class PageRecognitionArgsTests
{
    // the "Args" blob the host hands over: one reader, only document text, one line-removal step
    private static byte[] HostBlob()
    {
        // Fields are written in the order Deserialize reads them: ints through Write(int), and the
        // step name through Write(string), which puts a length prefix before the text.
        MemoryStream ms = new MemoryStream();
        BinaryWriter w = new BinaryWriter(ms);
        w.Write(1); w.Write(1);
        w.Write((int)DocumentTextMode.OnlyDocumentText); w.Write(1);
        w.Write((int)Preprocessing.VerticalLineRemoval); w.Write("lines");
        w.Flush();
        return ms.ToArray();
    }

    [Fact]
    public void ScriptChangesArgsAndTheyTravelBack()
    {
        byte[] changed;
        using (PageRecognitionArgs args = new PageRecognitionArgs())
        {
            args.Deserialize(HostBlob());
            args.ReaderPars[0].DocumentTextMode = DocumentTextMode.MixDocumentText;
            // Serialize runs inside the using block, before Dispose, because a disposed instance
            // throws on Serialize.
            changed = args.Serialize();
        }

        using (PageRecognitionArgs back = new PageRecognitionArgs())
        {
            // A fresh instance reads the changed bytes, so the asserts see only what crossed in
            // the blob.
            back.Deserialize(changed);
            Assert.Equal(1, back.ReaderPars.Count);
            ReaderPar reader = back.ReaderPars[0];
            Assert.Equal(DocumentTextMode.MixDocumentText, reader.DocumentTextMode);
            Assert.Equal("lines", reader.PreprocessingPars[0].Name);
            Assert.Equal(Preprocessing.VerticalLineRemoval, reader.PreprocessingPars[0].Preprocessing);
        }
    }

    [Fact]
    public void AssignedReaderReplacesTheOldOne()
    {
        using (PageRecognitionArgs args = new PageRecognitionArgs())
        {
            args.Deserialize(HostBlob());
            // The name has spaces on both sides, and the assert below expects "straighten", so the
            // name is trimmed on the way through.
            using (ReaderPar reader = new ReaderPar("  straighten ", ImagePreprocessing.Default))
            {
                // The reader is disposed as this block ends, yet its step is still expected after
                // the round trip below.
                args.ReaderPars[0] = reader;
            }
            args.Deserialize(args.Serialize());
            PreprocessingPar step = args.ReaderPars[0].PreprocessingPars[0];
            Assert.Equal("straighten", step.Name);
            // The cast compares numeric enum values, so ImagePreprocessing.Default must land on
            // the same Preprocessing value.
            Assert.Equal((Preprocessing)ImagePreprocessing.Default, step.Preprocessing);
        }
    }

    [Fact]
    public void EmptyNameIsRejected()
    {
        Exception e = Assert.Throws<ApplicationException>(() => new PreprocessingPar("", Preprocessing.Despeckle));
        Assert.Equal("Name must not be empty", e.Message);
    }

    [Fact]
    public void ClearEmptiesTheReadersAndIndexingFails()
    {
        using (PageRecognitionArgs args = new PageRecognitionArgs())
        {
            args.Deserialize(HostBlob());
            args.ReaderPars.Clear();
            Assert.Equal(0, args.ReaderPars.Count);
            // After Clear, index 0 is out of range, and the list reports that as
            // ApplicationException.
            Assert.Throws<ApplicationException>(() => args.ReaderPars[0]);
        }
    }

    [Fact]
    public void DisposedArgsCannotSerialize()
    {
        PageRecognitionArgs args = new PageRecognitionArgs();
        args.Dispose();
        Assert.Throws<ApplicationException>(() => args.Serialize());
    }
}
