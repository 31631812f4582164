/*
 * Writes PDF color spaces as PostScript Level 2 color space arrays and PDF functions as PostScript
 * procedures, and holds the small records and the DeviceN image stream that the PostScript output
 * uses. dumpColorSpaceL2 recurses through wrapping spaces (ICCBased, Indexed, Separation, DeviceN)
 * down to device or CIE spaces. It calls cvtFunction wherever a tint transform must become a
 * procedure. cvtFunction recurses into stitching functions and takes names for its global
 * PostScript definitions from the shared nextFunc counter. When asked, color space output also
 * updates the processColors bit mask or the process and custom color records. DeviceNRecoder turns
 * each DeviceN image pixel into bytes of the alternate space by running the tint transform.
 */
using System;
using System.Globalization;

namespace BRAROZO.X4D.PdfLib
{
    internal partial class PSOutputDev : OutputDev
    {
        //----- color space operators (Level 2)

        private void dumpColorSpaceL2(GfxColorSpace colorSpace, bool genXform, bool updateColors, bool map01)
        {
            // Pattern spaces and any mode not listed write nothing, so the caller gets no color
            // space text for them.
            switch (colorSpace.getMode())
            {
                case GfxColorSpaceMode.csDeviceGray:
                    writePS("/DeviceGray");
                    // An empty procedure leaves the stack unchanged, so for device spaces the
                    // transform procedure the caller asked for is an identity.
                    if (genXform)
                    {
                        writePS(" {}");
                    }
                    // Gray sets only the bit with value 8 in processColors; RGB, CMYK, CalRGB and
                    // Lab set all four low bits (15).
                    if (updateColors)
                    {
                        processColors |= 8;
                    }
                    break;
                case GfxColorSpaceMode.csCalGray: {
                        var calGrayCS = (GfxCalGrayColorSpace)colorSpace;
                        writePS("[/CIEBasedA <<\n");
                        // Each "{{" and "}}" becomes a literal brace, so a gamma of 2.2 is written
                        // as "{2.2 exp} bind"; values are rounded to at most four decimals.
                        writePSFmt(" /DecodeA {{{0:0.####} exp}} bind\n",
                                calGrayCS.getGamma());
                        // MatrixA is built from the white point, so the single A component scales
                        // X, Y and Z by the white point's three values.
                        writePSFmt(" /MatrixA [{0:0.####} {1:0.####} {2:0.####}]\n",
                                calGrayCS.getWhiteX(), calGrayCS.getWhiteY(), calGrayCS.getWhiteZ());
                        writePSFmt(" /WhitePoint [{0:0.####} {1:0.####} {2:0.####}]\n",
                                calGrayCS.getWhiteX(), calGrayCS.getWhiteY(), calGrayCS.getWhiteZ());
                        writePSFmt(" /BlackPoint [{0:0.####} {1:0.####} {2:0.####}]\n",
                                calGrayCS.getBlackX(), calGrayCS.getBlackY(), calGrayCS.getBlackZ());
                        writePS(">>]");
                        if (genXform)
                        {
                            writePS(" {}");
                        }
                        if (updateColors)
                        {
                            processColors |= 8;
                        }
                        break;
                    }
                case GfxColorSpaceMode.csDeviceRGB:
                    writePS("/DeviceRGB");
                    if (genXform)
                    {
                        writePS(" {}");
                    }
                    if (updateColors)
                    {
                        processColors |= 15;
                    }
                    break;
                case GfxColorSpaceMode.csCalRGB: {
                        var calRGBCS = (GfxCalRGBColorSpace)colorSpace;
                        writePS("[/CIEBasedABC <<\n");
                        // One gamma procedure per component, in R, G, B order, each raising its
                        // input to that gamma.
                        writePSFmt(" /DecodeABC [{{{0:0.####} exp}} bind {{{1:0.####} exp}} bind {{{2:0.####} exp}} bind]\n",
                                calRGBCS.getGammaR(), calRGBCS.getGammaG(), calRGBCS.getGammaB());
                        // The nine matrix entries are written in the order getMatrix stores them.
                        writePSFmt(" /MatrixABC [{0:0.####} {1:0.####} {2:0.####} {3:0.####} {4:0.####} {5:0.####} {6:0.####} {7:0.####} {8:0.####}]\n",
                                calRGBCS.getMatrix()[0], calRGBCS.getMatrix()[1], calRGBCS.getMatrix()[2],
                                calRGBCS.getMatrix()[3], calRGBCS.getMatrix()[4], calRGBCS.getMatrix()[5],
                                calRGBCS.getMatrix()[6], calRGBCS.getMatrix()[7], calRGBCS.getMatrix()[8]);
                        writePSFmt(" /WhitePoint [{0:0.####} {1:0.####} {2:0.####}]\n",
                                calRGBCS.getWhiteX(), calRGBCS.getWhiteY(), calRGBCS.getWhiteZ());
                        writePSFmt(" /BlackPoint [{0:0.####} {1:0.####} {2:0.####}]\n",
                                calRGBCS.getBlackX(), calRGBCS.getBlackY(), calRGBCS.getBlackZ());
                        writePS(">>]");
                        if (genXform)
                        {
                            writePS(" {}");
                        }
                        if (updateColors)
                        {
                            processColors |= 15;
                        }
                        break;
                    }
                case GfxColorSpaceMode.csDeviceCMYK:
                    writePS("/DeviceCMYK");
                    if (genXform)
                    {
                        writePS(" {}");
                    }
                    if (updateColors)
                    {
                        processColors |= 15;
                    }
                    break;
                case GfxColorSpaceMode.csLab: {
                        var labCS = (GfxLabColorSpace)colorSpace;
         
                        writePS("[/CIEBasedABC <<\n");
                        if (map01)
                        {
                            this.writePS(" /RangeABC [0 1 0 1 0 1]\n");
                            this.writePSFmt(" /DecodeABC [{{100 mul 16 add 116 div}} bind {{{0:0.####} mul {1:0.####} add}} bind {{{2:0.####} mul {3:0.####} add}} bind]\n",
                                    (labCS.getAMax() - labCS.getAMin()) / 500.0,
                                    (double)labCS.getAMin() / 500,
                                    (labCS.getBMax() - labCS.getBMin()) / 200.0,
                                    (double)labCS.getBMin() / 200);
                        } else {
                            // Without map01 the inputs are raw L* (0 to 100), a* and b*, and the
                            // decode divides by the usual CIELAB constants.
                            this.writePSFmt(" /RangeABC [0 100 {0:0.####} {1:0.####} {2:0.####} {3:0.####}]\n",
                                    labCS.getAMin(), labCS.getAMax(),
                                    labCS.getBMin(), labCS.getBMax());
                            this.writePS(" /DecodeABC [{16 add 116 div} bind {500 div} bind {200 div} bind]\n");
                            }
                        // With this matrix L = A + B, M = A and N = A - C, which gives the three
                        // CIELAB intermediates before the cube step.
                        writePS(" /MatrixABC [1 1 1 1 0 0 0 0 -1]\n");
                        writePS(" /DecodeLMN\n");
                        // Each of the three procedures cubes t when t >= 6/29 and otherwise
                        // returns (t - 4/29) * 108/841, then scales by the matching white point
                        // value; this is the standard inverse of the CIELAB function.
                        writePS("   [{dup 6 29 div ge {dup dup mul mul}\n");
                        writePSFmt("     {{4 29 div sub 108 841 div mul }} ifelse {0:0.####} mul}} bind\n", labCS.getWhiteX());
                        writePS("    {dup 6 29 div ge {dup dup mul mul}\n");
                        writePSFmt("     {{4 29 div sub 108 841 div mul }} ifelse {0:0.####} mul}} bind\n", labCS.getWhiteY());
                        writePS("    {dup 6 29 div ge {dup dup mul mul}\n");
                        writePSFmt("     {{4 29 div sub 108 841 div mul }} ifelse {0:0.####} mul}} bind]\n", labCS.getWhiteZ());
                        writePSFmt(" /WhitePoint [{0:0.####} {1:0.####} {2:0.####}]\n",
                                labCS.getWhiteX(), labCS.getWhiteY(), labCS.getWhiteZ());
                        writePSFmt(" /BlackPoint [{0:0.####} {1:0.####} {2:0.####}]\n",
                                labCS.getBlackX(), labCS.getBlackY(), labCS.getBlackZ());
                        writePS(">>]");
                        if (genXform) {
                            writePS(" {}");
                        }
                        if (updateColors) {
                            processColors |= 15;
                        }
                        break;
                    }
                case GfxColorSpaceMode.csICCBased:
                    // ICC profiles are not emitted; the alternate space stands in and map01 is
                    // always cleared.
                    dumpColorSpaceL2(((GfxICCBasedColorSpace)colorSpace).getAlt(), genXform, updateColors, false);
                    break;
                case GfxColorSpaceMode.csIndexed:{
                        var indexedCS = (GfxIndexedColorSpace)colorSpace;
                        GfxColorSpace baseCS = indexedCS.getBase();
                        writePS("[/Indexed ");
                        // The base is written with map01 set, so a Lab base, or a Lab alternate
                        // reached through a DeviceN base, expects lookup values from 0 to 1. The
                        // base does not update colors, because each table entry is recorded below.
                        dumpColorSpaceL2(baseCS, false, false, true);
                        int indexHigh = indexedCS.getIndexHigh();
                        int n = baseCS.getNComps();
                        byte[] lookup = indexedCS.getLookup();
        
                        // The hex lookup string follows the highest index, with eight table
                        // entries per line.
                        writePSFmt(" {0:d} <\n", indexHigh);
                        // A DeviceN base is written only as its alternate space, so each entry
                        // must be run through the tint transform here. The string then holds m
                        // alternate components per entry, not n DeviceN bytes.
                        if (baseCS.getMode() == GfxColorSpaceMode.csDeviceN) {

                            double[] x = new double[32];
                            double[] y = new double[32];
                            double[] xa = new double[32];
                            double[] xb = new double[32];
                            GfxDeviceNColorSpace devnCS = (GfxDeviceNColorSpace)baseCS;
                            Function func = devnCS.getTintTransformFunc();
                            // Fills the xa offsets and xb scales that map each lookup byte back to
                            // a tint value below.
                            devnCS.getDefaultRanges(xa, xb, indexedCS.getIndexHigh());
                            GfxLabColorSpace labCS;
                            if (devnCS.getAlt().getMode() == GfxColorSpaceMode.csLab)
                                labCS = (GfxLabColorSpace)devnCS.getAlt();
                            else
                                labCS = null;
                            int m = devnCS.getAlt().getNComps();
                            int i = 0;
                            for (int j = 0; j <= indexHigh; j += 8) {
                                writePS("  ");
                                for (int k = j; k < j+8 && k <= indexHigh; ++k) {
                                    for (int l = 0; l < n; ++l) {
                                        // i runs through the lookup without a gap, n bytes per
                                        // entry, and a byte past the end of the table counts as 0.
                                        int sample = i < lookup.Length ? lookup[i] : 0;
                                        ++i;
                                        x[l] = xa[l] + (sample / 255.0) * xb[l];
                                    }
                                    func.transform(x, y, 0);
                                    // Matches the map01 scaling of the Lab alternate: L* is
                                    // divided by 100, and a* and b* become fractions of their
                                    // ranges.
                                    if (labCS != null) {
                                        y[0] /= 100;
                                        y[1] = (y[1] - labCS.getAMin()) / (labCS.getAMax() - labCS.getAMin());
                                        y[2] = (y[2] - labCS.getBMin()) / (labCS.getBMax() - labCS.getBMin());
                                    }
                                    for (int l = 0; l < m; ++l) {
                                        // Rounds to the nearest step and clamps to 0..255, so 0.5
                                        // gives (int)(127.5 + 0.5) = 128, written as "80".
                                        int p = (int)(255 * y[l] + 0.5);
                                        if (p < 0) p = 0;
                                        else if (p > 255) p = 255;
                                        writePSFmt("{0:x2}", p);
                                    }
                                    // Index k is taken as an Indexed color value and converted to
                                    // CMYK, so every table entry adds one process color.
                                    if (updateColors) {
                                        GfxColor color = new GfxColor();
                                        color.c[0] = GlobalMembersGfxState.dblToCol(k);
                                        GfxCMYK cmyk = new GfxCMYK();
                                        indexedCS.getCMYK(color, cmyk);
                                        addProcessColor(GlobalMembersGfxState.colToDbl(cmyk.c),
                                                GlobalMembersGfxState.colToDbl(cmyk.m),
                                                GlobalMembersGfxState.colToDbl(cmyk.y),
                                                GlobalMembersGfxState.colToDbl(cmyk.k));
                                    }
                                }
                                writePS("\n");
                            }
                        } else {
                            for (int j = 0; j <= indexHigh; j += 8) {
                                writePS("  ");
                                for (int k = j; k < j+8 && k <= indexHigh; ++k) {
                                    for (int l = 0; l < n; ++l) {
                                        // Entry k takes bytes k*n through k*n + n - 1, so with n =
                                        // 3 entry 2 reads bytes 6, 7 and 8; bytes past the table
                                        // are written as 00.
                                        int idx = k * n + l;
                                        writePSFmt("{0:x2}", idx >= 0 && idx < lookup.Length ? lookup[idx] : (byte)0);
                                    }
                                    if (updateColors) {
                                        GfxColor color = new GfxColor();
                                        color.c[0] = GlobalMembersGfxState.dblToCol(k);
                                        GfxCMYK cmyk = new GfxCMYK();
                                        indexedCS.getCMYK(color, cmyk);
                                        addProcessColor(GlobalMembersGfxState.colToDbl(cmyk.c),
                                                GlobalMembersGfxState.colToDbl(cmyk.m),
                                                GlobalMembersGfxState.colToDbl(cmyk.y),
                                                GlobalMembersGfxState.colToDbl(cmyk.k));
                                    }
                                }
                                writePS("\n");
                            }
                        }
                        // Closes the hex string and the Indexed array; processColors itself is
                        // left unchanged for this case.
                        writePS(">]");
                        if (genXform) {
                            writePS(" {}");
                        }
                        break;
                    }
                case GfxColorSpaceMode.csSeparation:{
                        var separationCS = (GfxSeparationColorSpace)colorSpace;
                        writePS("[/Separation ");
                        // The colorant name is written as a PostScript string in the array's
                        // second slot.
                        writePSString(separationCS.getName());
                        writePS(" ");
                        // The alternate is written plain; the Separation records its own custom
                        // color instead of process colors.
                        dumpColorSpaceL2(separationCS.getAlt(), false, false, false);
                        writePS("\n");
                        // The tint transform always follows the alternate, whatever genXform says,
                        // because the Separation array requires it.
                        cvtFunction(separationCS.getFunc());
                        writePS("]");
                        if (genXform)
                        {
                            writePS(" {}");
                        }
                        if (updateColors) {
                            addCustomColor(separationCS);
                        }
                        break;
                    }
                case GfxColorSpaceMode.csDeviceN: {
                        var deviceNCS = (GfxDeviceNColorSpace)colorSpace;
                        // Only the alternate space is written, and updateColors and map01 pass
                        // straight to it.
                        dumpColorSpaceL2(deviceNCS.getAlt(), false, updateColors, map01);
                        if (genXform)
                        {
                            writePS(" ");
                            // With genXform the caller gets the tint transform as the procedure
                            // that turns DeviceN components into alternate components. Without it
                            // no conversion is written, which is why the Indexed case converts its
                            // table itself.
                            cvtFunction(deviceNCS.getTintTransformFunc());
                        }
                        break;
                    }
                case GfxColorSpaceMode.csPattern:
                    break;
            }
        }

