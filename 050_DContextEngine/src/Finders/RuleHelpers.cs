/*
 * Evaluates rule expressions over values found in a document, working on single values and on
 * arrays. The comparison, logical and arithmetic helpers follow one pattern. An array combined
 * with a single value applies the operator to each element. Two arrays are combined position by
 * position, and an operator-specific rule fills positions that only the longer array has.
 * CATDBValues looks up a class in CatDB4Context, filtered by the shared Constraints table, which
 * callers fill beforehand. SF2Values and SF2Boxes return search results for the document in
 * TableFinder.StaticSuperDocId, which must be set first. Those results are read once per search
 * name and cached until that id changes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

namespace DContextEngine.Finders
{
    using DCID = Zendelor.DCID.Interop;
    using DCore = Zendelor.DCore.Interop;
    using DRecoResultInterop = Zendelor.DRecoResult.Interop;
    using System.Xml.Linq;
    using System.Web;


    /// <summary>
    /// Every member is static, so Constraints and the search cache are shared by all callers in the
    /// process. Most comparison and logical helpers size arrays with GetUpperBound(0) + 1, the
    /// length of the first dimension. The two-array arithmetic helpers use Length. A null array or
    /// null element raises an exception in all the array helpers except IsEmpty and IsNotEmpty,
    /// which return null for a null list.
    /// </summary>
    public static class RuleHelpers
    {
        /// <summary>
        /// Returns the value used for comparison of real values (C# limit is 16 fractional digits)
        /// </summary>
        public static Double ArithmeticTolerance { get { return ContextGlobals.gArithmeticTolerance; } }

        /// <summary>
        /// Keyed by class name; CATDBValues reads the entry whose key is the first part of its
        /// argument. Each Pair's Key names a field, and the text after the first dot of its Value
        /// becomes the search value for that field. Entries stay in force for every later query on
        /// that class until a caller changes the table.
        /// </summary>
        public static ConstraintList Constraints = new ConstraintList();

        /// <summary>
        /// Returns an ArrayResult with the results of the database query
        /// </summary>
        /// <param name="CheckValue">Giving a class with constrained list can limit the result list dynamically</param>
        public static ArrayResult CATDBValues(string CheckValue)
        {
            // Used twice: first as the number of constraint pairs, then reused at the FullMatch
            // call as the number of ids it returned.
            Int32 CountConstraints = 0;
            // Looking for constrained search
            string[] Check0 = CheckValue.Split('.');
            // An argument with fewer than two dot-separated parts returns null, not an empty
            // ArrayResult, so callers must test for null. Parts after the second are ignored:
            // "Vendor.Name.Extra" behaves like "Vendor.Name".
            if (Check0.GetUpperBound(0) < 1) return null;

            
            // For "Vendor.Name", CLASS becomes "Vendor" and perspective becomes "Name", the
            // perspective later passed to Select for every matched id.
            string CLASS = Check0[0]; // the class to search in
            string perspective = Check0[1]; // the perspective in the output is wanted

            // Context search constraints on the searchable fields
            List<Pair> Constraints = new List<Pair>();
            // This local list shadows the static field, so the static table has to be reached
            // through the class name. When the table has no entry for the class, the count stays
            // zero and FullMatch gets empty field and value arrays.
            if (RuleHelpers.Constraints.ContainsKey(CLASS))
            {
                Constraints = RuleHelpers.Constraints[CLASS];
                CountConstraints = Constraints.Count;
            }

            // Converting the constraining Pair list into two arrays
            string[] Fields = new string[CountConstraints];
            string[] Values = new string[CountConstraints];
            for (int i = 0; i < CountConstraints; i++)
            {
                // Fields and Values are positional: Fields[i] is searched for Values[i], so both
                // arrays are filled in the same loop from the same Pair.
                Fields[i] = Constraints[i].Key;
                // The appended dot guarantees that index 1 exists. A Value of "Vendor.ACME"
                // becomes "Vendor.ACME." and yields "ACME". A Value of "ACME" becomes "ACME." and
                // yields the empty string. Only the text between the first and second dot
                // survives.
                Values[i] = (Constraints[i].Value + ".").Split('.')[1];
            }

            // The cast to object[] throws InvalidCastException if FullMatch returns any other
            // type. The last two arguments are passed through unchanged.
            object[] tResult = (object[])CatDB4Context.FullMatch(CLASS, Fields, Values, new object[] { 0 }, 100);
                
            // From here CountConstraints holds the number of matched ids, which sets the size of
            // the output array.
            CountConstraints = tResult.GetUpperBound(0) + 1;

            string[] Check1 = new string[CountConstraints];
            for (int i = 0; i < CountConstraints; i++)
            {
                // Each hit must be a boxed Int32: unboxing needs the exact type, so a boxed long
                // or short would throw here.
                Int32 tId = (Int32)tResult[i];
                // One Select call per hit, so N matches cost N lookups. Output order follows the
                // order of ids returned by FullMatch.
                string tFoundValue = CatDB4Context.Select(CLASS, perspective, tId);
                Check1[i] = tFoundValue;
            }
            return new ArrayResult(Check1);
        }
        /// <summary>
        /// Case x[] < y
        /// </summary>
        public static bool[] Less(System.Array MultiArr, object Single)
        {
            try
            {
                // The result has one entry per element of the first dimension; an empty array
                // gives an empty result without calling CompareTo.
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[ArraySize];
                for(int i=0;i<ArraySize;i++)
                {
                     // An element that is not IComparable fails this cast with
                     // InvalidCastException, and a null element fails at CompareTo with
                     // NullReferenceException. Built-in types such as Double throw
                     // ArgumentException when Single is boxed as a different type, for example a
                     // double element against an int.
                     System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    // Example: elements 1.0, 5.0, 3.0 against 4.0 give true, false, true.
                    Check[i] = (el.CompareTo(Single) < 0);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                // The bare throw rethrows the same exception with its stack trace intact, so
                // callers see the original failure; every array helper in this class ends with the
                // same catch.
                throw;
            }
        }
  
        /// <summary>
        /// Case x < y[] 
        /// </summary>
        public static bool[] Less(object Single, System.Array MultiArr)
        {
            // x < y[i] holds exactly when y[i] > x, so the arguments are swapped into Greater;
            // CompareTo is then called on the array element, not on Single.
            return Greater(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] < y[] 
        /// </summary>
        public static bool[] Less(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                // The result takes the longer length; only the first CSize positions are compared
                // pairwise.
                Int32 ASize = Math.Max(Size1, Size2);
                bool[] Result = new bool[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    // GetValue returns object, so this call binds at compile time to Less(object,
                    // object) even when the elements are themselves arrays.
                    Result[i] = Less(MultiArr1.GetValue(i), MultiArr2.GetValue(i));
                }
                // Positions present in only one array count as not less. Example: 1, 5, 3 against
                // 2, 4 gives true, false, false.
                for (int i = CSize; i < ASize; i++) Result[i] = false;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x < y   
        /// </summary>
        public static bool Less(object Smaller, object Bigger)
        {
            // Both operands are cast, so a right operand that is not IComparable throws here even
            // though only the left operand's CompareTo is called.
            System.IComparable SmallerAsComparable = (System.IComparable)Smaller;
            System.IComparable BiggerAsComparable = (System.IComparable)Bigger;
            return (SmallerAsComparable.CompareTo(BiggerAsComparable) < 0);
        }

        /// <summary>
        /// Case x[] <= y
        /// </summary>
        public static bool[] LessEqual(System.Array MultiArr, object Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[ArraySize];
                for (int i = 0; i < ArraySize; i++)
                {
                    System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    // Example: 1, 4, 6 against 4 gives true, true, false.
                    Check[i] = (el.CompareTo(Single) <= 0);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x <= y[] 
        /// </summary>
        public static bool[] LessEqual(object Single, System.Array MultiArr)
        {
            // x <= y[i] holds exactly when y[i] >= x, so the call is turned around into
            // GreaterEqual with the array first.
            return GreaterEqual(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] <= y[]
        /// </summary>
        public static bool[] LessEqual(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                bool[] Result = new bool[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = LessEqual(MultiArr1.GetValue(i), MultiArr2.GetValue(i));
                }
                // Unpaired positions count as false, matching the other ordering comparisons.
                for (int i = CSize; i < ASize; i++) Result[i] = false;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x <= y   
        /// </summary>
        public static bool LessEqual(object Smaller, object Bigger)
        {
            System.IComparable SmallerAsComparable = (System.IComparable)Smaller;
            System.IComparable BiggerAsComparable = (System.IComparable)Bigger;
            // Exactly one CompareTo call; equality is what CompareTo reports as 0, not what Equals
            // reports.
            return (SmallerAsComparable.CompareTo(BiggerAsComparable) <= 0);
        }
        /// <summary>
        /// Case x[] == y
        /// </summary>
        public static bool[] EachEqual(System.Array MultiArr, object Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[ArraySize];
                for (int i = 0; i < ArraySize; i++)
                {
                    System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    // Equality is decided by CompareTo, so strings follow String.CompareTo, which
                    // is culture-sensitive and case-sensitive: "a" and "A" do not match. Example:
                    // 2, 3, 2 against 2 gives true, false, true.
                    Check[i] = (el.CompareTo(Single) == 0);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Case x == y[] 
        /// </summary>
        public static bool[] EachEqual(object Single, System.Array MultiArr)
        {
            // Equality is symmetric here because CompareTo is always called on the array element,
            // whichever side the caller put it on.
            return EachEqual(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] == y[]
        /// </summary>
        public static bool[] EachEqual(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                bool[] Result = new bool[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    // Binds to Equal(object, object), the only overload that accepts two object
                    // arguments.
                    Result[i] = Equal(MultiArr1.GetValue(i), MultiArr2.GetValue(i));
                }
                // Unpaired positions count as not equal-to, so the result is false there.
                for (int i = CSize; i < ASize; i++) Result[i] = false;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
       

        /// <summary>
        /// Case x[] != y
        /// </summary>
        public static bool[] NotEqual(System.Array MultiArr, object Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[ArraySize];
                for (int i = 0; i < ArraySize; i++)
                {
                    System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    // Same test as EachEqual with the result inverted, so the same casting and
                    // type-mismatch exceptions apply.
                    Check[i] = (el.CompareTo(Single) != 0);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x != y[] 
        /// </summary>
        public static bool[] NotEqual(object Single, System.Array MultiArr)
        {
            return NotEqual(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] != y[]
        /// </summary>
        public static bool[] NotEqual(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                bool[] Result = new bool[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = NotEqual(MultiArr1.GetValue(i), MultiArr2.GetValue(i));
                }
                // Unlike the other comparisons, unpaired positions are true: an element with no
                // partner counts as different. Example: 1, 2, 3 against 1 gives false, true, true.
                for (int i = CSize; i < ASize; i++) Result[i] = true;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Case x != y   
        /// </summary>
        public static bool NotEqual(object Smaller, object Bigger)
        {
           // Defined as the negation of Equal, so it needs both operands to be IComparable, with
           // matching types for built-in values.
           return !Equal(Smaller, Bigger);
        }

        /// <summary>
        /// Case x[] >= y
        /// </summary>
        public static bool[] GreaterEqual(System.Array MultiArr, object Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[ArraySize];
                for (int i = 0; i < ArraySize; i++)
                {
                    System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    // Example: 1, 4, 6 against 4 gives false, true, true.
                    Check[i] = (el.CompareTo(Single) >= 0);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x >= y[] 
        /// </summary>
        public static bool[] GreaterEqual(object Single, System.Array MultiArr)
        {
            // x >= y[i] holds exactly when y[i] <= x, so the array is passed first to LessEqual.
            return LessEqual(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] >= y[]
        /// </summary>
        public static bool[] GreaterEqual(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                bool[] Result = new bool[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = GreaterEqual(MultiArr1.GetValue(i), MultiArr2.GetValue(i));
                }
                // Unpaired positions count as false.
                for (int i = CSize; i < ASize; i++) Result[i] = false;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Case x >= y   
        /// </summary>
        public static bool GreaterEqual(object Bigger, object Smaller)
        {
            System.IComparable SmallerAsComparable = (System.IComparable)Smaller;
            System.IComparable BiggerAsComparable = (System.IComparable)Bigger;
            // The first argument is compared against the second; the parameter names do not change
            // the test, which is first >= second.
            return (BiggerAsComparable.CompareTo(SmallerAsComparable) >= 0);
        }
        
        /// <summary>
        /// Case x[] > y
        /// </summary>
        public static bool[] Greater(System.Array MultiArr, object Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[ArraySize];
                for (int i = 0; i < ArraySize; i++)
                {
                    System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    // Example: 1, 5, 3 against 4 gives false, true, false.
                    Check[i] = (el.CompareTo(Single) > 0);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x > y[] 
        /// </summary>
        public static bool[] Greater(object Single, System.Array MultiArr)
        {
            // x > y[i] holds exactly when y[i] < x, so the array is passed first to Less.
            return Less(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] > y[]
        /// </summary>
        public static bool[] Greater(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                bool[] Result = new bool[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = Greater(MultiArr1.GetValue(i), MultiArr2.GetValue(i));
                }
                // Unpaired positions count as false.
                for (int i = CSize; i < ASize; i++) Result[i] = false;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Case x > y   
        /// </summary>
        public static bool Greater(object Bigger, object Smaller)
        {
            System.IComparable SmallerAsComparable = (System.IComparable)Smaller;
            System.IComparable BiggerAsComparable  = (System.IComparable)Bigger;
            // The first argument is compared against the second, first > second; the parameter
            // names do not change the order.
            return (BiggerAsComparable.CompareTo(SmallerAsComparable) > 0);
        }
        /// <summary>
        /// Case x[] has y
        /// </summary>
        public static bool Equal(System.Array MultiArr, object Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                // Unlike EachEqual, this returns one bool: true as soon as any element matches
                // Single, false for an empty array or no match.
                bool Check = false;
                for (int i = 0; i < ArraySize; i++)
                {
                    System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    // The loop stops at the first match, so later elements are never cast. An
                    // element that is not IComparable after a match does not throw.
                    if (el.CompareTo(Single) == 0) return true;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
       
        /// <summary>
        /// Case x has y[] 
        /// </summary>
        public static bool Equal(object Single, System.Array MultiArr)
        {
            // Membership does not depend on argument order, so this only reorders the call.
            return Equal(MultiArr, Single);
        }
        /// <summary>
        /// ToArray copies the list into a new object[], which is a System.Array, so the call binds
        /// to Equal(Array, object) and tests membership.
        /// </summary>
        public static bool Equal(List<object> Listed, object Single)
        {
            return Equal(Listed.ToArray(), Single);
        }
        public static bool Equal(object Single, List<object> Listed)
        {
            return Equal(Listed.ToArray(), Single);
        }

        /// <summary>
        /// The double[] from ToArray and the boxed Single go to Equal(Array, object). Each element
        /// is boxed as a double, so Double.CompareTo sees matching types; NaN matches NaN because
        /// CompareTo treats two NaNs as equal.
        /// </summary>
        public static bool Equal(List<double> Listed, double Single)
        {
            return Equal(Listed.ToArray(), Single);
        }

        public static bool Equal(double Single, List<double> Listed)
        {
            return Equal(Listed.ToArray(), Single);
        }

        /// <summary>
        /// String membership goes through String.CompareTo, so the match is culture-sensitive and
        /// case-sensitive.
        /// </summary>
        public static bool Equal(List<string> Listed, string Single)
        {
            return Equal(Listed.ToArray(), Single);
        }

        public static bool Equal(string Single, List<string> Listed)
        {
            return Equal(Listed.ToArray(), Single);
        }

        /// <summary>
        /// DateTime.CompareTo compares ticks only, so two values with the same ticks but different
        /// Kind count as equal.
        /// </summary>
        public static bool Equal(List<DateTime> Listed, DateTime Single)
        {
            return Equal(Listed.ToArray(), Single);
        }

        public static bool Equal(DateTime Single, List<DateTime> Listed)
        {
            return Equal(Listed.ToArray(), Single);
        }
        /// <summary>
        /// Case x = y   
        /// </summary>
        public static bool Equal(object Smaller, object Bigger)
        {
            // Both operands must be IComparable. For built-in values the runtime types must agree,
            // since a boxed int against a boxed double throws ArgumentException instead of
            // returning false.
            System.IComparable SmallerAsComparable = (System.IComparable)Smaller;
            System.IComparable Biggero = (System.IComparable)Bigger;
            return (SmallerAsComparable.CompareTo(Biggero) == 0);
        }
        /// <summary>
        /// Case x[] == y
        /// </summary>
        public static bool[] EqualMatch(System.Array MultiArr, object Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                // Per-element counterpart of Equal(Array, object), returning one flag per element
                // just as EachEqual(Array, object) does. For a one-dimensional array, Length
                // equals the loop count.
                bool[] Check = new bool[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    System.IComparable el = (System.IComparable)MultiArr.GetValue(i);
                    Check[i] = (el.CompareTo(Single) == 0);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Case x == y[] 
        /// </summary>
        public static bool[] EqualMatch(object Single, System.Array MultiArr)
        {
            // Equality is symmetric, so the array is simply moved to the first argument.
            return EqualMatch(MultiArr, Single);
        }

        /// <summary>
        /// ToArray gives a double[], so Single is boxed as a double and every CompareTo compares
        /// matching types.
        /// </summary>
        public static bool[] EqualMatch(List<double> Listed, double Single)
        {
            return EqualMatch(Listed.ToArray(), Single);
        }

        public static bool[] EqualMatch(double Single, List<double> Listed)
        {
            return EqualMatch(Listed.ToArray(), Single);
        }
        /// <summary>
        /// Case x AND y
        /// </summary>
        public static bool AND(bool Op1, bool Op2)
        {
            // Both operands are already evaluated by the caller, so there is no short-circuit
            // benefit here.
            return Op1 && Op2;
        }
        /// <summary>
        /// Case x[] AND y
        /// </summary>
        public static bool[] AND(System.Array MultiArr, bool Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    // Every element must be a boxed bool; anything else throws
                    // InvalidCastException.
                    bool el = (bool)MultiArr.GetValue(i);
                    Check[i] = el && Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x AND y[] 
        /// </summary>
        public static bool[] AND(bool Single, System.Array MultiArr)
        {
            // AND is symmetric, so the argument order is only swapped.
            return AND(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] AND y[]
        /// </summary>
        public static bool[] AND(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                bool[] Result = new bool[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    // The casts also require bool elements in both arrays for the overlapping
                    // positions.
                    Result[i] = AND((bool)MultiArr1.GetValue(i), (bool)MultiArr2.GetValue(i));
                }
                // Filling with false is the same as padding the shorter array with false, since x
                // AND false is false.
                for (int i = CSize; i < ASize; i++) Result[i] = false;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Case x OR y
        /// </summary>
        public static bool OR(bool Op1, bool Op2)
        {
            return Op1 || Op2;
        }
        /// <summary>
        /// Case x[] OR y
        /// </summary>
        public static bool[] OR(System.Array MultiArr, bool Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    bool el = (bool)MultiArr.GetValue(i);
                    Check[i] = el || Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x OR y[] 
        /// </summary>
        public static bool[] OR(bool Single, System.Array MultiArr)
        {
            return OR(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] OR y[]
        /// </summary>
        public static bool[] OR(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                System.Array Longer = MultiArr1;
                // On equal lengths Longer stays MultiArr1, but then the tail loop does not run, so
                // the choice does not matter.
                if (Size2 > Size1) Longer = MultiArr2;
                bool[] Result = new bool[ASize];
                
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = OR((bool)MultiArr1.GetValue(i), (bool)MultiArr2.GetValue(i));
                }
                // Copying the longer array's values is the same as padding the shorter one with
                // false, since x OR false is x. Example: true, false, true OR false gives true,
                // false, true.
                for (int i = CSize; i < ASize; i++) Result[i] = (bool)Longer.GetValue(i);
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Case x XOR y
        /// </summary>
        public static bool XOR(bool Op1, bool Op2)
        {
            // Exclusive or: true when exactly one operand is true.
            return Op1 ^ Op2;
        }
        /// <summary>
        /// Case x[] XOR y
        /// </summary>
        public static bool[] XOR(System.Array MultiArr, bool Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                bool[] Check = new bool[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    bool el = (bool)MultiArr.GetValue(i);
                    // Example: true, false XOR true gives false, true.
                    Check[i] = el ^ Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Case x XOR y[] 
        /// </summary>
        public static bool[] XOR(bool Single, System.Array MultiArr)
        {
            // XOR is symmetric, so the argument order is only swapped.
            return XOR(MultiArr, Single);
        }
        /// <summary>
        /// Case x[] XOR y[]
        /// </summary>
        public static bool[] XOR(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.GetUpperBound(0) + 1;
                Int32 Size2 = MultiArr2.GetUpperBound(0) + 1;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                System.Array Longer = MultiArr1;
                if (Size2 > Size1) Longer = MultiArr2;
                bool[] Result = new bool[ASize];

                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = XOR((bool)MultiArr1.GetValue(i), (bool)MultiArr2.GetValue(i));
                }
                // Copying the longer array's values is the same as padding with false, since x XOR
                // false is x.
                for (int i = CSize; i < ASize; i++) Result[i] = (bool)Longer.GetValue(i);
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }        

        /// <summary>
        /// Id of the document the cached searches belong to; ReadSF2 compares it with
        /// TableFinder.StaticSuperDocId to decide whether the cache is still valid.
        /// </summary>
        static string StaticSuperDocId = null;
        /// <summary>
        /// FoundSearches, FoundValues and FoundBoxes are keyed by search name and are replaced
        /// together when the document changes. For one name, FoundValues and FoundBoxes hold lists
        /// of equal length whose entries correspond by index.
        /// </summary>
        static Dictionary<string, List<IRecoItem>> FoundSearches = new Dictionary<string, List<IRecoItem>>();
        static Dictionary<string, List<object>> FoundValues = new Dictionary<string, List<object>>();
        static Dictionary<string, Rectangles> FoundBoxes = new Dictionary<string, Rectangles>();

        /// <summary>
        /// Fills the cache for one search name at most once per document. Later calls for the same
        /// name return at the presence check without searching again.
        /// </summary>
        private static void ReadSF2(string SearchName)
        {
            // Searches the active document for a certain search
            // Ensures validity until StaticSuperDocId changes
            if (StaticSuperDocId != TableFinder.StaticSuperDocId)
            {
                // New dictionaries are assigned rather than cleared, so lists handed out earlier
                // keep their old contents but are no longer reachable through the cache.
                StaticSuperDocId = TableFinder.StaticSuperDocId;
                FoundSearches = new Dictionary<string, List<IRecoItem>>();
                FoundValues = new Dictionary<string, List<object>>();
                FoundBoxes = new Dictionary<string, Rectangles>();
            }

            // Presence of the name marks it as already read, including earlier reads that found
            // nothing. A failed or empty search is not retried until the document id changes.
            if (FoundValues.ContainsKey(SearchName)) return;
            // The entries are created before searching, so SF2Values and SF2Boxes can index the
            // dictionaries without a missing key, even when the search returns null below.
            FoundValues.Add(SearchName, new List<object>());
            FoundSearches.Add(SearchName, new List<IRecoItem>());
            FoundBoxes.Add(SearchName, new Rectangles());

            List<IRecoItem> Found = FoundSearches[SearchName];
            DCore.SuperDoc doc = Externals.GetDocSuperDocFromId(StaticSuperDocId);
            // The search uses TableFinder.StaticRID as well, but only the document id is part of
            // the cache check. A change to StaticRID alone does not refresh cached names.
            BRAROZO.X4D.SearchField2.Interface.SearchResult FindResult = BRAROZO.X4D.Context.Internal.SearchField.Result(doc, TableFinder.StaticRID, SearchName);
            
            // A null result leaves the empty lists created above in the cache.
            if (FindResult == null)
                return;
            // The template's region type is read once per name, and the same parsing rule is
            // applied to every alternative.
            DCID.IRegionTemplate SearchTemplate = Externals.CIDRegionTemplate(SearchName);

            Rectangles FoundBoxList = RuleHelpers.FoundBoxes[SearchName];
            List<object> FoundValueList = RuleHelpers.FoundValues[SearchName];

			foreach (var item in FindResult.Alternatives)
			{
                switch (SearchTemplate.RegionType)
                {
                    case DCID.ERegionType.ERegTypeNumber:
                    case DCID.ERegionType.ERegTypeInteger:
                        double value;
                        // NumberStyles.Any with the invariant culture reads a comma as a group
                        // separator and a dot as the decimal point, so "1,234.50" becomes 1234.5.
                        // Integer regions are parsed and stored as double too.
                        if (System.Double.TryParse(item.Value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out value))
                        {
                            // Box and value are added together, and only on a successful parse,
                            // which keeps the two lists index-aligned; an unparsable alternative
                            // drops both.
                            FoundBoxList.Add(item.BoundingBox);
                            FoundValueList.Add(value);
                        }
                        break;
                    case DCID.ERegionType.ERegTypeText:
                        // Text alternatives are kept as the raw string with no parsing, so every
                        // alternative is kept.
                        FoundBoxList.Add(item.BoundingBox);
                        FoundValueList.Add(item.Value);
                        break;
                    case DCID.ERegionType.ERegTypeDate:
                        DateTime date = DateTime.Now;
                        // DateTime.TryParse here uses the current culture, so the same text can
                        // parse differently on machines with different settings. The initial
                        // DateTime.Now is replaced by TryParse in either outcome.
                        if (DateTime.TryParse(item.Value, out date))
                        {
                            FoundBoxList.Add(item.BoundingBox);
                            FoundValueList.Add(date);
                        }
                        break;
                    // Time and timepoint regions, and any other type, add nothing, so such
                    // searches give empty lists.
                    case DCID.ERegionType.ERegTypeTime:
                        break;
                    case DCID.ERegionType.ERegTypeTimepoint:
                        break;
                    default:
                        break;
                }
            }
        }
        /// <summary>
        /// Returns the cached list itself, so repeated calls in one document get the same object,
        /// and changes made by a caller are seen by later callers. Elements are double, string or
        /// DateTime depending on the region type.
        /// </summary>
        public static List<object> SF2Values(String SearchName)
        {
            ReadSF2(SearchName);
            return FoundValues[SearchName];
        }
        /// <summary>
        /// The i-th box is where the i-th value of SF2Values was found; calling either method first
        /// fills both caches.
        /// </summary>
        public static Rectangles SF2Boxes(String SearchName)
        {
            ReadSF2(SearchName);
            return FoundBoxes[SearchName];
        }

        /// <summary>
        /// Null input gives null, not an empty array. Rectangle.IsEmpty is true only when X, Y,
        /// Width and Height are all zero, so a zero-size box at a non-zero position is not empty.
        /// </summary>
        public static bool[] IsEmpty(List<System.Drawing.Rectangle> Boxes)
        {
            if (Boxes == null)
                return null;
            Int32 Size = Boxes.Count;
            bool[] Result = new bool[Size];
            for (int t = 0; t < Size; t++)
                Result[t] = Boxes[t].IsEmpty;
            return Result;
        }

        /// <summary>
        /// Element-wise complement of IsEmpty with the same null rule: true for any box with a
        /// non-zero coordinate or size.
        /// </summary>
        public static bool[] IsNotEmpty(List<System.Drawing.Rectangle> Boxes)
        {
            if (Boxes == null)
                return null;
            Int32 Size = Boxes.Count;
            bool[] Result = new bool[Size];
            for (int t = 0; t < Size; t++)
                Result[t] = !Boxes[t].IsEmpty;
            return Result;
        }

        /// <summary>
        /// Case single AND single 
        /// </summary>
        public static bool And(bool X1, bool X2)
        {
            // Same operation as AND but used with the typed bool[] overloads below, which need no
            // casting of elements.
            return X1 && X2;
        }

        /// <summary>
        /// Case [] AND {single]
        /// </summary>
        public static bool[] And(bool[] X1, bool X2)
        {
            // A null X1 throws NullReferenceException; an empty X1 gives an empty result.
            Int32 Size = X1.GetUpperBound(0) + 1;
            bool[] Result = new bool[Size];
            for (int t = 0; t < Size; t++) Result[t] = X1[t] && X2;
            return Result;
        }

        /// <summary>
        /// Case {single]  AND []
        /// </summary>
        public static bool[] And(bool X1, bool[] X2)
        {
            // AND is symmetric, so the array is moved to the first argument.
            return And(X2, X1);
        }

        public static bool[] And(bool[] X1, bool[] X2)
        {
            Int32 Size1 = X1.GetUpperBound(0) + 1;
            Int32 Size2 = X2.GetUpperBound(0) + 1;
            Int32 CSize = Math.Min(Size1, Size2);
            Int32 ASize = Math.Max(Size1, Size2);
            bool[] Result = new bool[ASize];
            for (int t = 0; t < CSize; t++) Result[t] = X1[t] && X2[t];
            // Unpaired positions are false. Example: true, true, true And true gives true, true,
            // false.
            for (int t = CSize; t < ASize; t++) Result[t] = false;
            return Result;
        }
            
            /// <summary>
        /// Case single Or single 
        /// </summary>
        public static bool Or(bool X1, bool X2)
        {
            return X1 || X2;
        }

        /// <summary>
        /// Case {} Or {single]
        /// </summary>
        public static bool[] Or(bool[] X1, bool X2)
        {
            Int32 Size = X1.GetUpperBound(0) + 1;
            bool[] Result = new bool[Size];
            for (int t = 0; t < Size; t++) Result[t] = X1[t] || X2;
            return Result;
        }

        /// <summary>
        /// Case {single]  Or {}
        /// </summary>
        public static bool[] Or(bool X1, bool[] X2)
        {
            return Or(X2, X1);
        }

        public static bool[] Or(bool[] X1, bool[] X2)
        {
            Int32 Size1 = X1.GetUpperBound(0) + 1;
            Int32 Size2 = X2.GetUpperBound(0) + 1;
            Int32 CSize = Math.Min(Size1, Size2);
            Int32 ASize = Math.Max(Size1, Size2);
            bool[] Result = new bool[ASize];
            bool[] Longer = X1;
            // On equal lengths Longer becomes X2, but no tail remains to copy.
            if (Size2 == ASize) Longer = X2;
            for (int t = 0; t < CSize; t++) Result[t] = X1[t] || X2[t];
            // The tail comes from the longer array, as if the shorter one were padded with false.
            // Example: false Or false, true, false gives false, true, false.
            for (int t = CSize; t < ASize; t++) Result[t] = Longer[t];
            return Result;
        }
        public static bool Check(bool X)
        {
            // Lets rule code apply Check to either a single result or an element-wise result.
            return X;
        }
        public static bool Check(bool[] X)
        {
            // Reduces an element-wise result to one decision: true if any element is true. An
            // empty array gives false, and a null array throws.
            foreach (bool t in X)
                if (t) return true;
            return false;

        }
        #region ********************** arithmetic ***************************

        /// <summary>
        /// Operates the plus between singles 
        /// </summary>
        public static double ADD(double Op1, double Op2)
        {
            // Plain double addition; overflow gives infinity rather than an exception.
            return Op1 + Op2;
        }

        /// <summary>
        /// The plus between an array and a single
        /// </summary>
        public static double[] ADD(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    // Unboxing needs an exact boxed double, so an int[] or float[] throws
                    // InvalidCastException here, even though the values would convert.
                    double el = (double)MultiArr.GetValue(i);
                    Check[i] = el + Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The plus between a single and an array 
        /// </summary>
        public static double[] ADD(double Single, System.Array MultiArr)
        {
            // Addition is commutative, so the array is moved to the first argument.
            return ADD(MultiArr, Single);
        }
        /// <summary>
        /// The plus between two arrays 
        /// </summary>
        public static double[] ADD(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                // Both sizes use Length, which for a one-dimensional array is the element count.
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = ADD((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // Only one of the two tail loops can run, since the other starts at ASize. Values
                // without a partner are copied, as if the missing side were 0. Example: 1, 2, 3
                // plus 10 gives 11, 2, 3.
                for (int i = Size2; i < ASize; i++) Result[i] = (double)MultiArr1.GetValue(i);
                for (int i = Size1; i < ASize; i++) Result[i] = (double)MultiArr2.GetValue(i);
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The minus between two singles 
        /// </summary>
        public static double SUB(double Op1, double Op2)
        {
            // Plain double subtraction.
            return Op1 - Op2;
        }

        /// <summary>
        /// The minus between an array and a single
        /// </summary>
        public static double[] SUB(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    Check[i] = el - Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The minus between a single and an array 
        /// </summary>
        public static double[] SUB(double Single, System.Array MultiArr)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Subtraction is not commutative, so this overload cannot delegate by swapping
                    // arguments and computes Single - el directly.
                    Check[i] = Single - el;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// The minus between two arrays 
        /// </summary>
        public static double[] SUB(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = SUB((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // First-only elements are kept and second-only elements are negated, as if the
                // missing side were 0. Example: 5 minus 1, 2, 3 gives 4, -2, -3.
                for (int i = Size2; i < ASize; i++) Result[i] = (double)MultiArr1.GetValue(i);
                for (int i = Size1; i < ASize; i++) Result[i] = -(double)MultiArr2.GetValue(i);
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// The multiplication between two singles 
        /// </summary>
        public static double MUL(double Op1, double Op2)
        {
            // Plain double multiplication.
            return Op1 * Op2;
        }

        /// <summary>
        /// The multiplication between an array and a single
        /// </summary>
        public static double[] MUL(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    Check[i] = el * Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The multiplication between a single and an array 
        /// </summary>
        public static double[] MUL(double Single, System.Array MultiArr)
        {
            // Multiplication is commutative, so the array is moved to the first argument.
            return MUL(MultiArr, Single);
        }
        /// <summary>
        /// The multiplication between two arrays 
        /// </summary>
        public static double[] MUL(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = MUL((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // Unpaired positions become 0.0, as if the missing side were 0. Example: 2, 3, 4
                // times 5 gives 10, 0, 0.
                for (int i = CSize; i < ASize; i++) Result[i] = 0.0;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// The division between two singles 
        /// </summary>
        public static double DIV(double Op1, double Op2)
        {
            // Double division does not throw on zero: 1 / 0 is positive infinity and 0 / 0 is NaN.
            return Op1 / Op2;
        }

        /// <summary>
        /// The division between an array and a single
        /// </summary>
        public static double[] DIV(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Each element is divided by Single; a zero Single gives infinities or NaN,
                    // not an exception.
                    Check[i] = el / Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The division between a single and an array 
        /// </summary>
        public static double[] DIV(double Single, System.Array MultiArr)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Single is divided by each element, so a zero element gives infinity or NaN
                    // at that position.
                    Check[i] = Single / el;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The division between two arrays 
        /// </summary>
        public static double[] DIV(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = DIV((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // A first-only element is treated as divided by zero: zero and positive values
                // give positive infinity, negative values negative infinity, and NaN gives
                // negative infinity because the test is false. Example: 6, -4, 0 divided by 3
                // gives 2, -Infinity, +Infinity.
                for (int i = Size2; i < ASize; i++) if ((double)MultiArr1.GetValue(i) >= 0) Result[i] = double.PositiveInfinity;
                    else  Result[i] = double.NegativeInfinity;
                // A second-only element gives 0, as if its missing numerator were 0. Example: 6
                // divided by 3, 5 gives 2, 0.
                for (int i = Size1; i < ASize; i++) Result[i] = 0;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// The remainder of the division between two singles 
        /// </summary>
        public static double MOD(double Op1, double Op2)
        {
            // The remainder keeps the sign of the dividend: 7 % -3 is 1 and -7 % 3 is -1. A zero
            // divisor gives NaN, not an exception.
            return Op1 % Op2;
        }

        /// <summary>
        /// The remainder of the division between an array and a single
        /// </summary>
        public static double[] MOD(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Each element is the dividend and Single the divisor.
                    Check[i] = el % Single;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The remainder of the division between a single and an array 
        /// </summary>
        public static double[] MOD(double Single, System.Array MultiArr)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Single is the dividend and each element the divisor, so a zero element gives
                    // NaN at that position.
                    Check[i] = Single % el;
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// The remainder of the division between two arrays 
        /// </summary>
        public static double[] MOD(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = MOD((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // Unpaired positions become 0.0 in either direction.
                for (int i = CSize; i < ASize; i++) Result[i] = 0.0;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Operates the power between singles 
        /// </summary>
        public static double POW(double Op1, double Op2)
        {
            // Math.Pow gives NaN for a negative base with a non-integer exponent, for example
            // Pow(-8, 1.0/3).
            return Math.Pow(Op1, Op2);
        }

        /// <summary>
        /// The power between an array and a single
        /// </summary>
        public static double[] POW(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Each element is raised to the power Single.
                    Check[i] = Math.Pow(el, Single);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// The power between a single and an array 
        /// </summary>
        public static double[] POW(double Single, System.Array MultiArr)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Single is the base and each element the exponent.
                    Check[i] = Math.Pow(Single, el);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// The power between two arrays 
        /// </summary>
        public static double[] POW(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = POW((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // Positions that only the second array has become 1.0; the next loop gives
                // first-only positions 0.0. Example: 2, 3 to the power 3 gives 8, 0; 2 to the
                // power 3, 4 gives 8, 1.
                for (int i = Size1; i < ASize; i++) Result[i] = 1.0;
                for (int i = Size2; i < ASize; i++) Result[i] = 0.0;
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Operates the bigger between singles 
        /// </summary>
        public static double MAX(double Op1, double Op2)
        {
            // Math.Max returns NaN when either argument is NaN.
            return Math.Max(Op1, Op2);
        }

        /// <summary>
        /// Operates the bigger between an array and a single 
        /// </summary>
        public static double[] MAX(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    Check[i] = Math.Max(el, Single);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Operates the bigger between a single and an array 
        /// </summary>
        public static double[] MAX(double Single, System.Array MultiArr)
        {
            // MAX is symmetric, so the array is moved to the first argument.
            return MAX(MultiArr, Single);
        }

        /// <summary>
        /// Operates the bigger between items in two arrays 
        /// </summary>
        public static double[] MAX(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = MAX((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // Unpaired positions copy the longer array's value. Example: MAX of 1, 7 and 3
                // gives 3, 7.
                for (int i = Size2; i < ASize; i++) Result[i] = (double)MultiArr1.GetValue(i);
                for (int i = Size1; i < ASize; i++) Result[i] = (double)MultiArr2.GetValue(i);
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Operates the smaller between singles 
        /// </summary>
        public static double MIN(double Op1, double Op2)
        {
            // Math.Min returns NaN when either argument is NaN.
            return Math.Min(Op1, Op2);
        }

        /// <summary>
        /// Operates the smaller between an array and a single 
        /// </summary>
        public static double[] MIN(System.Array MultiArr, double Single)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    Check[i] = Math.Min(el, Single);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Operates the smaller between a single and an array 
        /// </summary>
        public static double[] MIN(double Single, System.Array MultiArr)
        {
            // MIN is symmetric, so the array is moved to the first argument.
            return MIN(MultiArr, Single);
        }

        /// <summary>
        /// Operates the smaller between items in two arrays 
        /// </summary>
        public static double[] MIN(System.Array MultiArr1, System.Array MultiArr2)
        {
            try
            {
                Int32 Size1 = MultiArr1.Length;
                Int32 Size2 = MultiArr2.Length;
                Int32 CSize = Math.Min(Size1, Size2);
                Int32 ASize = Math.Max(Size1, Size2);
                double[] Result = new double[ASize];
                for (int i = 0; i < CSize; i++)
                {
                    Result[i] = MIN((double)MultiArr1.GetValue(i), (double)MultiArr2.GetValue(i));
                }
                // Unpaired positions copy the longer array's value. Example: MIN of 1, 7 and 3
                // gives 1, 7.
                for (int i = Size2; i < ASize; i++) Result[i] = (double)MultiArr1.GetValue(i);
                for (int i = Size1; i < ASize; i++) Result[i] = (double)MultiArr2.GetValue(i);
                return Result;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Rounding to nearest integer
        /// </summary>
        public static double ROUND(double Op1)
        {
            // Midpoints go away from zero: 2.5 becomes 3 and -2.5 becomes -3, whereas Math.Round
            // without a mode would give 2 and -2.
            return Math.Round(Op1, MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// Rounding the items in an array to nearest integer
        /// </summary>
        public static double[] ROUND(System.Array MultiArr)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Same away-from-zero rule as the single-value ROUND, applied per element.
                    Check[i] = Math.Round(el, MidpointRounding.AwayFromZero);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Truncating towards zero
        /// </summary>
        public static double TRUNC(double Op1)
        {            
            // Drops the fraction toward zero: 2.7 becomes 2 and -2.7 becomes -2.
            return Math.Truncate(Op1);
        }

        /// <summary>
        /// Truncating the items an array towards zero
        /// </summary>
        public static double[] TRUNC(System.Array MultiArr)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Per element, the same as the single-value TRUNC.
                    Check[i] = Math.Truncate(el);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }
        /// <summary>
        /// Absolute value determination
        /// </summary>
        public static double ABS(double Op1)
        {
            // Math.Abs on a double does not throw; a NaN input stays NaN.
            return Math.Abs(Op1);
        }

        /// <summary>
        /// Absolute value determination at the items an array 
        /// </summary>
        public static double[] ABS(System.Array MultiArr)
        {
            try
            {
                Int32 ArraySize = MultiArr.GetUpperBound(0) + 1;
                double[] Check = new double[MultiArr.Length];
                for (int i = 0; i < ArraySize; i++)
                {
                    double el = (double)MultiArr.GetValue(i);
                    // Per element, the same as the single-value ABS.
                    Check[i] = Math.Abs(el);
                }
                return Check;
            }
            catch (Exception ex)
            {
                string Test = ex.Message;
                throw;
            }
        }

        #endregion
    }  

}
