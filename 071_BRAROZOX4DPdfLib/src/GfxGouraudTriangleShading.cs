/*
 * Reads a PDF free-form (type 4) or lattice-form (type 5) triangle mesh shading from its
 * dictionary and bit-packed stream, builds a vertex array and a table of triangles that index into
 * it, and later hands out each triangle's corners with their colors. parse checks the dictionary
 * keys, decodes every vertex record, forms triangles, passes everything to the first constructor
 * and then runs init(dict), returning null if any step fails. getTriangle either copies a vertex's
 * stored color or maps its first color component through the shading functions. GfxPatch holds the
 * 4x4 control points and 2x2 corner colors of one patch.
 */
using System;

namespace BRAROZO.X4D.PdfLib
{
//------------------------------------------------------------------------
// GfxGouraudTriangleShading
//------------------------------------------------------------------------
    [Serializable()]
    internal class GfxGouraudTriangleShading : GfxShading
    {
        /// <summary>
        /// Keeps the vertex and triangle arrays as given rather than copying them, so they may be
        /// longer than nVerticesA and nTrianglesA because parse grows them by doubling. Only the
        /// first nFuncsA functions are copied into the fixed 32-slot funcs array, so nFuncsA must
        /// not exceed 32.
        /// </summary>
        public GfxGouraudTriangleShading(int typeA, GfxGouraudVertex[] verticesA,
                      int nVerticesA, int[][] trianglesA,
                      int nTrianglesA, Function[] funcsA, int nFuncsA) :
                          base(typeA)
        {
            vertices = verticesA; nVertices = nVerticesA;
            triangles = trianglesA; nTriangles = nTrianglesA;
            nFuncs = nFuncsA;
            for (int i = 0; i < nFuncs; ++i)
                funcs[i] = funcsA[i];
        }

        /// <summary>
        /// Allocates new vertex and triangle arrays sized to the counts, copies three indices per
        /// triangle, and calls copy() on each function, so the triangle table is not shared with
        /// the source shading.
        /// </summary>
        public GfxGouraudTriangleShading(GfxGouraudTriangleShading shading) :
            base(shading)
        {
            nVertices = shading.nVertices;
            vertices = new GfxGouraudVertex[nVertices];
            Array.Copy(shading.vertices, vertices, nVertices);
            nTriangles = shading.nTriangles;
            triangles = new int[nTriangles][];
            for (int i = 0; i < nTriangles; ++i)
            {
                triangles[i] = new int[3];
                Array.Copy(shading.triangles[i], triangles[i], 3);
            }
            nFuncs = shading.nFuncs;
            for (int i = 0; i < nFuncs; ++i)
                funcs[i] = shading.funcs[i].copy();
        }

