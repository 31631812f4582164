internal partial class Module1
{
    /// <summary>
    /// Length comes from NarrowSize(aky(oRes)). When aky yields 0 the result is an empty array, not
    /// null, since both branches hand back the array already allocated.
    /// </summary>
    internal static unsafe BRAROZO.ALRITO.CAT.Internal.IntRange[] GetIntRanges(TextEngine.OffsetResult* oRes)
    {
      BRAROZO.ALRITO.CAT.Internal.IntRange[] oRangeArr = null;
      BRAROZO.ALRITO.CAT.Internal.IntRange[] lRangeArr = new BRAROZO.ALRITO.CAT.Internal.IntRange[(int) NarrowSize(aky(oRes))];
      if (aky(oRes) != 0U)
      {
        for (int index = 0; index < lRangeArr.Length; ++index)
        {
          // Each slot reads one int through the pointer akw returns for that index and one through
          // akx, so index 2 takes Beg from akw(oRes, 2).
          lRangeArr[index].Beg = *(int*) akw(oRes, (uint) index);
          lRangeArr[index].End = *(int*) akx(oRes, (uint) index);
        }
        oRangeArr = lRangeArr;
      }
      else
        oRangeArr = lRangeArr;
      return oRangeArr;
    }

    internal static unsafe void BuildSearchGeometry(TextEngine.Ftxt_SearchGeom* oGeom, uint uDirFlags, uint uDistN, uint uDistE, uint uDistS, uint uDistW, uint uAlign, uint uSkipFlags, uint uSearchFlags)
    {
      // aos runs before any bits are set, and every later step ORs into or masks the first int of
      // oGeom.
      aos(oGeom);
      if (((int) uDirFlags & 1) != 0)
        *(int*) oGeom |= 1;
      if (((int) uDirFlags & 2) != 0)
        *(int*) oGeom |= 2;
      if (((int) uDirFlags & 4) != 0)
        *(int*) oGeom |= 4;
      if (((int) uDirFlags & 8) != 0)
        *(int*) oGeom |= 8;
      if (((int) uDirFlags & 16) != 0)
        *(int*) oGeom |= 16;
      if (((int) uDirFlags & 32) != 0)
        *(int*) oGeom |= 32;
      if (((int) uDirFlags & 64) != 0)
        *(int*) oGeom |= 64;
      if (((int) uDirFlags & 128) != 0)
        *(int*) oGeom |= 128;
      aor(oGeom, uDistN);
      aoq(oGeom, uDistE);
      aop(oGeom, uDistS);
      aoo(oGeom, uDistW);
      *(int*) oGeom = *(int*) oGeom & -769 | ((int) uAlign & 3 & 3) << 8;
      // Skip bits 0–3 land on bits 10–13.
      if (((int) uSkipFlags & 1) != 0)
        *(int*) oGeom |= 1024;
      if (((int) uSkipFlags & 2) != 0)
        *(int*) oGeom |= 2048;
      if (((int) uSkipFlags & 4) != 0)
        *(int*) oGeom |= 4096;
      if (((int) uSkipFlags & 8) != 0)
        *(int*) oGeom |= 8192;
      // Search bits 0–2 go to bits 14–16, bit 8 (256) goes to bit 17, and any other bits are
      // dropped.
      if (((int) uSearchFlags & 1) != 0)
        *(int*) oGeom |= 16384;
      if (((int) uSearchFlags & 2) != 0)
        *(int*) oGeom |= 32768;
      if (((int) uSearchFlags & 4) != 0)
        *(int*) oGeom |= 65536;
      if (((int) uSearchFlags & 256) == 0)
        return;
      *(int*) oGeom |= 131072;
    }

    internal static unsafe void ForwardOutput(sbyte* s)
    {
      // With no output function set, s is never converted.
      if ((object) BRAROZO.ALRITO.CAT.OutputHub.GetOutputFct() == null)
        return;
      string str = BRAROZO.ALRITO.CAT.Internal.Util.Cvt(s);
      BRAROZO.ALRITO.CAT.OutputHub.GetOutputFct().Invoke(str);
    }
}