        /// <summary>
        /// Writes a procedure that takes the function's inputs from the operand stack and leaves
        /// its outputs there. Types 0 and 3 also write global definitions ahead of the procedure,
        /// so the output must be placed where a definition is allowed.
        /// </summary>
        private void cvtFunction(Function func)
        {
            int i, j, k;

            switch (func.getType())
            {
                // An empty procedure leaves its operands unchanged.
                case -1: {
                        writePS("{}\n");
                        break;
                    }
                case 0: {
                        int thisFunc;
                        // Claims a number from the shared counter, so every sampled or stitching
                        // function gets distinct global names.
                        nextFunc = (thisFunc = nextFunc) + 1;
                        var sampledFunc = (SampledFunction)func;

                        int m = sampledFunc.getInputSize();
                        int n = sampledFunc.getOutputSize();

                        // The sample count is outputs times the product of the sample sizes; one
                        // input with 256 samples and three outputs gives 768 numbers.
                        int nSamples = n;
                        for (i = 0; i < m; ++i)
                        {
                            nSamples *= sampledFunc.getSampleSize(i);
                        }
                        writePSFmt("/xpdfSamples{0:d} [\n", thisFunc);
                        for (i = 0; i < nSamples; ++i)
                        {
                            writePSFmt("{0:0.######}\n", sampledFunc.getSamples()[i]);
                        }
                        writePS("] def\n");
                        // Pushes a 2m-element array for floor and ceiling indices and an m-element
                        // array for fractions, then rolls both beneath the m inputs.
                        writePSFmt("{{ {0:d} array {1:d} array {2:d} 2 roll\n",
                                2 * m, m, m + 2);
                        // Inputs are handled from the last one down, since the last input is on
                        // top of the stack.
                        for (i = m - 1; i >= 0; --i)
                        {
                            // Maps the input from the domain to the encode range. For example
                            // domain [0,1] and encode [0,3] send 0.5 to 1.5.
                            writePSFmt("{0:0.######} sub {1:0.######} mul {2:0.######} add\n",
                                    sampledFunc.getDomainMin(i),
                                    (sampledFunc.getEncodeMax(i) - sampledFunc.getEncodeMin(i)) /
                                    (sampledFunc.getDomainMax(i) - sampledFunc.getDomainMin(i)),
                                    sampledFunc.getEncodeMin(i));
                            // Clamps the sample position to 0 through size - 1.
                            writePSFmt("dup 0 lt {{ pop 0 }} {{ dup {0:d} gt {{ pop {1:d} }} if }} ifelse\n",
                                    sampledFunc.getSampleSize(i) - 1, sampledFunc.getSampleSize(i) - 1);
                            // Leaves floor, ceiling and fraction; 1.5 gives 1, 2 and 0.5.
                            writePS("dup floor cvi exch dup ceiling cvi exch 2 index sub\n");
                            // The index depths grow with i because the inputs not yet handled
                            // still sit above the two arrays. The fraction goes to slot i of the
                            // m-element array, and the ceiling and floor go to slots 2i+1 and 2i
                            // of the 2m-element array.
                            writePSFmt("{0:d} index {1:d} 3 2 roll put\n", i + 3, i);
                            writePSFmt("{0:d} index {1:d} 3 2 roll put\n", i + 3, 2 * i + 1);
                            writePSFmt("{0:d} index {1:d} 3 2 roll put\n", i + 2, 2 * i);
                        }
                        for (i = 0; i < n; ++i)
                        {
                            // Pushes one sample per corner of the surrounding cell. Bit k of j
                            // picks the floor or the ceiling for input k.
                            for (j = 0; j < (1 << m); ++j)
                            {
                                writePSFmt("xpdfSamples{0:d}\n", thisFunc);
                                k = m - 1;
                                // Depth i + j + 2 steps over the outputs already finished and the
                                // corner values already pushed.
                                writePSFmt("{0:d} index {1:d} get\n", i + j + 2, 2 * k + ((j >> k) & 1));
                                for (k = m - 2; k >= 0; --k)
                                {
                                    // Builds the flat sample index with input 0 varying fastest,
                                    // then scales by n and adds the output number.
                                    writePSFmt("{0:d} mul {1:d} index {2:d} get add\n",
                                            sampledFunc.getSampleSize(k), i + j + 3, 2 * k + ((j >> k) & 1));
                                }
                                if (n > 1)
                                {
                                    writePSFmt("{0:d} mul {1:d} add ", n, i);
                                }
                                writePS("get\n");
                            }
                            // Each pass blends pairs of corner values with the fraction of input
                            // j, halving the count, until one interpolated value is left. With one
                            // input and fraction 0.5 the result is the mean of samples 1 and 2.
                            for (j = 0; j < m; ++j)
                            {
                                for (k = 0; k < (1 << (m - j)); k += 2)
                                {
                                    writePSFmt("{0:d} index {1:d} get dup\n",
                                            i + k / 2 + (1 << (m - j)) - k,
                                            j);
                                    writePS("3 2 roll mul exch 1 exch sub 3 2 roll mul add\n");
                                    writePSFmt("{0:d} 1 roll\n",
                                            k / 2 + (1 << (m - j)) - k - 1);
                                }
                            }
                            // Maps the interpolated value into the decode range, then clamps it to
                            // the function's range.
                            writePSFmt("{0:0.######} mul {1:0.######} add\n",
                                    sampledFunc.getDecodeMax(i) - sampledFunc.getDecodeMin(i),
                                    sampledFunc.getDecodeMin(i));
                            writePSFmt("dup {0:0.######} lt {{ pop {1:0.######} }} {{ dup {2:0.######} gt {{ pop {3:0.######} }} if }} ifelse\n",
                                    sampledFunc.getRangeMin(i), sampledFunc.getRangeMin(i),
                                    sampledFunc.getRangeMax(i), sampledFunc.getRangeMax(i));
                        }
                        // Removes the two work arrays beneath the n outputs.
                        writePSFmt("{0:d} {1:d} roll pop pop }}\n", n + 2, n);
                        break;
                    }
                case 2: {
                        var exponFunc = (ExponentialFunction)func;
                        int n = exponFunc.getOutputSize();
                        // Only the first input is used; it is clamped to the domain and kept
                        // beneath the outputs.
                        writePSFmt("{{ dup {0:0.######} lt {{ pop {1:0.######} }} {{ dup {2:0.######} gt {{ pop {3:0.######} }} if }} ifelse\n",
                                exponFunc.getDomainMin(0), exponFunc.getDomainMin(0),
                                exponFunc.getDomainMax(0), exponFunc.getDomainMax(0));
                        for (i = 0; i < n; ++i)
                        {
                            // Output i copies the input from depth i, past the outputs already
                            // pushed, and computes C0 + x^e * (C1 - C0).
                            writePSFmt("{0:d} index {1:0.######} exp {2:0.######} mul {3:0.######} add\n",
                                    i, exponFunc.getE(), exponFunc.getC1()[i] - exponFunc.getC0()[i], exponFunc.getC0()[i]);
                            if (exponFunc.getHasRange())
                            {
                                writePSFmt("dup {0:0.######} lt {{ pop {1:0.######} }} {{ dup {2:0.######} gt {{ pop {3:0.######} }} if }} ifelse\n",
                                        exponFunc.getRangeMin(i), exponFunc.getRangeMin(i),
                                        exponFunc.getRangeMax(i), exponFunc.getRangeMax(i));
                            }
                        }
                        // Drops the input beneath the n outputs.
                        writePSFmt("{0:d} {1:d} roll pop }}\n", n + 1, n);
                        break;
                    }
                case 3: {
                        var stitchingFunc = (StitchingFunction)func;
                        int thisFunc;
                        // The number is claimed before the sub-functions are converted, so nested
                        // functions get higher numbers and their names do not collide.
                        nextFunc = (thisFunc = nextFunc) + 1;
                        for (i = 0; i < stitchingFunc.getNumFuncs(); ++i)
                        {
                            // Each sub-function's procedure is stored under its own global name
                            // before the main procedure is written.
                            cvtFunction(stitchingFunc.getFunc(i));
                            writePSFmt("/xpdfFunc{0:d}_{1:d} exch def\n",
                                    thisFunc, i);
                        }
                        writePSFmt("{{ dup {0:0.######} lt {{ pop {1:0.######} }} {{ dup {2:0.######} gt {{ pop {3:0.######} }} if }} ifelse\n",
                                stitchingFunc.getDomainMin(0), stitchingFunc.getDomainMin(0),
                                stitchingFunc.getDomainMax(0), stitchingFunc.getDomainMax(0));
                        // Nested ifelse tests: an input below bounds[i + 1] goes to sub-function
                        // i, rescaled as (x - bounds[i]) * scale[i] + encode[2i]. With bounds [0,
                        // 0.5, 1], 0.3 uses function 0 and 0.7 uses function 1.
                        for (i = 0; i < stitchingFunc.getNumFuncs() - 1; ++i)
                        {
                            writePSFmt("dup {0:0.######} lt {{ {1:0.######} sub {2:0.######} mul {3:0.######} add xpdfFunc{4:d}_{5:d} }} {{\n",
                                    stitchingFunc.getBounds()[i + 1],
                                    stitchingFunc.getBounds()[i],
                                    stitchingFunc.getScale()[i],
                                    stitchingFunc.getEncode()[2 * i],
                                    thisFunc, i);
                        }
                        // After the loop i is numFuncs - 1, so the last sub-function takes
                        // whatever no earlier test caught.
                        writePSFmt("{0:0.######} sub {1:0.######} mul {2:0.######} add xpdfFunc{3:d}_{4:d}\n",
                                stitchingFunc.getBounds()[i],
                                stitchingFunc.getScale()[i],
                                stitchingFunc.getEncode()[2 * i],
                                thisFunc, i);
                        // Closes one ifelse and one else-branch brace for each test written above.
                        for (i = 0; i < stitchingFunc.getNumFuncs() - 1; ++i)
                        {
                            writePS("} ifelse\n");
                        }
                        writePS("}\n");
                        break;
                    }
                case 4: {
                        var psFunc = (PostScriptFunction)func;
                        // A PostScript function's stored code is written as it stands.
                        writePS(psFunc.getCodeString());
                        writePS("\n");
                        break;
                    }
                default:
                    break;
            }
        }

