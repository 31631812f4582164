/*
 * Computes pixel bounding boxes for character ranges within a line of recognized words, and loads
 * text, XML and file data embedded in the assembly. Page.FillBoundingBox gives each word its
 * character offset in a space-joined string, then maps a left and a right character offset onto
 * word boxes, estimating edges inside a word from its average character width. Resources builds
 * manifest names from a fixed prefix plus a file name. Its text properties read their resource
 * again on every access, and its template factories parse an XML resource into a new RID object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Reflection;
using Zendelor.DRID.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.LibDGraph2.Interop;

namespace DContextEngine.Finders
{
    internal static class Page
    {
        /// <summary>
        /// Copies the four edge coordinates of a recognition box into a new BoxClass, leaving the
        /// source box unchanged.
        /// </summary>
        internal static BoxClass RIDBox(IBox RecoBox)
        {
            BoxClass RIDBox = new BoxClass();
            RIDBox.Left = RecoBox.GetLeft();
            RIDBox.Top = RecoBox.GetTop();
            RIDBox.Right = RecoBox.GetRight();
            RIDBox.Bottom = RecoBox.GetBottom();
            return RIDBox;
        }

        /// <summary>
        /// Writes into FillBox the rectangle covering character offsets LeftWordIdx to RightWordIdx
        /// of the joined word text, and overwrites each word's Index with its offset along the way.
        /// </summary>
        internal static void FillBoundingBox(IRect FillBox, int LeftWordIdx, int RightWordIdx, List<WordItem> WordStrIdx)
        {
            IRect R;
            int C;
            double W;
            int Adjust;
            int PosInCombo = 0, ComboIndex;
            string ComboString = "";

            // Index becomes the word's start offset in the words joined by single spaces; for the
            // words "ab" and "cde" the offsets are 0 and 3.
            for (int i0 = 0; i0 < WordStrIdx.Count; i0++)
            {
                WordItem changeme = (WordItem)WordStrIdx[i0];
                changeme.Index = PosInCombo;
                ComboString = ComboString + changeme.Text + " ";
                PosInCombo = ComboString.Length;
            }

            PosInCombo = 0;
            // Finds the first word starting after LeftWordIdx; the word before it holds
            // LeftWordIdx, or the space just after it. Word 0 starts at offset 0, so the loop
            // never stops there when LeftWordIdx is zero or more, and only a negative offset
            // reaches the else branch.
            for (; PosInCombo < WordStrIdx.Count; PosInCombo++)
                if (WordStrIdx[PosInCombo].Index > LeftWordIdx)
                    break;
            if (PosInCombo > 0)
            {
                PosInCombo--;
                C = LeftWordIdx - WordStrIdx[PosInCombo].Index;
                R = WordStrIdx[PosInCombo].Box;
                W = R.Right - R.Left;
                // W becomes the word's average character width; an empty word has no characters to
                // divide by, so the width per character of the first non-empty word is used
                // instead.
                if (WordStrIdx[PosInCombo].Text.Length == 0)
                {
                    // Fallback for empty words (e.g. in the first line of a hOCR
                    // transposition, words are empty since only <code> blocks are
                    // transposed, but no actual char <span> blocks)
                    foreach (WordItem wi in WordStrIdx)
                    {
                        if (wi.Text.Length == 0)
                            continue;
                        else
                        {
                            W = (wi.Box.Right - wi.Box.Left) / wi.Text.Length;
                            break;
                        }
                    }
                }
                else
                    W /= WordStrIdx[PosInCombo].Text.Length;
                // Moves the left edge past the C characters before LeftWordIdx: for a box from 100
                // to 150 holding "hello", W is 10, and C = 2 gives round(19.5) = 20, so Left
                // becomes 120.
                Adjust = (int)System.Math.Round(W * C - 0.5, MidpointRounding.AwayFromZero);
            }
            else
            {
                R = WordStrIdx[PosInCombo].Box;
                Adjust = 0;
            }

            FillBox.Left = R.Left + Adjust;
            FillBox.Top = R.Top;
            FillBox.Bottom = R.Bottom;

            ComboIndex = PosInCombo;
            // Searching from the left word onward and then stepping back yields the last word
            // starting at or before RightWordIdx.
            for (; ComboIndex < WordStrIdx.Count; ComboIndex++)
                if (WordStrIdx[ComboIndex].Index > RightWordIdx)
                    break;
            ComboIndex--;
            R = WordStrIdx[ComboIndex].Box;
            // This check compares the word found by the search above; the branch runs when
            // RightWordIdx lies inside that word, so its right edge is trimmed.
            if (WordStrIdx[ComboIndex].Index + WordStrIdx[ComboIndex].Text.Length > RightWordIdx)
            {
                C = RightWordIdx - WordStrIdx[ComboIndex].Index;
                W = R.Right - R.Left;
                W /= WordStrIdx[ComboIndex].Text.Length;
                // Trims the characters after RightWordIdx: for "hello" spanning 100 to 150 at
                // offset 10, RightWordIdx 13 gives C = 3, Adjust = round(19.5) = 20 and Right =
                // 130.
                Adjust = (int)System.Math.Round(W * (WordStrIdx[ComboIndex].Text.Length - C) - 0.5, MidpointRounding.AwayFromZero);
            }
            else
                Adjust = 0;
            FillBox.Right = R.Right - Adjust;

            // Yes, we use the SIZE of the right-side fit-word as initial bottom of the
            // total bounding-box, and also use its TOP only if it has a real size.
            if (R.Right > 0)
                FillBox.Top = Math.Min(R.Top, FillBox.Top);
            FillBox.Bottom = Math.Max(R.Bottom, FillBox.Bottom);

            // Words strictly between the left and right words are merged whole, widening the box
            // in each direction.
            for (int i1 = PosInCombo + 1; i1 < ComboIndex; i1++)
            {
                WordItem changeme = (WordItem)WordStrIdx[i1];
                FillBox.Left = Math.Min(FillBox.Left, changeme.Box.Left);
                FillBox.Top = Math.Min(FillBox.Top, changeme.Box.Top);
                FillBox.Right = Math.Max(FillBox.Right, changeme.Box.Right);
                FillBox.Bottom = Math.Max(FillBox.Bottom, changeme.Box.Bottom);
            }
        }
    }

    internal static class Resources
    {
        private static Stream GetResourceStream(string embeddedFileName)
        {
            // The prefix is joined to the bare file name; GetManifestResourceStream returns null
            // when no embedded resource has that exact name.
            Assembly a = Assembly.GetCallingAssembly();
            return a.GetManifestResourceStream("DContextEngine.ContextFinder.Resources." + embeddedFileName);
        }

        private static string GetResourceString(string embeddedFileName)
        {
            Stream resourceStream = GetResourceStream(embeddedFileName);

            return (new StreamReader(resourceStream)).ReadToEnd();
        }

        /// <summary>
        /// Copies readStream into writeStream in 256-byte chunks until Read returns 0, then closes
        /// both streams, so neither can be used by the caller afterwards.
        /// </summary>
        private static void ReadWriteStream(Stream readStream, Stream writeStream)
        {
            int Length = 256;
            Byte[] buffer = new Byte[Length];
            int bytesRead = readStream.Read(buffer, 0, Length);

            // write the required bytes
            while (bytesRead > 0)
            {
                writeStream.Write(buffer, 0, bytesRead);
                bytesRead = readStream.Read(buffer, 0, Length);
            }
            readStream.Close();
            writeStream.Close();
        }

        internal static void CopyFileFromResource(string embeddedFileName, string Target)
        {
            Stream resourceStream = GetResourceStream(embeddedFileName);
            // FileMode.Create replaces any existing file at Target; ReadWriteStream closes this
            // stream when copying ends.
            FileStream dest = new FileStream(Target, FileMode.Create, FileAccess.Write);
            ReadWriteStream(resourceStream, dest);
        }

        /// <summary>
        /// Each access opens the resource and reads it to the end again, returning a new string
        /// every time.
        /// </summary>
        internal static string context
        {
            get { return GetResourceString("context.txt"); }
        }

        internal static string page001
        {
            get { return GetResourceString("page001.txt"); }
        }

        internal static string address_init
        {
            get { return GetResourceString("address_init.txt"); }
        }

        internal static string creditor_init
        {
            get { return GetResourceString("creditor_init.txt"); }
        }

        internal static string footer_init
        {
            get { return GetResourceString("footer_init.txt"); }
        }

        internal static string insuranceDE_init
        {
            get { return GetResourceString("insuranceDE_init.txt"); }
        }

        internal static string personal_init
        {
            get { return GetResourceString("personal_init.txt"); }
        }

        internal static string regexp_init
        {
            get { return GetResourceString("regexp_init.txt"); }
        }

        internal static string zorg_init
        {
            get { return GetResourceString("zorg_init.txt"); }
        }

        internal static RID CreateAddressTemplate()
        {
            return CreateResultTemplate("AddressTable.xml");
        }

        internal static RID CreateCreditorTemplate()
        {
            return CreateResultTemplate("CreditorTable.xml");
        }

        internal static RID CreatePersonalTemplate()
        {
            return CreateResultTemplate("PersonalTable.xml");
        }

        /// <summary>
        /// Reads the whole resource with one Read call into a buffer sized to the stream's length,
        /// then loads it as XML into a new RIDClass, so each call returns a separate object.
        /// </summary>
        internal static RID CreateResultTemplate(string RessourceName)
        {
            RID RID;
            Byte[] bytes;
            Stream resourceStream = GetResourceStream(RessourceName);
            bytes = new Byte[resourceStream.Length];
            resourceStream.Read(bytes, 0, (int)resourceStream.Length);
            RID = new RIDClass();
            ((IRID)RID).LoadFromBuffer(ref bytes, EPersistFormat.pfXML);
            return RID;
        }

    }

    /// <summary>
    /// Adds only a named type over Dictionary&lt;string, bool&gt;, mapping string keys to flags.
    /// </summary>
    public class BoolIndexer : Dictionary<string, bool>
    {
        public BoolIndexer() { }
    }
}
