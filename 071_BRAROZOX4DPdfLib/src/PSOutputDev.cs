/*
 * Turns PDF drawing operations into PostScript text: axial and radial shading fills, clipping,
 * text strings, images, Type 3 glyph setup, PostScript XObjects, and the document start that init
 * writes. Every method writes through writePS, writePSChar or writePSFmt, so all output goes
 * either to outputFunc with outputStream or, while t3String is non-null, into that string buffer.
 * The shading methods turn the user clip box into a parameter range, write it as PostScript
 * definitions and end with a call to axialSH or radialSH. In the psLevel2Sep and psLevel3Sep
 * levels, shadings are limited to DeviceCMYK and image and colour output takes separate paths.
 * init must run before any other write, because it sets outputFunc, outputStream, level and the
 * font and paper tables.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using GlobalMembersMemCheck;
using GlobalNamespace;
using GlobalNamespace2;
using GlobalNamespace3;
using GlobalNamespace4;
using GlobalNamespace5;

#pragma warning disable CA1819

namespace BRAROZO.X4D.PdfLib;

internal partial class PSOutputDev : OutputDev
{
    //------------------------------------------------------------------------
    // PSOutputDev
    //------------------------------------------------------------------------

    public override bool axialShadedFill(GfxState state, GfxAxialShading shading)
    {
        // Covers only the clip box, not the whole axis: each corner is projected onto the axis,
        // the parameter range is widened or clamped by the extend flags, and the result goes to
        // axialSH.
        double xMinA, yMinA, xMaxA, yMaxA;
        double x0A, y0A, x1A, y1A;
        double dxA, dyA, mul;
        double tMin, tMax, t, t0, t1;
        int i;

        // In separation levels, a non-CMYK shading returns false before anything is written. A
        // CMYK one sets all four process-colour bits. Those bits only build up in processColors;
        // nothing here clears them.
        if (level == GlobalParams.PSLevel.psLevel2Sep ||
            level == GlobalParams.PSLevel.psLevel3Sep)
        {
            // non-CMYK color spaces are not handled
            if (shading.getColorSpace().getMode() != GfxColorSpaceMode.csDeviceCMYK)
            {
                return false;
            }

            processColors |= psProcessCyan | psProcessMagenta | psProcessYellow | psProcessBlack;
        }

        // get the clip region bbox
        state.getUserClipBBox(out xMinA, out yMinA, out xMaxA, out yMaxA);

        // get the coords
        shading.getCoords(out x0A, out y0A, out x1A, out y1A);
        dxA = x1A - x0A;
        dyA = y1A - y0A;
        // An axis shorter than 0.01 in both x and y is treated as handled and draws nothing. This
        // also keeps mul from dividing by a length near zero.
        if (Math.Abs(dxA) < 0.01 && Math.Abs(dyA) < 0.01)
        {
            return true;
        }
        // mul is the inverse of the squared axis length. So ((px - x0) * dx + (py - y0) * dy) *
        // mul gives 0 at (x0,y0) and 1 at (x1,y1). Example: for an axis from (0,0) to (10,0), mul
        // is 0.01, and a corner at x = 25 projects to t = 2.5.
        mul = 1 / (dxA * dxA + dyA * dyA);

        // Compute tMin and tMax.
        tMin = tMax = ((xMinA - x0A) * dxA + (yMinA - y0A) * dyA) * mul;
        // The first corner sets both tMin and tMax, so each later corner can only lower one or
        // raise the other, which is why else-if is enough. The four projections bound the range
        // needed to cover the whole clip box.
        t = ((xMinA - x0A) * dxA + (yMaxA - y0A) * dyA) * mul;
        if (t < tMin)
        {
            tMin = t;
        }
        else if (t > tMax)
        {
            tMax = t;
        }
        t = ((xMaxA - x0A) * dxA + (yMinA - y0A) * dyA) * mul;
        if (t < tMin)
        {
            tMin = t;
        }
        else if (t > tMax)
        {
            tMax = t;
        }
        t = ((xMaxA - x0A) * dxA + (yMaxA - y0A) * dyA) * mul;
        if (t < tMin)
        {
            tMin = t;
        }
        else if (t > tMax)
        {
            tMax = t;
        }
        // Without Extend0, nothing is painted before the start point, so a negative tMin is
        // clamped to 0. Example: -0.5 becomes 0. Extend1 clamps tMax to 1 the same way.
        if (tMin < 0 && !shading.getExtend0())
        {
            tMin = 0;
        }
        if (tMax > 1 && !shading.getExtend1())
        {
            tMax = 1;
        }

        // get the function domain
        t0 = shading.getDomain0();
        t1 = shading.getDomain1();

        // The {0:0.######} format prints at most six decimals and drops trailing zeros, so 2.0
        // becomes "2" and 1.25 stays "1.25". These definitions are written just before the axialSH
        // call at the end.
        writePSFmt("/t0 {0:0.######} def\n", t0);
        writePSFmt("/t1 {0:0.######} def\n", t1);
        writePSFmt("/dt {0:0.######} def\n", t1 - t0);
        writePSFmt("/x0 {0:0.######} def\n", x0A);
        writePSFmt("/y0 {0:0.######} def\n", y0A);
        writePSFmt("/dx {0:0.######} def\n", x1A - x0A);
        writePSFmt("/x1 {0:0.######} def\n", x1A);
        writePSFmt("/y1 {0:0.######} def\n", y1A);
        writePSFmt("/dy {0:0.######} def\n", y1A - y0A);
        writePSFmt("/xMin {0:0.######} def\n", xMinA);
        writePSFmt("/yMin {0:0.######} def\n", yMinA);
        writePSFmt("/xMax {0:0.######} def\n", xMaxA);
        writePSFmt("/yMax {0:0.######} def\n", yMaxA);
        // n is the number of colour components in the shading's colour space.
        writePSFmt("/n {0:d} def\n", shading.getColorSpace().getNComps());
        // With one function, func is the converted function itself. With several, each function
        // gives one component. The procedure dups the input t for every function but the last,
        // runs the function, then exchs so t is back on top. Trace for two functions: t → t t → t
        // c0 → c0 t → c0 c1, so components come out in order.
        if (shading.getNFuncs() == 1)
        {
            writePS("/func ");
            cvtFunction(shading.getFunc(0));
            writePS("def\n");
        }
        else
        {
            writePS("/func {\n");
            for (i = 0; i < shading.getNFuncs(); ++i)
            {
                if (i < shading.getNFuncs() - 1)
                {
                    writePS("dup\n");
                }
                cvtFunction(shading.getFunc(i));
                writePS("exec\n");
                if (i < shading.getNFuncs() - 1)
                {
                    writePS("exch\n");
                }
            }
            writePS("} def\n");
        }
        // tMin and tMax are the parameter range worked out above; the trailing 0 is passed as a
        // literal.
        writePSFmt("{0:0.######} {1:0.######} 0 axialSH\n", tMin, tMax);

        return true;
    }

    /// <summary>
    /// Works out whether one circle encloses the other, the tangent arc angles a1 and a2, and an s
    /// range that covers the clip box. It writes these for radialSH, then paints the extended areas
    /// of enclosed circles by hand.
    /// </summary>
    public override bool radialShadedFill(GfxState state, GfxRadialShading shading)
    {
        double xMinA, yMinA, xMaxA, yMaxA;
        double x0A, y0A, r0A, x1A, y1A, r1A;
        double t0, t1, t;
        double sMin, sMax;
        double sx0, sy0, temp;
        double d, theta, alpha, a1, a2;
        double sx1, sx2, sy1, sy2, sr, sr2;
        bool haveSx1, haveSx2, haveSy1, haveSy2, haveSr;
        bool haveSMin, haveSMax;
        bool enclosed;
        int i;

        if (level == GlobalParams.PSLevel.psLevel2Sep ||
            level == GlobalParams.PSLevel.psLevel3Sep)
        {
            // non-CMYK color spaces are not handled
            if (shading.getColorSpace().getMode() != GfxColorSpaceMode.csDeviceCMYK)
            {
                return false;
            }

            processColors |= psProcessCyan | psProcessMagenta | psProcessYellow | psProcessBlack;
        }

        shading.getCoords(out x0A, out y0A, out r0A, out x1A, out y1A, out r1A);

        // get the function domain
        t0 = shading.getDomain0();
        t1 = shading.getDomain1();

        // check whether one circle encloses the other
        d = Math.Sqrt((x1A - x0A) * (x1A - x0A) + (y1A - y0A) * (y1A - y0A));
        // Concentric circles (d = 0) are treated as enclosed. Equal radii give parallel tangent
        // lines, so theta is 0.
        if (d == 0)
        {
            enclosed = true;
            theta = 0;
        }
        else if (r1A - r0A == 0)
        {
            enclosed = false;
            theta = 0;
        }
        else if (Math.Abs(r1A - r0A) >= d)
        {
            enclosed = true;
            theta = 0;
        }
        else
        {
            enclosed = false;
            theta = Math.Asin((r1A - r0A) / d);
        }
        if (enclosed)
        {
            // Enclosed circles use the whole circle, 0 to 360 degrees.
            a1 = 0;
            a2 = 360;
        }
        else
        {
            // The angles are converted to degrees and a2 is raised by 360 until it is at least a1.
            // Example: equal circles on the x axis give alpha = 0 and theta = 0, so a1 = 90, a2 =
            // -90 → 270, which is the half circle facing away from the other centre.
            alpha = Math.Atan2(y1A - y0A, x1A - x0A);
            a1 = 180 / Math.PI * (alpha + theta) + 90;
            a2 = 180 / Math.PI * (alpha - theta) - 90;
            while (a2 < a1)
            {
                a2 += 360;
            }
        }

        // get the clip region bbox
        state.getUserClipBBox(out xMinA, out yMinA, out xMaxA, out yMaxA);

        // Compute sMin and sMax.
        if (enclosed)
        {
            // For enclosed circles the s range stays fixed at 0..1. The extended areas are filled
            // by the explicit circle paints after radialSH.
            sMin = 0;
            sMax = 1;
        }
        else
        {
            // The circle's right edge moves linearly from x0+r0 to x1+r1. sx1 is the s at which
            // that edge reaches xMin, and sx2 is the s at which the left edge x-r reaches xMax;
            // sy1 and sy2 do the same on y. When a denominator is no larger than 0.000001, its
            // have-flag is false and the value is not used.
            haveSx1 = Math.Abs(x1A + r1A - (x0A + r0A)) > 0.000001;
            if (haveSx1)
            {
                sx1 = (xMinA - (x0A + r0A)) / (x1A + r1A - (x0A + r0A));
            }
            else
            {
                sx1 = 0;
            }
            haveSx2 = Math.Abs(x1A - r1A - (x0A - r0A)) > 0.000001;
            if (haveSx2)
            {
                sx2 = (xMaxA - (x0A - r0A)) / (x1A - r1A - (x0A - r0A));
            }
            else
            {
                sx2 = 0;
            }
            haveSy1 = Math.Abs(y1A + r1A - (y0A + r0A)) > 0.000001;
            if (haveSy1)
            {
                sy1 = (yMinA - (y0A + r0A)) / (y1A + r1A - (y0A + r0A));
            }
            else
            {
                sy1 = 0;
            }
            haveSy2 = Math.Abs(y1A - r1A - (y0A - r0A)) > 0.000001;
            if (haveSy2)
            {
                sy2 = (yMaxA - (y0A - r0A)) / (y1A - r1A - (y0A - r0A));
            }
            else
            {
                sy2 = 0;
            }
            haveSr = Math.Abs(r1A - r0A) > 0.000001;
            if (haveSr)
            {
                // sr is the s at which the interpolated radius r0 + s*dr reaches zero. sr2 is the
                // s at which the radius equals the clip box diagonal. Example: r0=10, r1=20 and a
                // diagonal of 50 give sr = -1 and sr2 = 4.
                sr = -r0A / (r1A - r0A);
                sr2 = (Math.Sqrt((xMaxA - xMinA) * (xMaxA - xMinA) +
                                 (yMaxA - yMinA) * (yMaxA - yMinA)) - r0A) /
                      (r1A - r0A);
            }
            else
            {
                sr = 0;
                sr2 = 0;
            }

            // Backward extension starts at 0. Among the negative candidates for the direction the
            // circles move, it keeps the largest, so it stops at the first s where the circle
            // leaves the clip box on x or y, or its radius shrinks to zero.
            if (shading.getExtend0())
            {
                sMin = 0;
                haveSMin = false;
                if (x0A < x1A && haveSx1 && sx1 < 0)
                {
                    sMin = sx1;
                    haveSMin = true;
                }
                else if (x0A > x1A)
                {
                    if (haveSx2 && sx2 < 0)
                    {
                        sMin = sx2;
                        haveSMin = true;
                    }
                }
                if (y0A < y1A && haveSy1 && sy1 < 0)
                {
                    if (!haveSMin || sy1 > sMin)
                    {
                        sMin = sy1;
                        haveSMin = true;
                    }
                }
                else if (y0A > y1A)
                {
                    if (haveSy2 && sy2 < 0)
                    {
                        if (!haveSMin || sy2 > sMin)
                        {
                            sMin = sy2;
                            haveSMin = true;
                        }
                    }
                }
                if (haveSr && sr < 0 && (!haveSMin || sr > sMin))
                {
                    sMin = sr;
                }
            }
            else
            {
                sMin = 0;
            }
            // Forward extension mirrors this: among the candidates above 1 it keeps the smallest,
            // ending where the circle first clears the clip box or the radius reaches the
            // diagonal.
            if (shading.getExtend1())
            {
                sMax = 1;
                haveSMax = false;
                if (x1A < x0A && haveSx1 && sx1 > 1)
                {
                    sMax = sx1;
                    haveSMax = true;
                }
                else if (x1A > x0A)
                {
                    if (haveSx2 && sx2 > 1)
                    {
                        sMax = sx2;
                        haveSMax = true;
                    }
                }
                if (y1A < y0A && haveSy1 && sy1 > 1)
                {
                    if (!haveSMax || sy1 < sMax)
                    {
                        sMax = sy1;
                        haveSMax = true;
                    }
                }
                else if (y1A > y0A)
                {
                    if (haveSy2 && sy2 > 1)
                    {
                        if (!haveSMax || sy2 < sMax)
                        {
                            sMax = sy2;
                            haveSMax = true;
                        }
                    }
                }
                if (haveSr && sr2 > 1 && (!haveSMax || sr2 < sMax))
                {
                    sMax = sr2;
                }
            }
            else
            {
                sMax = 1;
            }
        }

        writePSFmt("/x0 {0:0.######} def\n", x0A);
        writePSFmt("/x1 {0:0.######} def\n", x1A);
        writePSFmt("/dx {0:0.######} def\n", x1A - x0A);
        writePSFmt("/y0 {0:0.######} def\n", y0A);
        writePSFmt("/y1 {0:0.######} def\n", y1A);
        writePSFmt("/dy {0:0.######} def\n", y1A - y0A);
        writePSFmt("/r0 {0:0.######} def\n", r0A);
        writePSFmt("/r1 {0:0.######} def\n", r1A);
        writePSFmt("/dr {0:0.######} def\n", r1A - r0A);
        writePSFmt("/t0 {0:0.######} def\n", t0);
        writePSFmt("/t1 {0:0.######} def\n", t1);
        writePSFmt("/dt {0:0.######} def\n", t1 - t0);
        writePSFmt("/n {0:d} def\n", shading.getColorSpace().getNComps());
        // A string is not IFormattable, so the :s specifier is ignored and the literal word true
        // or false is written as is.
        writePSFmt("/encl {0:s} def\n", enclosed ? "true" : "false");
        writePSFmt("/a1 {0:0.######} def\n", a1);
        writePSFmt("/a2 {0:0.######} def\n", a2);
        if (shading.getNFuncs() == 1)
        {
            writePS("/func ");
            cvtFunction(shading.getFunc(0));
            writePS("def\n");
        }
        else
        {
            writePS("/func {\n");
            for (i = 0; i < shading.getNFuncs(); ++i)
            {
                if (i < shading.getNFuncs() - 1)
                {
                    writePS("dup\n");
                }
                cvtFunction(shading.getFunc(i));
                writePS("exec\n");
                if (i < shading.getNFuncs() - 1)
                {
                    writePS("exch\n");
                }
            }
            writePS("} def\n");
        }
        // The function setup matches axialShadedFill. sMin and sMax are the s range worked out
        // above, and the trailing 0 is passed as a literal.
        writePSFmt("{0:0.######} {1:0.######} 0 radialSH\n", sMin, sMax);

        // When the smaller circle's end is extended, its disc is filled with that end's colour.
        // The condition picks circle 0 with t0 when r0 <= r1, and circle 1 with t1 otherwise.
        if (enclosed)
        {
            if ((shading.getExtend0() && r0A <= r1A) || (shading.getExtend1() && r1A < r0A))
            {
                if (r0A <= r1A)
                {
                    t = t0;
                    temp = r0A;
                    sx0 = x0A;
                    sy0 = y0A;
                }
                else
                {
                    t = t1;
                    temp = r1A;
                    sx0 = x1A;
                    sy0 = y1A;
                }
                // In separation levels the radialCol result is unpacked with aload pop and set
                // with k. Other levels pass it straight to sc.
                if (level == GlobalParams.PSLevel.psLevel2Sep ||
                    level == GlobalParams.PSLevel.psLevel3Sep)
                {
                    writePSFmt("{0:0.######} radialCol aload pop k\n", t);
                }
                else
                {
                    writePSFmt("{0:0.######} radialCol sc\n", t);
                }
                // arc 0 360 draws the full circle, h closes it, and f* fills it with the even-odd
                // rule.
                writePSFmt("{0:0.######} {1:0.######} {2:0.######} 0 360 arc h f*\n",
                           sx0, sy0, temp);
            }
            // When the larger circle's end is extended, the area outside that circle up to the
            // clip box is filled. The circle and the clip rectangle go into one path, and the
            // even-odd fill leaves the disc as a hole.
            if ((shading.getExtend0() && r0A > r1A) || (shading.getExtend1() && r1A >= r0A))
            {
                if (r0A > r1A)
                {
                    t = t0;
                    temp = r0A;
                    sx0 = x0A;
                    sy0 = y0A;
                }
                else
                {
                    t = t1;
                    temp = r1A;
                    sx0 = x1A;
                    sy0 = y1A;
                }
                if (level == GlobalParams.PSLevel.psLevel2Sep ||
                    level == GlobalParams.PSLevel.psLevel3Sep)
                {
                    writePSFmt("{0:0.######} radialCol aload pop k\n", t);
                }
                else
                {
                    writePSFmt("{0:0.######} radialCol sc\n", t);
                }
                writePSFmt("{0:0.######} {1:0.######} {2:0.######} 0 360 arc h\n",
                           sx0, sy0, temp);
                writePSFmt("{0:0.######} {1:0.######} m {2:0.######} {3:0.######} l {4:0.######} {5:0.######} l {6:0.######} {7:0.######} l h f*\n",
                           xMinA, yMinA, xMinA, yMaxA, xMaxA, yMaxA, xMaxA, yMinA);
            }
        }

        return true;
    }

    /// <summary>
    /// The current path is written first, then W, W* or Ws picks a nonzero, even-odd or stroke-path
    /// clip.
    /// </summary>
    public override void clip(GfxState state)
    {
        doPath(state.getPath());
        writePS("W\n");
    }

    public override void eoClip(GfxState state)
    {
        doPath(state.getPath());
        writePS("W*\n");
    }

    public override void clipToStrokePath(GfxState state)
    {
        doPath(state.getPath());
        writePS("Ws\n");
    }

    //------------------------------------------------------------------------
    // text drawing
    //------------------------------------------------------------------------

    public override void drawString(GfxState state, byte[] s)
    {
        // Walks the string with getNextChar and collects output bytes in codeBuf and per-character
        // x/y advances in dx, then writes one string, an advance array and Tj. Render mode 3
        // (invisible), an empty string or no current font returns with no output.
        GfxFont font;
        int wMode;
        int[] codeToGID;
        double[] dx;
        int n, nChars, nBytes, uLen, w1, i;
        double x, y, w, h;
        UnicodeMap uMap;
        int[] uBuf = new int[8];
        byte[] uBuf2 = new byte[8];

        // check for invisible text -- this is used by Acrobat Capture
        if (state.getRender() == 3)
        {
            return;
        }

        if (s.Length == 0)
        {
            return;
        }
        if ((font = state.getFont()) == null)
        {
            return;
        }
        wMode = font.WMode;

        // look up the font's encoding or glyph mapping
        uMap = null;
        codeToGID = null;
        int fontInfoLen;
        // CID fonts look up font16Enc by object number and generation. If a match has a null enc,
        // the method returns without drawing. If no entry matches, uMap stays null and raw
        // two-byte codes are written. 8-bit fonts take codeToGID from the matching font8Info
        // entry, if there is one.
        if (font.isCIDFont())
        {
            for (fontInfoLen = 0; fontInfoLen < font16EncLen; ++fontInfoLen)
            {
                if (font.ID.num == font16Enc[fontInfoLen].fontID.num &&
                    font.ID.gen == font16Enc[fontInfoLen].fontID.gen)
                {
                    if (font16Enc[fontInfoLen].enc == null)
                    {
                        return;
                    }
                    uMap = GlobalParams.globalParams.getUnicodeMap(font16Enc[fontInfoLen].enc);
                    break;
                }
            }
        }
        else
        {
            for (fontInfoLen = 0; fontInfoLen < font8InfoLen; ++fontInfoLen)
            {
                if (font.ID.num == font8Info[fontInfoLen].fontID.num &&
                    font.ID.gen == font8Info[fontInfoLen].fontID.gen)
                {
                    codeToGID = font8Info[fontInfoLen].codeToGID;
                    break;
                }
            }
        }

        // n counts the emitted codes, i is the byte offset into s, and length is the number of
        // bytes left.
        n = 0;
        i = 0;
        int length = s.Length;
        List<byte> codeBuf = new List<byte>();
        // dx holds an x,y pair per emitted code. It starts with 8 pairs for CID fonts and grows as
        // needed, and with one pair per input byte for 8-bit fonts.
        nChars = font.isCIDFont() ? 8 : s.Length;
        dx = new double[2 * nChars];
        while (length > 0)
        {
            uLen = font.getNextChar(s, i, length, out int code, uBuf, uBuf.Length, out nBytes, out x,
                                    out y, out w, out h);
            // The advance is scaled by the font size. Character spacing goes on y in vertical mode
            // and on x otherwise. Word spacing is added only for a one-byte space code. Horizontal
            // scaling is applied to x in both modes.
            x *= state.getFontSize();
            y *= state.getFontSize();
            if (wMode != 0)
            {
                y += state.getCharSpace();
                if (uLen == 1 && s[i] == ' ')
                {
                    y += state.getWordSpace();
                }
            }
            else
            {
                x += state.getCharSpace();
                if (uLen == 1 && s[i] == ' ')
                {
                    x += state.getWordSpace();
                }
            }
            x *= state.getHorizScaling();
            if (font.isCIDFont())
            {
                if (uMap != null)
                {
                    // nChars doubles until the new entries fit. Example: with nChars=8, n=7 and
                    // nBytes=3 it becomes 16, and dx grows to 32 slots.
                    if (n + nBytes > nChars)
                    {
                        do nChars *= 2;
                        while (n + nBytes > nChars);
                        Array.Resize(ref dx, 2 * nChars);
                    }
                    for (int k = 0; k < nBytes; k++)
                    {
                        // Each value in uBuf is re-encoded through uMap, and the resulting bytes
                        // are appended to codeBuf. Each of the nBytes entries gets its own dx pair
                        // with the same full x,y advance.
                        w1 = uMap.mapUnicode(uBuf[k], uBuf2, uBuf2.Length);
                        for (int j = 0; j < w1; j++)
                        {
                            codeBuf.Add(uBuf2[j]);
                        }

                        dx[2 * n] = x;
                        dx[2 * n + 1] = y;
                        ++n;
                    }
                }
                else
                {
                    // Without a Unicode map the code is written as two big-endian bytes. Example:
                    // 0x1234 becomes 0x12 then 0x34.
                    if (n + 1 > nChars)
                    {
                        nChars *= 2;
                        Array.Resize(ref dx, 2 * nChars);
                    }
                    codeBuf.Add((byte)((code >> 8) & 0xff));
                    codeBuf.Add((byte)(code & 0xff));
                    dx[2 * n] = x;
                    dx[2 * n + 1] = y;
                    n++;
                }
            }
            else if (codeToGID == null || codeToGID[code] >= 0)
            {
                // For 8-bit fonts a code is kept when there is no GID table or its GID is not
                // negative. Dropped codes add no advance, and only the low byte is written.
                codeBuf.Add((byte)code);
                dx[2 * n] = x;
                dx[2 * n + 1] = y;
                n++;
            }
            i += uLen;
            length -= uLen;
        }

        // If every code was dropped, nothing is written. Otherwise the advances go out one number
        // per line between brackets, before Tj.
        if (n > 0)
        {
            writePSString(codeBuf.ToArray());
            writePS("\n[");
            for (i = 0; i < 2 * n; ++i)
            {
                if (i > 0)
                {
                    writePS("\n");
                }
                writePSFmt("{0:0.######}", dx[i]);
            }
            writePS("] Tj\n");
        }

        // clipping render modes
        if ((state.getRender() & 4) != 0)
        {
            // Render modes with bit 4 set are clipping modes. The flag stays set until
            // endTextObject writes Tclip.
            haveTextClip = true;
        }
    }

    public override void endTextObject(GfxState state)
    {
        // Tclip is written at most once per text object, and the flag is reset for the next one.
        if (haveTextClip)
        {
            writePS("Tclip\n");
            haveTextClip = false;
        }
    }

    public override void drawImageMask(GfxState state, PdfObject @ref, MyStream str,
                              int width, int height,
                              bool invert, bool inlineImg)
    {
        int len;

        // A mask has 1 bit per pixel, with each row padded to whole bytes. Example: width 10 and
        // height 5 give 5 * 2 = 10 bytes. No colour map is passed, and the dispatch is on output
        // level.
        len = height * ((width + 7) / 8);
        switch (level)
        {
            case GlobalParams.PSLevel.psLevel1:
            case GlobalParams.PSLevel.psLevel1Sep:
                doImageL1(@ref, null, invert, inlineImg, str, width, height, len);
                break;
            case GlobalParams.PSLevel.psLevel2:
            case GlobalParams.PSLevel.psLevel2Sep:
                doImageL2(@ref, null, invert, inlineImg, str,
                          width, height, len, null, null, 0, 0, false);
                break;
            case GlobalParams.PSLevel.psLevel3:
            case GlobalParams.PSLevel.psLevel3Sep:
                doImageL3(@ref, null, invert, inlineImg, str,
                          width, height, len, null, null, 0, 0, false);
                break;
        }
    }

    public override void drawImage(GfxState state, PdfObject @ref, MyStream str,
                          int width, int height, GfxImageColorMap colorMap,
                          int[] maskColors, bool inlineImg)
    {
        int len;

        // Bytes per row are width × components × bits, rounded up to whole bytes. Example: width 3
        // in 8-bit RGB gives 72 bits = 9 bytes, times height.
        len = height * ((width * colorMap.getNumPixelComps() *
                         colorMap.getBits() + 7) / 8);
        switch (level)
        {
            case GlobalParams.PSLevel.psLevel1:
                doImageL1(@ref, colorMap, false, inlineImg, str, width, height, len);
                break;
            case GlobalParams.PSLevel.psLevel1Sep:
                doImageL1Sep(colorMap, false, inlineImg, str, width, height, len);
                break;
            case GlobalParams.PSLevel.psLevel2:
            case GlobalParams.PSLevel.psLevel2Sep:
                doImageL2(@ref, colorMap, false, inlineImg, str,
                          width, height, len, maskColors, null, 0, 0, false);
                break;
            case GlobalParams.PSLevel.psLevel3:
            case GlobalParams.PSLevel.psLevel3Sep:
                // The base stream position is saved before doImageL3 reads the data and is
                // restored afterwards.
                int savePos = str.getBaseStream().getSaved();
                if (str is DCTStream)
                {
                    DCTStream dct = (DCTStream)str;
                    dct.reset();
                    List<byte> codeBuf = null;
                    // When the decoded JPEG size differs from the requested width and height, the
                    // raw JPEG bytes are copied and the height and width are overwritten in each
                    // frame header.
                    if (dct.getWidth() != width || dct.getHeight() != height)
                    {
                        // the image is resized: rewrite the frame dimensions
                        // in the encoded data
                        codeBuf = new List<byte>();
                        int ch;
                        MyStream rawData = dct.getRawStream();
                        rawData.reset();
                        // getChar returns -1 at the end of the stream. Any byte that is not part
                        // of a frame marker is copied unchanged.
                        while ((ch = rawData.getChar()) != -1)
                        {
                            if ((ch & 0xFF) == 0xFF)
                            {
                                codeBuf.Add((byte)(ch & 0xFF));
                                ch = rawData.getChar();
                                switch (ch & 0xFF)
                                {
                                    // After the 0xFF and frame-type bytes, the 2-byte segment
                                    // length and 1-byte precision are copied. The old 2-byte
                                    // height and 2-byte width are skipped and replaced big-endian.
                                    // Example: a height of 300 is written as 0x01, 0x2C.
                                    case 0xC0: // Baseline DCT frame
                                    case 0xC1: // Extended sequential DCT frame
                                    case 0xC2: // Progressive DCT frame
                                        codeBuf.Add((byte)(ch & 0xff));
                                        for (int i1 = 0; i1 < 3; i1++)
                                        {
                                            ch = rawData.getChar();
                                            codeBuf.Add((byte)(ch & 0xff));
                                        }

                                        rawData.getChar();
                                        rawData.getChar();
                                        codeBuf.Add((byte)((height >> 8) & 0xff));
                                        codeBuf.Add((byte)(height & 0xff));
                                        rawData.getChar();
                                        rawData.getChar();
                                        codeBuf.Add((byte)((width >> 8) & 0xff));
                                        codeBuf.Add((byte)(width & 0xff));
                                        break;

                                    default:
                                        codeBuf.Add((byte)(ch & 0xff));
                                        break;
                                }
                            }
                            else
                            {
                                codeBuf.Add((byte)(ch & 0xff));
                            }
                        }

                        // The rewritten bytes are wrapped in a MemStream and a new DCTStream and
                        // drawn in place of str. break then skips the generic doImageL3 call
                        // below.
                        MyStream cstr = new MemStream(codeBuf.ToArray(), 0, codeBuf.Count,
                                                      new PdfObject());
                        cstr = new DCTStream(cstr, -1);
                        doImageL3(@ref, colorMap, false, inlineImg, cstr,
                                  width, height, len, maskColors, null, 0, 0, false);
                        str.getBaseStream().setPos(savePos);
                        break;
                    }
                }

                doImageL3(@ref, colorMap, false, inlineImg, str,
                          width, height, len, maskColors, null, 0, 0, false);
                // reset the stream
                str.getBaseStream().setPos(savePos);
                break;
        }
        // Drawing any image clears t3Cacheable, which type3D1 sets to true.
        t3Cacheable = false;
    }

    public override void drawMaskedImage(GfxState state, PdfObject @ref, MyStream str,
                                int width, int height,
                                GfxImageColorMap colorMap,
                                MyStream maskStr, int maskWidth, int maskHeight,
                                bool maskInvert)
    {
        int len;

        // Level 1 and level 1 separation output ignore the mask stream. Only levels 2 and 3
        // receive maskStr and its size and invert flag.
        len = height * ((width * colorMap.getNumPixelComps() *
                         colorMap.getBits() + 7) / 8);
        switch (level)
        {
            case GlobalParams.PSLevel.psLevel1:
                doImageL1(@ref, colorMap, false, false, str,
                          width, height, len);
                break;
            case GlobalParams.PSLevel.psLevel1Sep:
                doImageL1Sep(colorMap, false, false, str, width, height, len);
                break;
            case GlobalParams.PSLevel.psLevel2:
            case GlobalParams.PSLevel.psLevel2Sep:
                doImageL2(@ref, colorMap, false, false, str,
                          width, height, len, null, maskStr,
                          maskWidth, maskHeight, maskInvert);

                break;
            case GlobalParams.PSLevel.psLevel3:
            case GlobalParams.PSLevel.psLevel3Sep:
                doImageL3(@ref, colorMap, false, false, str,
                          width, height, len, null, maskStr,
                          maskWidth, maskHeight, maskInvert);
                break;
        }
        t3Cacheable = false;
    }

    public override void type3D0(GfxState state, double wx, double wy)
    {
        // The width is declared with setcharwidth and a q is written. t3NeedsRestore records that
        // this q is open.
        writePSFmt("{0:0.######} {1:0.######} setcharwidth\n", wx, wy);
        writePS("q\n");
        t3NeedsRestore = true;
    }

    public override void type3D1(GfxState state, double wx, double wy,
                        double llx, double lly, double urx, double ury)
    {
        // The glyph width and bounding box are kept in the t3 fields. Setting t3String to an empty
        // string sends all later writePS, writePSChar and writePSFmt output into that buffer
        // instead of the output stream.
        t3WX = wx;
        t3WY = wy;
        t3LLX = llx;
        t3LLY = lly;
        t3URX = urx;
        t3URY = ury;
        t3String = "";
        writePS("q\n");
        t3FillColorOnly = true;
        t3Cacheable = true;
        t3NeedsRestore = true;
    }

    //------------------------------------------------------------------------
    // XObject operators
    //------------------------------------------------------------------------

    public override void drawForm(PdfObject.Ref id) => writePSFmt("f_{0:d}_{1:d}\n", id.num, id.gen);

    public override void psXObject(MyStream psStream, MyStream level1Stream)
    {
        int c;

        // Level 1 outputs use level1Stream when one is given, and psStream otherwise. The stream
        // is copied one character at a time and then closed.
        var stream = (level == GlobalParams.PSLevel.psLevel1 || level == GlobalParams.PSLevel.psLevel1Sep) && level1Stream != null ? level1Stream : psStream;
        stream.reset();
        while ((c = stream.getChar()) != -1)
        {
            writePSChar((char)c);
        }
        stream.close();
    }

    /// <summary>
    /// These setters only store values. init starts them at tx0=ty0=-1, xScale0=yScale0=0,
    /// rotate0=-1 and a clip of 0,0,-1,-1.
    /// </summary>
    public void setOffset(double x, double y)
    {
        tx0 = x;
        ty0 = y;
    }

    public void setScale(double x, double y)
    {
        xScale0 = x;
        yScale0 = y;
    }

    public void setRotate(int rotateA) => rotate0 = rotateA;

    public void setClip(double llx, double lly, double urx, double ury)
    {
        clipLLX0 = llx;
        clipLLY0 = lly;
        clipURX0 = urx;
        clipURY0 = ury;
    }

    /// <summary>
    /// The underlay and overlay setters store a callback with its data; nothing here invokes them.
    /// </summary>
    public void setUnderlayCbk(PSOutputDev.cbkDelegate cbk, object data)
    {
        underlayCbk = cbk;
        underlayCbkData = data;
    }

    public void setOverlayCbk(PSOutputDev.cbkDelegate cbk, IntPtr data)
    {
        overlayCbk = cbk;
        overlayCbkData = data;
    }

    public void writePSChar(char c)
    {
        // While t3String is non-null, the character is appended to it. Otherwise it is sent to
        // outputFunc as a one-character string.
        if (t3String != null)
        {
            t3String += c;
        }
        else
        {
            string psString = "";
            psString += c;
            outputFunc(outputStream, psString);
        }
    }

    public void writePS(string s)
    {
        if (t3String != null)
        {
            t3String += s;
        }
        else
        {
            outputFunc(outputStream, s);
        }
    }

    public void writePSFmt(string fmt, params object[] args)
    {
        if (t3String != null)
        {
            // Formatting uses the invariant culture, so decimals always use '.', for example 0.5
            // and never 0,5, which PostScript needs.
            t3String += string.Format(CultureInfo.InvariantCulture, fmt, args);
        }
        else
        {
            string s = string.Format(CultureInfo.InvariantCulture, fmt, args);
            outputFunc(outputStream, s);
        }
    }

    /// <summary>
    /// Encoding.ASCII turns any non-ASCII character into '?' before escaping.
    /// </summary>
    public void writePSString(string s) => writePSString(Encoding.ASCII.GetBytes(s));

    public void writePSString(byte[] s)
    {
        int i;
        int n, c;

        // c counts output columns, starting at 1 for the '('. When it reaches 64, a
        // backslash-newline is inserted, which PostScript drops inside strings, and the count
        // restarts at 0.
        writePSChar('(');
        c = 1;
        for (i = 0, n = s.Length; n != 0; ++i, --n)
        {
            // kind of ugly -- Distiller has trouble with \n at end of line?
            if (c >= 64)
            {
                writePSChar('\\');
                writePSChar('\n');
                c = 0;
            }
            // Parentheses and backslashes are escaped with a backslash. Bytes below 0x20 or at
            // 0x80 and above become three-digit octal, so 0x0A becomes \012 and 0xFF becomes \377.
            if (s[i] == '(' || s[i] == ')' || s[i] == '\\')
            {
                writePSChar('\\');
                writePSChar((char)s[i]);
                c += 2;
            }
            else if (s[i] < 0x20 || s[i] >= 0x80)
            {
                writePS($"\\{Convert.ToString(s[i], 8).PadLeft(3, '0')}");
                c += 4;
            }
            else
            {
                writePSChar((char)s[i]);
                ++c;
            }
        }
        writePSChar(')');
    }

    public void writePSName(string s) => writePSName(Encoding.ASCII.GetBytes(s));

    public void writePSName(byte[] s)
    {
        // quote special chars
        foreach (byte ss in s)
        {
            char c = (char)ss;
            // Whitespace, control, non-ASCII and PostScript delimiter characters are written as #
            // with two hex digits, so a space becomes #20 and '/' becomes #2f. No leading slash is
            // written here.
            if (c <= 0x20 || c >= 0x7f || c == '(' || c == ')' || c == '<' ||
                c == '>' || c == '[' || c == ']' || c == '{' || c == '}' ||
                c == '/' || c == '%')
            {
                writePSFmt("#{0:x2}", c & 0xff);
            }
            else
            {
                writePSChar(c);
            }
        }
    }

    private void init(GlobalMembersFoFiBase.FoFiOutputFunc outputFuncA, Stream outputStreamA, PSFileType fileTypeA,
                      PDFDoc docA, int firstPage, int lastPage,
                      PSOutMode modeA, int imgLLXA,
                      int imgLLYA, int imgURXA, int imgURYA, bool manualCtrlA)
    {
        // Sets up all output state. Unless manualCtrl is set, it also writes the header, the
        // procset and the document setup. It must run before any other write, because outputFunc
        // and outputStream are set here.
        ok = true;
        outputFunc = outputFuncA;
        outputStream = outputStreamA;
        fileType = fileTypeA;
        doc = docA;
        xref = doc.getXRef();
        var catalog = doc.getCatalog();
        level = GlobalParams.globalParams.getPSLevel();
        mode = modeA;
        paperWidth = GlobalParams.globalParams.getPSPaperWidth();
        paperHeight = GlobalParams.globalParams.getPSPaperHeight();
        imgLLX = imgLLXA;
        imgLLY = imgLLYA;
        imgURX = imgURXA;
        imgURY = imgURYA;
        // An imageable area of all zeros is replaced by the one from the global parameters.
        if (imgLLX == 0 && imgURX == 0 && imgLLY == 0 && imgURY == 0)
        {
            GlobalParams.globalParams.getPSImageableArea(out imgLLX, out imgLLY, out imgURX, out imgURY);
        }
        // A negative paper size turns on paper matching. Each page from max(firstPage,1) to
        // lastPage, capped at the page count, adds its rounded-up media size once to paperSizes,
        // and the paper becomes the largest width and the largest height seen. Example: pages of
        // 612x792 and 842x595 give two sizes and an 842x792 paper.
        if (paperWidth < 0 || paperHeight < 0)
        {
            paperMatch = true;
            paperSizes = new GList();
            paperWidth = paperHeight = 1;
            for (int pg = firstPage >= 1 ? firstPage : 1; pg <= lastPage && pg <= catalog.getNumPages(); ++pg)
            {
                Page page = catalog.getPage(pg);
                int w = (int)Math.Ceiling(page.getMediaWidth());
                int h = (int)Math.Ceiling(page.getMediaHeight());
                int i;
                for (i = 0; i < paperSizes.getLength(); ++i)
                {
                    PSOutPaperSize size = (PSOutPaperSize)paperSizes.get(i);
                    if (size.w == w && size.h == h)
                    {
                        break;
                    }
                }
                if (i == paperSizes.getLength())
                {
                    paperSizes.append(new PSOutPaperSize(w, h));
                }
                if (w > paperWidth)
                {
                    paperWidth = w;
                }
                if (h > paperHeight)
                {
                    paperHeight = h;
                }
            }
        }
        else
        {
            paperMatch = false;
        }
        preload = GlobalParams.globalParams.getPSPreload();
        manualCtrl = manualCtrlA;
        // In form mode lastPage is reduced to firstPage. This local change affects the header and
        // setup calls below.
        if (mode == PSOutMode.psModeForm)
        {
            lastPage = firstPage;
        }
        processColors = 0;
        inType3Char = false;

        // Offset, scale, rotation and clip start at these values until setOffset, setScale,
        // setRotate or setClip change them.
        tx0 = ty0 = -1;
        xScale0 = yScale0 = 0;
        rotate0 = -1;
        clipLLX0 = clipLLY0 = 0;
        clipURX0 = clipURY0 = -1;
        fontIDSize = 64;
        fontIDLen = 0;
        fontIDs = ArrayInit<PdfObject.Ref>.Init(fontIDSize);
        // The 14 base-14 substitute PostScript names and every resident font name from the global
        // parameters go into fontNames with the value 1.
        for (int i = 0; i < 14; ++i)
        {
            fontNames.add(GlobalMembersPSOutputDev.psBase14SubstFonts[i].psName, 1);
        }

        GList r = GlobalParams.globalParams.getPSResidentFonts();
        for (int i = 0; i < r.getLength(); ++i)
        {
            fontNames.add((string)r.get(i), 1);
        }
        // fontIDs and t1FontNames start with room for 64 entries. The 8-bit, 16-bit, image and
        // form tables start empty.
        t1FontNameSize = 64;
        t1FontNameLen = 0;
        t1FontNames = ArrayInit<PST1FontName>.Init(t1FontNameSize);
        font8InfoLen = font8InfoSize = 0;
        font16EncLen = font16EncSize = 0;
        imgIDLen = imgIDSize = 0;
        formIDLen = formIDSize = 0;
        xobjStack = new GList();
        numSaves = 0;
        numTilingPatterns = 0;
        nextFunc = 0;
        embFontList = "";

        if (!manualCtrl)
        {
            // If firstPage is a valid page, the header uses its media box, crop box and rotation.
            // Otherwise it uses a unit rectangle and rotation 0.
            if (firstPage > 0 && firstPage <= catalog.getNumPages())
            {
                writeHeader(firstPage, lastPage, catalog.getPage(firstPage).getMediaBox(),
                            catalog.getPage(firstPage).getCropBox(),
                            catalog.getPage(firstPage).getRotate());
            }
            else
            {
                var rect = new PDFRectangle(0.0, 0.0, 1.0, 1.0);
                writeHeader(firstPage, lastPage, rect, rect, 0);
            }

            // The %%BeginProlog/%%EndProlog and %%BeginSetup/%%EndSetup comments are left out in
            // form mode. The procset and document setup are written in every mode.
            if (mode != PSOutMode.psModeForm)
            {
                writePS("%%BeginProlog\n");
            }
            writeXpdfProcset();
            if (mode != PSOutMode.psModeForm)
            {
                writePS("%%EndProlog\n");
                writePS("%%BeginSetup\n");
            }
            writeDocSetup(catalog, firstPage, lastPage);
            if (mode != PSOutMode.psModeForm)
            {
                writePS("%%EndSetup\n");
            }
        }
        // seqPage is set to 1 whether or not manualCtrl skipped the header.
        seqPage = 1;
    }
}