        /// <summary>
        /// Makes a string usable as a PostScript name by escaping delimiters, whitespace and bytes
        /// outside printable ASCII as #XX.
        /// </summary>
        private string filterPSName(string name)
        {
            string buf = "";
            for (int i = 0; i < name.Length; i++)
            {
                char c = name[i];

                // buf is empty only before the first character, so only a leading digit gets an
                // "f" prefix; "1 a" becomes "f1#20a".
                if (buf.Length == 0)
                {
                    if (c >= '0' && c <= '9')
                        buf += 'f';
                }

                if (c <= 0x20 || c >= 0x7f ||
                c == '(' || c == ')' || c == '<' || c == '>' ||
                c == '[' || c == ']' || c == '{' || c == '}' ||
                c == '/' || c == '%')
                {
                    // Only the low byte of the character is written, so characters above 0xFF lose
                    // their high byte.
                    string str = String.Format(CultureInfo.InvariantCulture, "#{0:X2}", c & 0xff);
                    buf += str;
                }
                else
                {
                    buf += c;
                }
            }
            return buf;
        }

        /// <summary>
        /// Writes one PostScript string line from raw bytes, escaping backslashes and nonprintable
        /// bytes and stopping once about 200 output characters are written.
        /// </summary>
        private void writePSTextLine(byte[] s) {

        int uLen, n, i;
        // With a leading FE FF marker, reading starts at byte 3 and steps by two, so only the
        // second byte of each two-byte unit is kept.
        if (s.Length >= 2 &&
	        (s[0] & 0xff) == 0xfe &&
	        (s[1] & 0xff) == 0xff) {
	        i = 3;
	        uLen = 2;
            } else {
	        i = 0;
	        uLen = 1;
            }
        n = 0;
            // n counts characters written, not bytes read. It is checked before each byte, so an
            // escape can carry the line a few characters past 200.
            while (i < s.Length && n < 200) {
	        int c = (s[i] & 0xff);
	        if (c == '\\') {
	            writePS("\\\\");
	            n += 2;
	        } else if (c < 0x20 || c > 0x7e || (n == 0 && c == '(')) {
	            // Writes a three-digit octal escape, so a newline (10) becomes \012. A "(" is
	            // escaped the same way only as the line's first character.
	            writePSFmt("\\{0}", System.Convert.ToString((int)c, 8).PadLeft(3, '0'));
	            n += 4;
	        } else {
            writePSChar(((char)(c)));
	        ++n;
	    }
	    i += uLen;
    }
    writePS("\n");
    }

