namespace BRAROZO.X4D.CAT;
using global::System;
using global::System.Globalization;
#pragma warning disable 1591

// Members of the wrapper's managed half lost from the decompiled fragment, written from their callers.

public partial class OutputHub
{
  /// <summary>Reads a memory size such as "256MB", "1 GB", "512k" or "1048576" (bytes) into bytes.</summary>
  public static long MemStrToSize(string sMemSize)
  {
    string s = sMemSize.Trim().ToUpperInvariant();
    if (s.EndsWith("B")) s = s.Substring(0, s.Length - 1);
    long iUnit = 1;
    if (s.EndsWith("K")) iUnit = 1L << 10;
    else if (s.EndsWith("M")) iUnit = 1L << 20;
    else if (s.EndsWith("G")) iUnit = 1L << 30;
    if (iUnit != 1) s = s.Substring(0, s.Length - 1);
    return (long)(double.Parse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture) * iUnit);
  }
}