        // Parse a triangle shading (type 4 or 5) dictionary.
        internal static GfxGouraudTriangleShading parse(int typeA, Dict dict, MyStream str)
        {
            GfxGouraudTriangleShading shading;
            // Functions, decode ranges and raw component values are all limited to 32 entries,
            // which is why the Decode loop and the Function check both stop at 32.
            Function[] funcsA = new Function[32];
            int nFuncsA, coordBits, compBits, flagBits, vertsPerRow, nRows;
            double xMin, xMax, yMin, yMax, xMul, yMul;
            double[] cMin = new double[32];
            double[] cMax = new double[32];
            double[] cMul = new double[32];
            GfxGouraudVertex[] verticesA;
            int[][] trianglesA;
            int nComps, nVerticesA, nTrianglesA, vertSize, triSize, x, y, flag;
            int[] c = new int[32];
            GfxShadingBitBuf bitBuf;
            // obj1 and obj2 are reused for every lookup and array element, and each is freed
            // before its next use.
            PdfObject obj1 = new PdfObject();
            PdfObject obj2 = new PdfObject();
            int i, j, k, state;

            if (dict.lookup("BitsPerCoordinate", obj1).isInt())
            {
                coordBits = obj1.getInt();
            }
            else
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Missing or invalid BitsPerCoordinate in shading dictionary");
                obj1.Free();
                return null;
            }
            obj1.Free();
            if (dict.lookup("BitsPerComponent", obj1).isInt())
            {
                compBits = obj1.getInt();
            }
            else
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Missing or invalid BitsPerComponent in shading dictionary");
                obj1.Free();
                return null;
            }
            obj1.Free();
            // Only one of these two values is read: flagBits for type 4 and vertsPerRow for type
            // 5. The other keeps its default of zero.
            flagBits = vertsPerRow = 0;
            if (typeA == 4)
            {
                if (dict.lookup("BitsPerFlag", obj1).isInt())
                {
                    flagBits = obj1.getInt();
                }
                else
                {
                    Error.error(Error.ErrorCategory.errSyntaxError, -1, "Missing or invalid BitsPerFlag in shading dictionary");
                    obj1.Free();
                    return null;
                }
                obj1.Free();
            }
            else
            {
                // At least two vertices per row are required, because the lattice code below needs
                // vertsPerRow - 1 cells in each row.
                if (dict.lookup("VerticesPerRow", obj1).isInt() && obj1.getInt() >= 2)
                {
                    vertsPerRow = obj1.getInt();
                }
                else
                {
                    Error.error(Error.ErrorCategory.errSyntaxError, -1, "Missing or invalid VerticesPerRow in shading dictionary");
                    obj1.Free();
                    return null;
                }
                obj1.Free();
            }
            // Decode is laid out as xMin xMax yMin yMax, followed by a min/max pair for each color
            // component, so the first six entries cover both coordinates and one component.
            if (dict.lookup("Decode", obj1).isArray() && obj1.arrayGetLength() >= 6)
            {
                xMin = obj1.arrayGet(0, obj2).getNum();
                obj2.Free();
                xMax = obj1.arrayGet(1, obj2).getNum();
                obj2.Free();
                // Maps the largest raw value onto xMax. For example, with coordBits = 8 the
                // divisor is 255, so raw 0 gives xMin and raw 255 gives xMax.
                xMul = (xMax - xMin) / (Math.Pow(2d, coordBits) - 1d);
                yMin = obj1.arrayGet(2, obj2).getNum();
                obj2.Free();
                yMax = obj1.arrayGet(3, obj2).getNum();
                obj2.Free();
                yMul = (yMax - yMin) / (Math.Pow(2d, coordBits) - 1d);
                // Reads whole min/max pairs only, and an unpaired trailing value is ignored. With
                // a Decode array of length 7, i = 0 reads entries 4 and 5, and i = 1 stops because
                // 7 is not less than 7, which gives nComps = 1.
                for (i = 0; 5 + 2 * i < obj1.arrayGetLength() && i < 32; ++i)
                {
                    cMin[i] = obj1.arrayGet(4 + 2 * i, obj2).getNum();
                    obj2.Free();
                    cMax[i] = obj1.arrayGet(5 + 2 * i, obj2).getNum();
                    obj2.Free();
                    cMul[i] = (cMax[i] - cMin[i]) / ((1 << compBits) - 1);
                }
                nComps = i;
            }
            else
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Missing or invalid Decode array in shading dictionary");
                obj1.Free();
                return null;
            }
            obj1.Free();

            // Function may be missing, which leaves nFuncsA at 0 so getTriangle uses the stored
            // vertex colors directly. It may also be an array of up to 32 functions or a single
            // function object.
            if (!dict.lookup("Function", obj1).isNull())
            {
                if (obj1.isArray())
                {
                    nFuncsA = obj1.arrayGetLength();
                    if (nFuncsA > 32)
                    {
                        Error.error(Error.ErrorCategory.errSyntaxError, -1, "Invalid Function array in shading dictionary");
                        return null;
                    }
                    for (i = 0; i < nFuncsA; ++i)
                    {
                        obj1.arrayGet(i, obj2);
                        if ((funcsA[i] = Function.parse(obj2)) == null)
                        {
                            obj1.Free();
                            obj2.Free();
                            return null;
                        }
                        obj2.Free();
                    }
                }
                else
                {
                    nFuncsA = 1;
                    if ((funcsA[0] = Function.parse(obj1)) == null)
                    {
                        obj1.Free();
                        return null;
                    }
                }
            }
            else
            {
                nFuncsA = 0;
            }
            obj1.Free();

            nVerticesA = nTrianglesA = 0;
            verticesA = null;
            trianglesA = null;
            vertSize = triSize = 0;
            state = 0;
            flag = 0;
            // Each loop pass reads one vertex record from the stream. The record is a flag (type 4
            // only), then x and y, then nComps color values.
            bitBuf = new GfxShadingBitBuf(str);
            while (true)
            {
                // Running out of data anywhere in a record ends the mesh, and the partial vertex
                // is dropped.
                if ((typeA == 4 && !bitBuf.getBits(flagBits, out flag)) ||
                    !bitBuf.getBits(coordBits, out x) ||
                    !bitBuf.getBits(coordBits, out y))
                {
                    break;
                }
                for (i = 0; i < nComps; ++i)
                {
                    if (!bitBuf.getBits(compBits, out c[i]))
                        break;
                }
                if (i < nComps)
                    break;
                // The vertex array grows to 16, 32, 64 and so on, so it usually has more slots
                // than nVerticesA.
                if (nVerticesA == vertSize)
                {
                    vertSize = (vertSize == 0) ? 16 : 2 * vertSize;
                    ArrayInit<GfxGouraudVertex>.Resize(ref verticesA, vertSize);
                }
                // Scales the raw integers through the Decode ranges worked out above.
                verticesA[nVerticesA].x = xMin + xMul * x;
                verticesA[nVerticesA].y = yMin + yMul * y;
                for (i = 0; i < nComps; ++i)
                {
                    verticesA[nVerticesA].color.c[i] =
                        GlobalMembersGfxState.dblToCol(cMin[i] + cMul[i] * c[i]);
                }
                ++nVerticesA;
                // Called once after every vertex record, so any bit alignment it performs happens
                // between vertices.
                bitBuf.flushBits();
                // state counts the vertices of the current strip: 0 and 1 mean one or two vertices
                // are still needed, 2 means this vertex completes a fresh triangle, and 3 means
                // this vertex extends the previous triangle according to its flag. A flag of 0 in
                // state 3 sets state back to 1, so that vertex becomes the first of a new
                // triangle. For example, flags 0,0,0,1 give triangles (0,1,2) and (1,2,3), while
                // flags 0,0,0,2 give (0,1,2) and (0,2,3).
                if (typeA == 4)
                {
                    if (state == 0 || state == 1)
                    {
                        ++state;
                    }
                    else if (state == 2 || flag > 0)
                    {
                        if (nTrianglesA == triSize)
                        {
                            triSize = (triSize == 0) ? 16 : 2 * triSize;
                            // Array.Resize leaves the new slots null, so each one gets its own
                            // three-index array before it is filled.
                            Array.Resize(ref trianglesA, triSize);
                            for (i = nTrianglesA; i < triSize; ++i)
                                trianglesA[i] = new int[3];
                        }
                        // The flag of the vertex that completes a fresh triangle is not checked.
                        if (state == 2)
                        {
                            trianglesA[nTrianglesA][0] = nVerticesA - 3;
                            trianglesA[nTrianglesA][1] = nVerticesA - 2;
                            trianglesA[nTrianglesA][2] = nVerticesA - 1;
                            ++state;
                        }
                        else if (flag == 1)
                        {
                            // Flag 1 keeps the previous triangle's last two vertices.
                            trianglesA[nTrianglesA][0] = trianglesA[nTrianglesA - 1][1];
                            trianglesA[nTrianglesA][1] = trianglesA[nTrianglesA - 1][2];
                            trianglesA[nTrianglesA][2] = nVerticesA - 1;
                        }
                        else
                        {
                            // Any other positive flag keeps the previous triangle's first and last
                            // vertices.
                            trianglesA[nTrianglesA][0] = trianglesA[nTrianglesA - 1][0];
                            trianglesA[nTrianglesA][1] = trianglesA[nTrianglesA - 1][2];
                            trianglesA[nTrianglesA][2] = nVerticesA - 1;
                        }
                        ++nTrianglesA;
                    }
                    else
                    {
                        state = 1;
                    }
                }
            }
            // For type 5 the vertices form a grid of rows, and integer division drops any
            // incomplete last row. For example, vertsPerRow = 3 with 7 vertices gives nRows = 2
            // and (2 - 1) * 2 * (3 - 1) = 4 triangles. With fewer than two rows no triangles are
            // made.
            if (typeA == 5)
            {
                nRows = nVerticesA / vertsPerRow;
                nTrianglesA = (nRows > 1) ? (nRows - 1) * 2 * (vertsPerRow - 1) : 0;
                trianglesA = new int[nTrianglesA][];
                for (i = 0; i < nTrianglesA; ++i)
                    trianglesA[i] = new int[3];
                k = 0;
                for (i = 0; i < nRows - 1; ++i)
                {
                    for (j = 0; j < vertsPerRow - 1; ++j)
                    {
                        // Each grid cell is split into two triangles that share an edge. For row
                        // 0, column 0 with vertsPerRow = 3, these are (0,1,3) and (1,3,4).
                        trianglesA[k][0] = i * vertsPerRow + j;
                        trianglesA[k][1] = i * vertsPerRow + j + 1;
                        trianglesA[k][2] = (i + 1) * vertsPerRow + j;
                        ++k;
                        trianglesA[k][0] = i * vertsPerRow + j + 1;
                        trianglesA[k][1] = (i + 1) * vertsPerRow + j;
                        trianglesA[k][2] = (i + 1) * vertsPerRow + j + 1;
                        ++k;
                    }
                }
            }

            shading = new GfxGouraudTriangleShading(typeA, verticesA, nVerticesA,
                                                    trianglesA, nTrianglesA,
                                                    funcsA, nFuncsA);
            // init reads the remaining shading dictionary entries, and if it fails the whole parse
            // returns null.
            if (!shading.init(dict))
                return null;
            return shading;
        }

        /// <summary>
        /// Returns an independent shading built by the copy constructor.
        /// </summary>
        public override GfxShading copy()
        {
            return new GfxGouraudTriangleShading(this);
        }

        /// Return the number of triangles.
        public int getNTriangles() { return nTriangles; }

        /// Get a triangle.
        public void getTriangle(int i, out double x0, out double y0, GfxColor color0,
                      out double x1, out double y1, GfxColor color1,
                      out double x2, out double y2, GfxColor color2)
        {
            // output has 32 slots to match the color array. It is reused for all three corners and
            // every slot is converted to a color.
            double[] input = new double[1];
            double[] output = new double[32];
            int v, j;

            v = triangles[i][0];
            x0 = vertices[v].x;
            y0 = vertices[v].y;
            // When functions are present, only color component 0 is used, as the input value that
            // each function transforms. Without functions the decoded components are copied
            // directly.
            if (nFuncs > 0)
            {
                input[0] = GlobalMembersGfxState.colToDbl(vertices[v].color.c[0]);
                for (j = 0; j < nFuncs; ++j)
                    funcs[j].transform(input, output, j);
                for (j = 0; j < 32; ++j)
                    color0.c[j] = GlobalMembersGfxState.dblToCol(output[j]);
            }
            else
            {
                Array.Copy(vertices[v].color.c, color0.c, vertices[v].color.c.Length);
            }

            v = triangles[i][1];
            x1 = vertices[v].x;
            y1 = vertices[v].y;
            if (nFuncs > 0)
            {
                input[0] = GlobalMembersGfxState.colToDbl(vertices[v].color.c[0]);
                for (j = 0; j < nFuncs; ++j)
                    funcs[j].transform(input, output, j);
                for (j = 0; j < 32; ++j)
                    color1.c[j] = GlobalMembersGfxState.dblToCol(output[j]);
            }
            else
            {
                Array.Copy(vertices[v].color.c, color1.c, vertices[v].color.c.Length);
            }

            v = triangles[i][2];
            x2 = vertices[v].x;
            y2 = vertices[v].y;
            if (nFuncs > 0)
            {
                input[0] = GlobalMembersGfxState.colToDbl(vertices[v].color.c[0]);
                for (j = 0; j < nFuncs; ++j)
                    funcs[j].transform(input, output, j);
                for (j = 0; j < 32; ++j)
                    color2.c[j] = GlobalMembersGfxState.dblToCol(output[j]);
            }
            else
            {
                Array.Copy(vertices[v].color.c, color2.c, vertices[v].color.c.Length);
            }
        }

        /// <summary>
        /// Has a fixed 32 slots, of which only the first nFuncs are used.
        /// </summary>
        Function[] funcs = new Function[32];
        /// <summary>
        /// May be longer than nVertices because of the doubling growth in parse, so nVertices is
        /// the real count.
        /// </summary>
        GfxGouraudVertex[] vertices;
        int nVertices;
        /// <summary>
        /// Each entry holds three indices into vertices. Only the first nTriangles entries are
        /// used.
        /// </summary>
        int[][] triangles;
        int nTriangles;
        int nFuncs;
    };

//------------------------------------------------------------------------
// GfxPatch
//------------------------------------------------------------------------

    /// A single patch for a patch mesh shading.
    [Serializable()]
    internal class GfxPatch
    {
        /// <summary>
        /// Creates all four corner colors so that none of them is null when a patch is filled.
        /// </summary>
        public GfxPatch()
        {
            for (int i = 0; i < 2; ++i)
            {
                for (int j = 0; j < 2; ++j)
                {
                    color[i, j] = new GfxColor();
                }
            }
        }

        /// <summary>
        /// The 4x4 grid of control point coordinates, with x and y stored in separate arrays.
        /// </summary>
        public double[,] x = new double[4, 4], y = new double[4, 4];
        /// <summary>
        /// One color for each of the patch's four corners.
        /// </summary>
        public GfxColor[,] color = new GfxColor[2, 2];
    }
}
