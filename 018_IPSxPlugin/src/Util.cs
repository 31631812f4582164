/*
 * Converts three IDRS IHQC enums to and from text through two-column tables, where column 0 holds
 * the key name and column 1 a display label. ToString and Parse both treat a row's index as the
 * enum's integer value.
 */
using System;

namespace IPSxPlugin
{
  public class CompressionLevelEx
  {
    /// <summary>
    /// ToString indexes rows by the enum value, so a value beyond the last row throws
    /// IndexOutOfRangeException.
    /// </summary>
    private static readonly string[,] All = new string[,]
    {
      { "LevelI", "Level I" },
      { "LevelIIa", "Level IIa" },
      { "LevelIIb", "Level IIb" },
      { "LevelII", "Level III" }
    };

    public static string ToString(IDRSNET.CIhqcParameters.eCompressionLevel value)
    {
      return All[(int)value, 0];
    }

    /// <summary>
    /// A null text returns false and leaves value unchanged. Either column matches regardless of
    /// case, e.g. "level iia" matches row 1 and yields value 1. Otherwise Enum.TryParse accepts
    /// member names or numbers and sets value to its default on failure.
    /// </summary>
    public static bool Parse(string text, ref IDRSNET.CIhqcParameters.eCompressionLevel value)
    {
      if (text == null)
        return false;

      for (int i = 0; i < All.GetLength(0); i++)
      {
        if ((text.Equals(All[i,0], StringComparison.InvariantCultureIgnoreCase))
         || (text.Equals(All[i,1], StringComparison.InvariantCultureIgnoreCase)))
        {
          value = (IDRSNET.CIhqcParameters.eCompressionLevel)i;
          return true;
        }
      }

      return Enum.TryParse(text, true, out value);
    }
  }

  public class SegmentationModeEx
  {
    /// <summary>
    /// Rows are in enum order, so "Dual stream" parses to 2.
    /// </summary>
    private static readonly string[,] All = new string[,]
    {
      { "Color", "Color" },
      { "BitonalAndColor", "Bitonal and color" },
      { "DualStream", "Dual stream" }
    };

    public static string ToString(IDRSNET.CIhqcParameters.eSegmentationMode value)
    {
      return All[(int)value, 0];
    }

    /// <summary>
    /// Matches key or label ignoring case before falling back to Enum.TryParse; null text returns
    /// false.
    /// </summary>
    public static bool Parse(string text, ref IDRSNET.CIhqcParameters.eSegmentationMode value)
    {
      if (text == null)
        return false;

      for (int i = 0; i < All.GetLength(0); i++)
      {
        if ((text.Equals(All[i,0], StringComparison.InvariantCultureIgnoreCase))
         || (text.Equals(All[i,1], StringComparison.InvariantCultureIgnoreCase)))
        {
          value = (IDRSNET.CIhqcParameters.eSegmentationMode)i;
          return true;
        }
      }

      return Enum.TryParse(text, true, out value);
    }
  }

  public class QualityFactorEx
  {
    /// <summary>
    /// Nine rows in enum order, from index 0 for minimal size to index 8 for maximal quality.
    /// </summary>
    private static readonly string[,] All = new string[,]
    {
      { "MinimalSize", "Minimal size" },
      { "VerySmallSize", "Very small size" },
      { "SmallSize", "Small size" },
      { "FavorSizeOverQuality", "Favor size over quality" },
      { "Medium", "Medium" },
      { "FavorQualityOverSize", "Favor quality over size" },
      { "HighQuality", "High quality" },
      { "VeryHighQuality", "Very high quality" },
      { "MaximalQuality", "Maximum quality" }
    };

    public static string ToString(IDRSNET.CIhqcParameters.eQualityFactor value)
    {
      return All[(int)value, 0];
    }

    /// <summary>
    /// "Medium" matches row 4 and yields value 4; unmatched text is handed to Enum.TryParse.
    /// </summary>
    public static bool Parse(string text, ref IDRSNET.CIhqcParameters.eQualityFactor value)
    {
      if (text == null)
        return false;

      for (int i = 0; i < All.GetLength(0); i++)
      {
        if ((text.Equals(All[i,0], StringComparison.InvariantCultureIgnoreCase))
         || (text.Equals(All[i,1], StringComparison.InvariantCultureIgnoreCase)))
        {
          value = (IDRSNET.CIhqcParameters.eQualityFactor)i;
          return true;
        }
      }

      return Enum.TryParse(text, true, out value);
    }
  }
}
