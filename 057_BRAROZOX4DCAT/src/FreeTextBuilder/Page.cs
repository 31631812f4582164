/*
 * Defines the page model that the builder reads and writes: a page is a list of recognition
 * results plus geometry, raw text line rectangles and barcode sets. A recognition result is a list
 * of fuzzy strings, each a list of fuzzy characters whose alternatives carry values and
 * confidences. RecomputeRawLines links strings to raw line rectangles through each string's
 * RawLineIndex, adding lines where none fits. Character text is read through the first alternative
 * and turned into a reject symbol when the character is rejected or when confidence thresholds
 * fail.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace BRAROZO.X4D.CAT.FreeTextBuilder
{
  using Box = BRAROZO.X4D.CAT.Internal.Box;

  // ---------------------------------------------------------------------------
  public class Page : List<RecoResult>
  {
    // ---------------------------------------------------------------------------
    // public properties
    public int ResolutionX { get; set; }
    public int ResolutionY { get; set; }
    public int Width { get; set; }
    public int Height { get; set; }
    public double Rotation { get; set; }
    /// <summary>
    /// Raw line rectangles are indexed by FuzzyString.RawLineIndex.
    /// </summary>
    public List<Rectangle> RawLines { get; set; }

    // ---------------------------------------------------------------------------
    // legacy method:
    public void ComputeRawLines () { RecomputeRawLines (); }

  // ---------------------------------------------------------------------------
    // public properties
    public List<BarcodeResult> BarcodeResults { get; set; }
    // ---------------------------------------------------------------------------
  private static bool IsContainedIn
    (
    Rectangle oSmallBox,
    Rectangle oBigBox
    )
    {
      // Edges count as inside, so a box sharing a border with the big box is contained.
      return
        oSmallBox.X >= oBigBox.X &&
        oSmallBox.Y >= oBigBox.Y &&
        oSmallBox.X + oSmallBox.Width <= oBigBox.X + oBigBox.Width &&
        oSmallBox.Y + oSmallBox.Height <= oBigBox.Y + oBigBox.Height;
    }
    // ---------------------------------------------------------------------------
    private static bool Check
    (
    Rectangle oSmallBox,
    Rectangle oBigBox,
    bool bStrict
    )
    {
      // Identical rectangles always match, even zero-sized ones that IntersectsWith would reject.
      if (oSmallBox == oBigBox)
        return true;

      // Lines that existed before the recomputation need full containment; lines added during it
      // only need an intersection.
      if (bStrict)
        return IsContainedIn(oSmallBox, oBigBox);
      else
        return oSmallBox.IntersectsWith(oBigBox);
    }

    // ---------------------------------------------------------------------------
    // line computation:
    // ---------------------------------------------------------------------------
    internal int RecomputeRawLines()
    {
      // Only strings whose index is at or beyond the original line count are reassigned; a
      // negative index is left unchanged.
      if (RawLines == null)
        RawLines = new List<Rectangle>();

      // iterate all recos
      int iRawLineCount = RawLines.Count;
      foreach (RecoResult oReco in this)
        if (oReco != null)
          // iterate all strings inside a reco
          foreach (FuzzyString oString in oReco)
            if (oString != null)
              if (oString.RawLineIndex >= iRawLineCount)
              {
                Rectangle rcStringBox = oString.BoundingBox;
                int i = 0;
                for (; i < RawLines.Count; i ++)
                  if (Check(rcStringBox, RawLines[i], i < iRawLineCount))
                  {
                    oString.RawLineIndex = i;
                    break;
                  }
                if (i == RawLines.Count)
                {
                  // No line matched, so the string's own box becomes a new line at the end.
                  RawLines.Add(rcStringBox);
                  oString.RawLineIndex = i;
                }
              }

      // Callers use this count to remove the appended lines afterwards.
      return iRawLineCount;
    }
  }

  // ---------------------------------------------------------------------------
  public class RecoResult : List<FuzzyString>
  {
    public string RecoName { get; set; }
    /// <summary>
    /// Text structures and logos are stored per recognition, next to its strings.
    /// </summary>
    public TextStructureSet TextStructures { get; set; }
    public List<Logo> Logos { get; set; }
  }

  // ---------------------------------------------------------------------------
  public class FuzzyString : List<FuzzyChar>
  {
    // ---------------------------------------------------------------------------
    // special property:
    public Rectangle BoundingBox
    {
      // The getter returns a box set through the setter; otherwise it returns the union of the
      // character boxes, recomputed on each call.
      get { return GetBox().Rectangle; }
      set { SetBox(value); }
    }
    // ---------------------------------------------------------------------------
    // legacy methods:
    public override string ToString()
    {
      // Each character's Value is concatenated, so rejected characters appear as the reject
      // symbol.
      string sResult = "";
      foreach (FuzzyChar c in this)
        sResult += c.Value;
      return sResult;
    }
    // ---------------------------------------------------------------------------
    public string ToString (int iMinConf)
    {
      // Each character applies only the minimum confidence test.
      string sResult = "";
      foreach (FuzzyChar c in this)
        sResult += c.ToString(iMinConf);
      return sResult;
    }
    // ---------------------------------------------------------------------------
    public string ToString (int iMinConf, int iMinDist)
    {
      // Each character applies both the confidence and the margin tests.
      string sResult = "";
      foreach (FuzzyChar c in this)
        sResult += c.ToString(iMinConf, iMinDist);
      return sResult;
    }
   
    // ---------------------------------------------------------------------------
    // private members:
    // ---------------------------------------------------------------------------
    private Box _oBox;

    // ---------------------------------------------------------------------------
    // public properties
    public int RawLineIndex { get; set; }
    public bool DocTextFlag { get; set; }

    // ---------------------------------------------------------------------------
    internal Box GetBox()
    {
      if (_oBox != null)
        return _oBox;

      Box oResult = new Box();
      Box oCurChar = new Box();

      foreach (FuzzyChar oChar in this)
      {
        oCurChar.Rectangle = oChar.BoundingBox;
        oResult.Swallow(oCurChar);
      }

      // The computed union is not stored, so characters added later are included on the next call.
      return oResult;
    }
    private void SetBox(Rectangle oRect)
    {
      // Once set, this box overrides the union of the character boxes.
      _oBox = new Box();
      _oBox.Rectangle = oRect;
    }
    private void SetFromString(Rectangle oRect, string sVal)
    {
      // commit the rectangle as bounding box:
      SetBox(oRect);

      // An empty value keeps the box but adds no characters.
      if (sVal.Length == 0)
        return; // we don't seem to have any values

      // now we need to decompose the value into pieces:
      using (BRAROZO.X4D.CAT.Internal.Ftxt oFtxt = new BRAROZO.X4D.CAT.Internal.Ftxt())
      {
        oFtxt.Init(sVal);

        int Size = oFtxt.Size();
        for (int i = 0; i < Size; i ++)
        {
          FuzzyChar oChar = new FuzzyChar();

          oChar.BoundingBox = oFtxt.ChrBox(i).Rectangle;
          oChar.IsRejected = oFtxt.ChrRejected(i);
          var chrSize = oFtxt.ChrSize(i);

          for (int j = 0; j < chrSize; j++)
          {
            // Narrow alternatives come as integers and are converted to strings; their confidence
            // stays at the default of 0.
            int chrNth = oFtxt.ChrNth(i, j);
            CharAlternative alt = new CharAlternative();
            alt.Value = Internal.Aux.IntToString(chrNth);
            oChar.Alternatives.Add(alt);
          } // foreach (alt)

          // Multi-unit alternatives are appended after the narrow ones.
          var bigaltsz = oFtxt.BigAlts(i);
          for (int j = 0; j < bigaltsz; j++)
          {
            var rval = oFtxt.BigAlt(i, j);
            var alt = new CharAlternative();
            alt.Value = rval;
            oChar.Alternatives.Add(alt);
          }

          Add(oChar);
        } // foreach (Char)
      }
    }
  }

  // ---------------------------------------------------------------------------
  public class FuzzyChar
  {
    public FuzzyChar()
    {
      // Alternatives start as an empty list, so a new character has no first alternative.
      Alternatives = new List<CharAlternative>();
    }

    public bool IsRejected { get; set; }
    public Rectangle BoundingBox { get; set; }
    public List<CharAlternative> Alternatives { get; set; }

    public int Confidence
    {
      set
      {
        if (Alternatives == null)
          Alternatives = new List<CharAlternative>();

        if (Alternatives.Count == 0)
          Alternatives.Add(new CharAlternative());
        // The confidence is stored on the first alternative, which is created if missing.
        Alternatives[0].Confidence = value;
      }

      get
      {
        // A character without alternatives reports confidence 0.
        if (Alternatives == null || Alternatives.Count == 0)
          return 0;

        return Alternatives[0].Confidence;
      }
    }

    public string Value
    {
      set
      {
        if (string.IsNullOrEmpty(value))
        {
          // Setting an empty value only marks the character as rejected and leaves its
          // alternatives as they are.
          IsRejected = true;
          return;
        }

        IsRejected = false;
        if (Alternatives == null)
          Alternatives = new List<CharAlternative>();

        if (Alternatives.Count == 0)
        {
          Alternatives.Add(new CharAlternative());
          // A first alternative created here starts at confidence 100; an existing one keeps its
          // confidence and only its value is overwritten.
          Alternatives[0].Confidence = 100;
        }

        Alternatives[0].Value = value;
      }

      get
      {
        // Reading Value goes through ToString, so a rejected character reads as the reject symbol.
        return ToString();
      }
    }

    public override string ToString()
    {
      // A rejected character, or one without alternatives, yields the reject symbol.
      if (!IsRejected && Alternatives != null && Alternatives.Count != 0)
        return Alternatives[0].Value;
      else
        return FreeText.FreeText.RejectSymbol.ToString();
    }
    public string ToString(int iMinConf)
    {
      // This overload ignores IsRejected and only tests the first alternative's confidence.
      if (Alternatives == null || Alternatives.Count == 0 || Alternatives[0].Confidence < iMinConf)
        return FreeText.FreeText.RejectSymbol;
      else
        return Alternatives[0].Value;
    }
    public string ToString(int iMinConf, int iMinDist)
    {
      if (Alternatives == null || Alternatives.Count == 0)
        return FreeText.FreeText.RejectSymbol;

      if (Alternatives[0].Confidence < iMinConf)
        return FreeText.FreeText.RejectSymbol;

      // For example, with confidences 80 and 75, iMinConf 60 and iMinDist 10, the margin of 5 is
      // below 10, so the reject symbol is returned.
      if (Alternatives.Count > 1)
        if (Alternatives[0].Confidence - Alternatives[1].Confidence < iMinDist)
          return FreeText.FreeText.RejectSymbol;

      return Alternatives[0].Value;
    }
  }

  // ---------------------------------------------------------------------------
  public class CharAlternative
  {
    public string Value { get; set; }
    public int Confidence { get; set; }

    /// <summary>
    /// Sets both fields in one call.
    /// </summary>
    public void Init(string sValue, int iConfidence)
    {
      Value = sValue;
      Confidence = iConfidence;
    }
    public override string ToString()
    {
      return Value;
    }
  }

  // ---------------------------------------------------------------------------
  public class Barcode
  {
    public string TypeName { get; set; }
    public string Value { get; set; }
    public Rectangle BoundingBox { get; set; }
    /// <summary>
    /// A barcode prints as its decoded value.
    /// </summary>
    public override string ToString()
    {
      return Value;
    }
  }
}