        #region Nested type: abortCheckCbkDelegate

        internal delegate bool abortCheckCbkDelegate(IntPtr data);

        #endregion

        #region Nested type: cbkDelegate

        internal delegate void cbkDelegate(PSOutputDev psOut, object data);

        #endregion
    }

    internal class PSSubstFont
    {
        public double mWidth;           // width of 'm' character
        public string psName; // PostScript name

        public PSSubstFont(string n, double mW)
        {
            psName = n;
            mWidth = mW;
        }
    }

    internal class PST1FontName
    {
        public PdfObject.Ref fontFileID = new PdfObject.Ref();
        public string psName; // PostScript name
    }

    internal class PSFont8Info
    {
        public int[] codeToGID;
        public PdfObject.Ref fontID = new PdfObject.Ref();
    }

    internal class PSFont16Enc
    {
        public string enc;
        public PdfObject.Ref fontID = new PdfObject.Ref();
    }

    /// <summary>
    /// CMYK components of a named custom color. next links records into a singly linked list and
    /// starts null, so the caller does the linking.
    /// </summary>
    internal class PSOutCustomColor
    {
        public double c, m, y, k;
        public string name;
        public PSOutCustomColor next;

        public PSOutCustomColor(double cA, double mA, double yA, double kA, string nameA)
        {
            c = cA;
            m = mA;
            y = yA;
            k = kA;
            name = nameA;
            next = null;
        }
    }

