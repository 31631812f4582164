/*
 * Models PDF functions: an abstract base holds the input and output counts with a [min, max] pair
 * per dimension, plus a factory and an identity function. parse checks the nesting depth, accepts
 * a stream, a dictionary or the name Identity, reads FunctionType and builds the matching
 * subclass, returning null on any error or when the new object's isOk is false. init fills m, n,
 * domain and range from a function dictionary, and the getters read those fields back. transform
 * writes its results into a caller-owned buffer starting at a given offset.
 */
namespace BRAROZO.X4D.PdfLib
{
    using System;
    using System.Globalization;

    [Serializable]
    abstract class Function
    {
        // generic
        public const int funcMaxInputs = 32;
        public const int funcMaxOutputs = 32;

        // sampled functions
        public const int sampledFuncMaxInputs = 16;

        // calculator functions
        public const int recursionLimit = 8;


        /// <summary>
        /// Allocates a two-element [min, max] pair for all 32 input and all 32 output slots up
        /// front, so init and IdentityFunction can assign domain[i][0] directly; the pre-increment
        /// loops run the index from 0 to 31.
        /// </summary>
        public Function()
        {
            int i = -1;
            while ((i = i + 1) < funcMaxInputs)
            {
                domain[i] = new double[2];
            }

            int j = -1;
            while ((j = j + 1) < funcMaxOutputs)
            {
                range[j] = new double[2];
            }
        }

        abstract public Function copy();

        /// <summary>
        /// Top-level entry point, which starts the nesting depth at 0.
        /// </summary>
        internal static Function parse(PdfObject funcObj)
        {
            return parse(funcObj, 0);
        }
        internal static Function parse(PdfObject funcObj, int recursion)
        {
            Function func;
            Dict funcDict;
            var funcType = new PdfObject();
            int funcTypeNum;

            // Depths 0 through 8 are accepted and depth 9 is rejected, which stops
            // self-referencing function graphs.
            if (recursion > recursionLimit)
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Loop detected in function objects");
                return null;
            }

