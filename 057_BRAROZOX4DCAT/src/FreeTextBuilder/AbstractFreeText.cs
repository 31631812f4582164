/*
 * Converts between a list of pages (each holding recognition results of fuzzy strings and
 * characters, raw text line rectangles and barcode results) and the internal Pages structure that
 * does the actual serialization. Writing calls BuildPages to flatten the page list into a fresh
 * Pages object, then dumps it to a file, buffer or stream. Reading loads a Pages object and then
 * calls BuildDocument, which replaces this list's contents with one page per source page.
 * Character confidences and the error values stored by Pages are converted as error = 100 −
 * confidence in both directions.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Drawing;

namespace BRAROZO.X4D.CAT.FreeTextBuilder
{
  using Box = BRAROZO.X4D.CAT.Internal.Box;
  using Pages = BRAROZO.X4D.CAT.Internal.Pages;
  using Help = BRAROZO.X4D.CAT.Internal.Help;

  // .............................................................................
  public class AbstractFreeText : List<Page>
  {
    // ---------------------------------------------------------------------------
    // saving if out:
    // ---------------------------------------------------------------------------
    public void WriteToFile(string sFile)
    { Dump(sFile); }
    /// <summary>
    /// Returns the serialized bytes; the buffer is produced while the temporary Pages object is
    /// still alive.
    /// </summary>
    public byte[] WriteToBuffer()
    { return Dump(); }
    public void WriteToStream(Stream oStream)
    { Dump(oStream); }

    // ---------------------------------------------------------------------------
    // loading if out:
    // ---------------------------------------------------------------------------
    public void ReadFromFile(string sFile)
    { Load(sFile); }
    /// <summary>
    /// Like every Read method, this clears the list first and then rebuilds it from the loaded
    /// data.
    /// </summary>
    public void ReadFromBuffer(Byte[] oBuffer)
    { Load(oBuffer); }
    public void ReadFromStream(Stream oStream)
    { Load(oStream); }

    // ---------------------------------------------------------------------------
    // line computation:
    // ---------------------------------------------------------------------------
    public void ComputeRawLines()
    {
      // iterate all pages
      foreach (Page oPage in this)
        if (oPage != null)
          oPage.ComputeRawLines();
    }

    // ---------------------------------------------------------------------------
    // INTERNAL:
    // ---------------------------------------------------------------------------
    internal void BuildPages(Pages oDst)
    {
      // The destination is rebuilt from scratch, so anything already in it is discarded.
      oDst.Clear();

      // One Box instance is reused for every raw line and character rectangle below; its Rectangle
      // is overwritten before each use.
      Box oBox = new Box();

      // The page index is advanced before the null check, so it always equals the page's position
      // in this list; it is passed as the page argument to the flag, text structure, logo and
      // barcode calls.
      int iPageInd = -1;
      foreach (Page oPage in this)
      {
        iPageInd ++;
        // For a non-null page, RecomputeRawLines assigns each string a raw line and may append
        // lines for it. It returns the previous line count, and lines appended after that count
        // are removed again once the page has been written.
        if (oPage == null)
          continue;

        // page creation:
        int iFirstLine = oPage.RecomputeRawLines();
        // The page geometry is added before any recognition result of that page.
        oDst.AddPage(oPage.Width, oPage.Height, oPage.ResolutionX, oPage.ResolutionY, oPage.Rotation);

        if (oPage.RawLines == null)
          continue;

        // iterate over recognitions:
        foreach (RecoResult oReco in oPage)
        {
          if (oReco == null)
            continue;

          oDst.AddReco(oReco.RecoName);
          // The recognition index is looked up by name and is used when setting the per-line
          // document text flag.
          int iRecoInd = oDst.RecoIndex(oReco.RecoName);

          // prepare a lookup table from line index to FuzzyString list:
          List<FuzzyString>[] aySet = new List<FuzzyString>[oPage.RawLines.Count];

          // Phrases are bucketed by their raw line index; an index at or beyond the line count is
          // dropped, and lines without phrases keep a null bucket.
          foreach (FuzzyString oPhrase in oReco)
          {
            if (oPhrase == null)
              continue;
            if (oPhrase.RawLineIndex >= aySet.Length)
              continue;

            if (aySet[oPhrase.RawLineIndex] == null)
              aySet[oPhrase.RawLineIndex] = new List<FuzzyString>();

            aySet[oPhrase.RawLineIndex].Add(oPhrase);
          }

          // iterate over lines first:
          for (int iLineInd = 0; iLineInd < oPage.RawLines.Count; iLineInd ++)
          {
            // add line:
            Rectangle rcLine = oPage.RawLines[iLineInd];
            oBox.Rectangle = rcLine;
            // A raw line with an empty rectangle is skipped together with all its phrases.
            if (oBox.IsEmpty)
              continue;

            // Every raw line that is not empty is written, even when it has no phrases.
            oDst.AddRawLine(oBox, 0);

            if (aySet[iLineInd] == null)
              continue;

            // iterate over phrases and words:
            Box oPrevWordBox = null;
            // Phrases of a line are taken in the order they appear in the recognition result.
            foreach (FuzzyString oPhrase in aySet[iLineInd])
            {
              if (oPhrase == null)
                continue;
              if (oPhrase.RawLineIndex != iLineInd)
                continue; // should never happen really

              // characters in a phrase:
              Box oWordBox = new Box();
              oWordBox.Rectangle = oPhrase.BoundingBox;
              if (oPrevWordBox == null)
              {
                // Only the first phrase of a line decides the line's document text flag; flags of
                // later phrases are ignored.
                oDst.SetRawLineDocTextFlag(iPageInd, iRecoInd, iLineInd, oPhrase.DocTextFlag);
              }
              else
              {
                // we need to add a dummy space here, to make it work: [if we don't, we get 
                // a single word starting from that position]:
                oPrevWordBox.Init(oPrevWordBox.X1, oWordBox.Y0, Math.Max(oPrevWordBox.X1 - oWordBox.X0, 1), oWordBox.H);
                // The Init call above reuses the previous word box for the space. It starts at the
                // previous word's right edge, takes the current word's top and height, and its
                // third argument is max(prev.X1 − cur.X0, 1). For example, prev X1 = 120 and cur
                // X0 = 130 gives −10 and so 1, while overlapping words with prev X1 = 140 give 10.
                oDst.AddChar(oPrevWordBox, " ");
                // The inserted space gets a single alternative, itself, with error 0.
                oDst.AddAlt(" ", 0);
              }
              // The next phrase's separating space is built from this word's box.
              oPrevWordBox = oWordBox;

              foreach (FuzzyChar oChar in oPhrase)
              {
                oBox.Rectangle = oChar.BoundingBox;
                // A character without alternatives is written as U+E000 and gets no alternatives.
                if ((oChar.Alternatives == null) || oChar.Alternatives.Count == 0)
                  oDst.AddChar(oBox, "\uE000");
                else
                {
                  // A rejected character is written as U+E000 but keeps its alternatives.
                  // Otherwise Value yields the first alternative's value.
                  oDst.AddChar(oBox, oChar.IsRejected ? "\uE000" : oChar.Value);
                  foreach (CharAlternative oAlt in oChar.Alternatives)
                  {
                    // Confidence becomes error = 100 − confidence. For example, confidence 87
                    // gives error 13, 120 is clamped to 0, and any confidence of 0 or below (error
                    // of 100 or more) is not written.
                    int iErr = 100 - oAlt.Confidence;
                    if (iErr < 0)
                      iErr = 0;
                    else if (iErr >= 100)
                      continue;
                    oDst.AddAlt(oAlt.Value, iErr);
                  }
                }
              } // foreach char
            } // foreach phrase
          } // foreach line

          // create supplementary supporting structures:
          Help.SetTextStructs(oReco.TextStructures, oDst, iPageInd, oReco.RecoName);
          // Text structures and logos are stored per recognition and page after its characters.
          // After the last recognition, the raw lines appended by the recomputation are removed,
          // but the strings keep the line indices they were given.
          Help.SetLogos(oReco.Logos, oDst, iPageInd, oReco.RecoName);
        } // foreach reco

        // drop the raw lines added by the recomputation:
        oPage.RawLines.RemoveRange(iFirstLine, oPage.RawLines.Count - iFirstLine);

        // barcode results:
        if (oPage.BarcodeResults != null)
        {
          // Barcode sets are numbered from 0 within each page.
          int iBarRecoInd = 0;
          foreach (BarcodeResult oSet in oPage.BarcodeResults)
          {
            oDst.AddBarReco(iPageInd, iBarRecoInd, oSet.EngineId, oSet.DisplayNames);
            if (oSet.Barcodes != null)
            {
              foreach (Barcode oBar in oSet.Barcodes)
              {
                // Each barcode is copied into an internal item that carries the page index and its
                // own new Box.
                Internal.BarcodeItem oItem = new Internal.BarcodeItem();
                oItem.FullType = oBar.TypeName;
                oItem.Value = oBar.Value;
                oItem.Page = iPageInd;
                oItem.Box = new Box();
                oItem.Box.Rectangle = oBar.BoundingBox;
                oDst.AddBarcode(iPageInd, iBarRecoInd, oItem);
              }
              iBarRecoInd ++;
            }
          }
        }
      } // foreach page
    }
    // ---------------------------------------------------------------------------
    internal static Page BuildPage(Pages oSrc, int iPage)
    {
      // An out-of-range page index yields a page with default values, a null RawLines and no
      // recognition results.
      Page oPage = new Page();

      if (iPage >= oSrc.PageCount())
        return oPage;

      // global page stuff
      oPage.ResolutionX = oSrc.ResX   (iPage);
      oPage.ResolutionY = oSrc.ResY   (iPage);
      oPage.Width       = oSrc.Width  (iPage);
      oPage.Height      = oSrc.Height (iPage);
      oPage.Rotation    = oSrc.Rotation(iPage);

      // building raw lines
      oPage.RawLines    = new List<Rectangle>();

      // iterate over recognitions:
      for (int iRecoInd = 0; iRecoInd < oSrc.RecoCount(); iRecoInd ++)
      {
        // A recognition with no raw lines on this page is skipped and produces no RecoResult.
        int iLineCount = oSrc.RawLineCount(iRecoInd, iPage);
        if (iLineCount == 0)
          continue;

        RecoResult oReco  = new RecoResult();
        oReco.RecoName    = oSrc.RecoName(iRecoInd);

        for (int i = 0; i < iLineCount; i ++) // add a missing line
          if (i == oPage.RawLines.Count)
          {
            Box oBox = oSrc.RawLineBox(iRecoInd, iPage, i);
            oPage.RawLines.Add(oBox.Rectangle);
          }

        // recording the lists for raw lines
        for (int iLineInd = 0, iLineCount2 = oSrc.LineCount(iRecoInd, iPage); iLineInd < iLineCount2; iLineInd ++)
        {
          // The merge state is reset for each line, so strings never merge across lines.
          Box oCurStringBox = new Box();
          int iPrevEnd = 0;
          bool bIsValid = false;

          foreach (int iSegInd in oSrc.LineSegArr(iRecoInd, iPage, iLineInd))
          {
            FuzzyString oString = new FuzzyString();

            Box oSegmentBox = oSrc.SegBox(iRecoInd, iPage, iSegInd);
            int iSegBeg = oSrc.SegBeg(iRecoInd, iPage, iSegInd);
            // A segment merges into the previous string when its left edge is at most one pixel
            // past the previous box's right edge and its first character index equals the previous
            // segment's end. With previous X1 = 200 ending at 14, a segment at X0 = 201 starting
            // at 14 merges, but one at X0 = 203 does not.
            int iSegEnd = oSrc.SegEnd(iRecoInd, iPage, iSegInd);

            // check if we need to merge with the previous structure:
            if (bIsValid && oSegmentBox.X0 <= oCurStringBox.X1 + 1 && iSegBeg == iPrevEnd)
            {
              // merge boxes:
              oSegmentBox.Swallow(oCurStringBox);
              // wipe out one on the lists:
              oString = oReco[oReco.Count-1];
              // The popped string is added again at the end with this segment's characters
              // appended, so the merged text keeps its character order.
              oReco.RemoveAt(oReco.Count-1);
            }

            // set the new bounding box:
            oString.BoundingBox = oSegmentBox.Rectangle;
            // The raw line index comes from the segment's first character; for a merged string,
            // the latest segment decides it.
            int iRawLineIndex = oSrc.RawLineIndex(iRecoInd, iPage, iSegBeg);
            oString.RawLineIndex = iRawLineIndex;
            oString.DocTextFlag = oSrc.GetRawLineDocTextFlag(iRecoInd, iPage, iRawLineIndex);

            // update the cached variables:
            bIsValid = true;
            oCurStringBox = oSegmentBox;
            iPrevEnd = iSegEnd;

            // get the individual characters:
            for (; iSegBeg < iSegEnd; iSegBeg ++)
            {
              FuzzyChar oCharData = new FuzzyChar();
              oCharData.BoundingBox = oSrc.ChrBox(iRecoInd, iPage, iSegBeg).Rectangle;
              oCharData.IsRejected  = oSrc.ChrRejected(iRecoInd, iPage, iSegBeg);
              int iSize = oSrc.ChrSize(iRecoInd, iPage, iSegBeg);
              for (int iAlt = 0; iAlt < iSize; iAlt ++)
              {
                CharAlternative oCharAlternative = new CharAlternative();
                oCharAlternative.Value = oSrc.ChrAlt(iRecoInd, iPage, iSegBeg, iAlt);
                // This is the inverse of the conversion in BuildPages, so an error of 13 is read
                // as confidence 87 and is written back as 13.
                oCharAlternative.Confidence = 100 - (int)oSrc.ChrAltErr(iRecoInd, iPage, iSegBeg, iAlt);
                oCharData.Alternatives.Add(oCharAlternative);
              } // for all alternatives
              
              oString.Add(oCharData);
            } // for all characters inside a segment

            // finally, record the string:
            oReco.Add(oString);

          } // for all segments covered by raw line [BRAROZO interface]
        } // for all raw lines

        // recording text structures:
        oReco.TextStructures = Help.GetTextStructs(oSrc, iPage, oReco.RecoName);
        // Text structures and logos are looked up by page and recognition name.
        oReco.Logos = Help.GetLogos(oSrc, iPage, oReco.RecoName);

        // commit reco result
        oPage.Add(oReco);

      } // for all reconitions

      // barcode results:
      List<FreeText.BarcodeResult> BarReco = Help.GetBarRecos(oSrc, iPage);
      // BarcodeResults stays null unless at least one barcode set is returned.
      if (BarReco != null && BarReco.Count > 0)
      {
        oPage.BarcodeResults = new List<BarcodeResult>();
        foreach (FreeText.BarcodeResult oSet in BarReco)
        {
          BarcodeResult oLL = new BarcodeResult();
          oLL.EngineId = oSet.EngineId;
          oLL.DisplayNames = oSet.DisplayNames;
          if (oSet.Barcodes != null)
          {
            List<Barcode> oList = new List<Barcode>();
            foreach (FreeText.Barcode oBar in oSet.Barcodes)
            {
              Barcode oClient = new Barcode();
              oClient.TypeName = oBar.TypeName;
              oClient.Value = oBar.Value;
              oClient.BoundingBox = oBar.BoundingBox;
              oList.Add(oClient);
            }
            oLL.Barcodes = oList.ToArray();
            // A set whose Barcodes array is null is not added to the page.
            oPage.BarcodeResults.Add(oLL);
          }
        }
      }

      // return built page:
      return oPage;
    } // BuildPage
    // ---------------------------------------------------------------------------
    internal void BuildDocument(Pages oSrc)
    {
      // Existing pages are dropped before loading.
      Clear();

      for (int iPage = 0; iPage < oSrc.PageCount(); iPage ++)
      {
        // Each source page becomes exactly one list entry, so list positions match source page
        // indices.
        Page oPageData    = BuildPage(oSrc, iPage);
        Add(oPageData);
      } // for all pages
    } // BuildDocument
    // ---------------------------------------------------------------------------
    // FILE ACCESS:
    // ---------------------------------------------------------------------------
    private void Load(string sFile)
    { 
      // The Pages object is disposed when the using block ends, after BuildDocument has copied its
      // data into this list.
      using (Pages oPages = new Pages())
      {
        oPages.LoadFromFile(sFile);
        BuildDocument(oPages);
      }
    }
    // ---------------------------------------------------------------------------
    private void Load(byte[] oBuf)
    {
      using (Pages oPages = new Pages())
      {
        oPages.LoadFromBuffer(oBuf);
        BuildDocument(oPages);
      }
    }
    // ---------------------------------------------------------------------------
    private void Load(Stream oStream)
    {
      using (Pages oPages = new Pages())
      {
        oPages.Load(oStream);
        BuildDocument(oPages);
      }
    }
    // ---------------------------------------------------------------------------
    private void Dump(string sFile)
    {
      string sDir = Path.GetDirectoryName(sFile);
      // A bare file name has no directory part, so nothing is created for it; a missing parent
      // directory is created before the dump.
      if (!string.IsNullOrEmpty(sDir) && !Directory.Exists(sDir))
      {
        Directory.CreateDirectory(sDir);
      }

      using (Pages oPages = new Pages())
      {
        // The Pages object is filled from this list before it is dumped.
        BuildPages(oPages);
        oPages.DumpToFile(sFile);
      }
    }
    // ---------------------------------------------------------------------------
    private byte[] Dump()
    {
      using (Pages oPages = new Pages())
      {
        BuildPages(oPages);
        return oPages.DumpToBuffer();
      }
    }
    // ---------------------------------------------------------------------------
    private void Dump(Stream oStream)
    {
      using (Pages oPages = new Pages())
      {
        BuildPages(oPages);
        oPages.Dump(oStream);
      }
    }
  } // class AbstractFreeText
}