    internal class PSOutImgClipRect
    {
        public int x0;
        public int x1;
        public int y0;
        public int y1;
    }

    // Represents an item in a PostScript paper size list
    internal class PSOutPaperSize
    {
        public int h;

        public int w;

        /// <summary>
        /// Arguments come width first, then height.
        /// </summary>
        public PSOutPaperSize(int wA, int hA)
        {
            w = wA;
            h = hA;
        }
    }

    /// <summary>
    /// A stream that reads a DeviceN image from the underlying stream and emits, for each pixel,
    /// one byte per alternate space component, computed through the tint transform. reset must run
    /// before the first read, because it creates the pixel reader.
    /// </summary>
    internal class DeviceNRecoder: FilterStream
    {
        public DeviceNRecoder(MyStream strA,
                       int widthA, int heightA,
                       GfxImageColorMap colorMapA) : base (strA)
        {width = widthA; height = heightA; colorMap = colorMapA; 
         // bufIdx starts at 32, which is not below bufSize for an alternate of up to 32
         // components, so the first getChar or lookChar fills the buffer.
         imgStr = null; pixelIdx = 0; bufIdx = 32;
         // Each pixel yields as many bytes as the alternate space has components.
         bufSize = ((GfxDeviceNColorSpace)colorMap.getColorSpace()).getAlt().getNComps();
	 func = ((GfxDeviceNColorSpace)colorMap.getColorSpace()).getTintTransformFunc();
        }