            // For a stream the function's keys live in its dictionary; funcObj itself is still
            // passed to each constructor along with that dictionary.
            if (funcObj.isStream())
            {
                funcDict = funcObj.streamGetDict();
            }
            else if (funcObj.isDict())
            {
                funcDict = funcObj.getDict();
            }
            else if (funcObj.isName("Identity"))
            {
                return new IdentityFunction();
            }
            else
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Expected function dictionary or stream");
                return null;
            }
            // lookup fills funcType, which is freed on both the error path and the success path.
            if (!funcDict.lookup("FunctionType", funcType).isInt())
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Function type is missing or wrong type");
                funcType.Free();
                return null;
            }
            funcTypeNum = funcType.getInt();
            funcType.Free();
            if (funcTypeNum == 0)
            {
                func = new SampledFunction(funcObj, funcDict);
            }
            else if (funcTypeNum == 2)
            {
                func = new ExponentialFunction(funcObj, funcDict);
            }
            else if (funcTypeNum == 3)
            {
                // Only the stitching constructor receives the current depth, so the limit can
                // apply to the functions it contains.
                func = new StitchingFunction(funcObj, funcDict, recursion);
            }
            else if (funcTypeNum == 4)
            {
                func = new PostScriptFunction(funcObj, funcDict);
            }
            else
            {
                // Types such as 1 or 5 land here and are reported with position -1 and an error
                // category cast from 1.
                int errCode = 1;
                int pos = -1;
                CultureInfo culture = CultureInfo.InvariantCulture;
                string msg = "Unimplemented function type ({0:d})";
                var msgArgs = new object[1];
                msgArgs[0] = funcTypeNum;
                Error.error((Error.ErrorCategory)errCode, pos, String.Format(culture, msg, msgArgs));
                return null;
            }

            // A constructor can finish in a failed state; this check turns that into null, so
            // callers get either null or a usable function.
            if (!func.isOk())
            {
                return null;
            }

            return func;
        }

        /**
         * Read generic parts of function object
         * (domain and range)
         */
        public bool init(Dict dict)
        {
            var obj1 = new PdfObject();
            var obj2 = new PdfObject();
            int i;

            if (!dict.lookup("Domain", obj1).isArray())
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Function is missing domain");
                goto err1;
            }
            // Integer division counts complete pairs, e.g. a five-element Domain gives m = 2 and
            // its last value is ignored.
            m = obj1.arrayGetLength() / 2;
            // domain has only 32 slots, so a larger m is rejected before the loop indexes past
            // them.
            if (m > funcMaxInputs)
            {
                int errCode = 1;
                int pos = -1;
                CultureInfo culture = CultureInfo.InvariantCulture;
                string msg = "Functions with more than {0:d} inputs are unsupported";
                var msgArgs = new object[1];
                msgArgs[0] = funcMaxInputs;
                Error.error((Error.ErrorCategory)errCode, pos, String.Format(culture, msg, msgArgs));
                goto err1;
            }

            // Elements 2i and 2i+1 become the min and max of input i, e.g. Domain [0 1 -1 1] gives
            // input 1 the bounds [-1, 1].
            for (i = 0; i < m; ++i)
            {
                obj1.arrayGet(2 * i, obj2);
                if (!obj2.isNum())
                {
                    Error.error(Error.ErrorCategory.errSyntaxError, -1, "Illegal value in function domain array");
                    // err2 frees obj2 and then falls through to err1, which frees obj1; paths
                    // where obj2 holds nothing jump straight to err1.
                    goto err2;
                }
                domain[i][0] = obj2.getNum();
                obj2.Free();
                obj1.arrayGet((2 * i) + 1, obj2);
                if (!obj2.isNum())
                {
                    Error.error(Error.ErrorCategory.errSyntaxError, -1, "Illegal value in function domain array");
                    goto err2;
                }
                domain[i][1] = obj2.getNum();
                obj2.Free();
            }
            obj1.Free();

            // Range is optional: without it n stays 0 and hasRange stays false.
            hasRange = false;
            n = 0;
            if (dict.lookup("Range", obj1).isArray())
            {
                hasRange = true;
                n = obj1.arrayGetLength() / 2;
                if (n > funcMaxOutputs)
                {
                    int errCode = 1;
                    int pos = -1;
                    CultureInfo culture = CultureInfo.InvariantCulture;
                    string msg = "Functions with more than {0:d} outputs are unsupported";
                    var msgArgs = new object[1];
                    msgArgs[0] = funcMaxOutputs;
                    Error.error((Error.ErrorCategory)errCode, pos, String.Format(culture, msg, msgArgs));
                    goto err1;
                }

                for (i = 0; i < n; ++i)
                {
                    obj1.arrayGet(2 * i, obj2);
                    if (!obj2.isNum())
                    {
                        Error.error(Error.ErrorCategory.errSyntaxError, -1, "Illegal value in function range array");
                        goto err2;
                    }
                    range[i][0] = obj2.getNum();
                    obj2.Free();
                    obj1.arrayGet((2 * i) + 1, obj2);
                    if (!obj2.isNum())
                    {
                        Error.error(Error.ErrorCategory.errSyntaxError, -1, "Illegal value in function range array");
                        goto err2;
                    }
                    range[i][1] = obj2.getNum();
                    obj2.Free();
                }
            }
            // obj1 is freed whether or not Range was an array, because lookup filled it in either
            // case.
            obj1.Free();

            return true;

            err2:
            obj2.Free();
            err1:
            obj1.Free();
            return false;
        }

        abstract public int getType();

        /**
         * Transform function values:
         * input[inputSize] holds the input values;
         * output[] points to a buffer for the output values,
         * which will be placed at output[outindex].
         */
        abstract public void transform(double[] input, double[] output, int outindex);

        // Size of input/output vectors
        public int getInputSize() { return m; }
        /// <summary>
        /// Returns n, which is 0 unless init found a Range array.
        /// </summary>
        public int getOutputSize() { return n; }

        // Min/max values for i'th input dimension
        public double getDomainMin(int i) { return domain[i][0]; }
        /// <summary>
        /// The index is not checked against m, so only i below 32 avoids an
        /// IndexOutOfRangeException.
        /// </summary>
        public double getDomainMax(int i) { return domain[i][1]; }

        // Min/max values for i'th output dimension (if hasRange)
        public double getRangeMin(int i) { return range[i][0]; }
        public double getRangeMax(int i) { return range[i][1]; }
        public bool getHasRange() { return hasRange; }

        abstract public bool isOk();

        /// <summary>
        /// Number of inputs, set by init or the identity constructor.
        /// </summary>
        protected int m;
        /// <summary>
        /// Number of outputs, 0 when no Range was read.
        /// </summary>
        protected int n;
        protected double[][] domain = new double[funcMaxInputs][];
        protected double[][] range = new double[funcMaxOutputs][];
        protected bool hasRange;
    };

    /**
     * Identity Function:  y[i] = x[i]
     */
    [Serializable]
    class IdentityFunction : Function
    {
        public IdentityFunction()
        {
            // All 32 inputs and outputs are active, each input with the domain [0, 1].
            m = n = funcMaxInputs;
            for (int i = 0; i < funcMaxInputs; i++)
            {
                domain[i][0] = 0;
                domain[i][1] = 1;
            }
            hasRange = false;
        }

        public override Function copy()
        {
            // There is no state beyond what the constructor sets, so a fresh instance serves as
            // the copy.
            return new IdentityFunction();
        }

        public override int getType()
        {
            // -1 keeps this type apart from the FunctionType numbers 0, 2, 3 and 4 that parse
            // accepts.
            return -1;
        }

        public override void transform(double[] input, double[] output, int outindex)
        {
            // Always copies all 32 values, so input needs at least 32 entries and output at least
            // outindex + 32, e.g. outindex 3 writes output[3] through output[34].
            for (int i = 0; i < (int)funcMaxOutputs; i++)
            {
                output[i + outindex] = input[i];
            }
        }

        public override bool isOk()
        {
            return true;
        }
    };
}
