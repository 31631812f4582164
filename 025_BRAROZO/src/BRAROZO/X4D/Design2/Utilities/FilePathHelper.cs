/*
 * Joins a sequence of path segments into one path string by repeated Path.Combine calls, and
 * reports any exception through Trace before returning null.
 */
using System;
using System.IO;
using System.Diagnostics;

namespace BRAROZO.X4D.Design2.Utilities
{
    public class FilePathHelper
    {
        #region safeTrace...
        private static void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities::FilePathHelper: " + source + ": " + message + Environment.NewLine);
        }
        #endregion

        #region combine methods...
        /// <summary>
        /// combine all given paths to one path string...
        /// </summary>
        /// <param name="paths">all paths</param>
        /// <returns>the resultant path string or null in case of an error</returns>
        public static string CombinePaths(params string[] paths)
        {
            string resultant;
            try
            {
                // A null array gives null. An empty array fails on paths[0] and also ends as null
                // through the catch block.
                if (paths == null)
                {
                    return null;
                }
                resultant = paths[0];
                // Segments are folded from left to right, so {"a","b","c"} becomes
                // Path.Combine(Path.Combine("a","b"),"c"). A single element is returned unchanged.
                for (int i = 1; i < paths.Length; i++)
                {
                    resultant = Path.Combine(resultant, paths[i]);
                }
            }
            catch (Exception ex)
            {
                safeTrace("CombinePaths(params string[])", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return resultant;
        }
        #endregion
    }
}