        public override MyStream.eStreamKind getKind() { return MyStream.eStreamKind.strWeird; }
        public override void reset()
        {
	        // Unpacks pixels of the color map's component count and bit depth, one row of width
	        // pixels at a time.
	        imgStr = new ImageStream(this.str, width, colorMap.getNumPixelComps(),
		    colorMap.getBits());
	        imgStr.reset();
        }

        public override int getChar()
        {
            // Returns the next buffered byte, refilling one pixel at a time, and -1 once width *
            // height pixels are used up; lookChar does the same without advancing.
            if (bufIdx < bufSize || fillBuf()) return buf[bufIdx++];
            return -1;
        }
        public override int lookChar()
        {
            if (bufIdx < bufSize || fillBuf()) return buf[bufIdx];
            return -1;
        }
        
        /// <summary>
        /// Reports binary encoder output and supplies no PostScript decode filter of its own.
        /// </summary>
        public override string getPSFilter(int psLevel, string indent) { return null; }
        public override bool isBinary() { return isBinary(true); }
        public override bool isBinary(bool last) { return true; }

        public override bool isEncoder() { return true; }

        private bool fillBuf()
	    {
	      byte[] color = new byte[32];
	      GfxColor deviceN = new GfxColor();
	      double[] x = new double[32];
	      double[] y = new double[32];
	      int i;

	      // Stops after width * height pixels, whatever the underlying stream still holds.
	      if (pixelIdx >= width * height)
	        return false;
	      imgStr.getPixel(ref color);
	      // Decodes the raw pixel into DeviceN components through the image's color map before the
	      // tint transform is applied.
	      colorMap.getColor(color, deviceN);
	      for (i = 0; i < ((GfxDeviceNColorSpace)colorMap.getColorSpace()).getNComps(); ++i)
            {
	          x[i] = GlobalMembersGfxState.colToDbl(deviceN.c[i]);
	        }
	      func.transform(x, y, 0);
	      for (i = 0; i < bufSize; ++i)
            {
	          // Scales each alternate component to 0..255 with rounding; 0.2 gives (int)(51 + 0.5)
	          // = 51.
	          buf[i] = (int)((y[i] * 255.0) + 0.5);
	        }
	      bufIdx = 0;
	      ++pixelIdx;
	      return true;
	    }
        //----- encoder parameters (if the filter is an encoder)
        private int width, height;
        private GfxImageColorMap colorMap;
        private Function func;
        //----- end of encoder parameters

        private ImageStream imgStr;
        /// <summary>
        /// Counts pixels already emitted, compared with width * height.
        /// </summary>
        private int pixelIdx;

        /// <summary>
        /// Holds one pixel's alternate components; bufIdx is the next one to return and bufSize is
        /// how many are valid.
        /// </summary>
        private int[] buf = new int[32];
        private int bufIdx;
        private int bufSize;
    }
}
