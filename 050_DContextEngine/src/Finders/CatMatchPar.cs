using System;

using Zendelor.LibDGraph2.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DFingerprint.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DCore.Interop;

namespace DContextEngine.Finders
{
        /// <summary>
        /// Configures  CAT  match flags.
        /// Bit 0 : FlagLocDist
        /// Bit 1 : FlagNoCase
        /// Bit 2 : FlagCompletion
        /// Bit 3 : FlagGlobbing
        /// Bit 4 : FlagWordwise
        /// Bit 5 : FlagTruncate
        /// </summary>
        /// <example>
        /// <code>
        /// CatMatchPar M = new CatMatchPar();
        /// M.FlagCompletion = true;
        /// M.FlagGlobbing = true;
        /// M.FlagTruncate = true;
        /// int Flags = M.FlagsAsInteger;
        /// </code>
        /// </example>
        internal class CatMatchPar
        {
            // [flags...] :             0: literal search;
            //                          1:return local distance;
            //                          2: no case sensitive search
            //                          4: completion
            //                          8: globbing;
            //                         16: left and right simultaneously
            //                         32: as before but do not truncate the input value.
            // flags must be computed as an integer (it is a bit field)
            private int MatchValue;

            /// <summary>
            /// initializes flags to 0 .
            /// </summary>
            public CatMatchPar()
            {
                MatchValue = 0;
            }//end MatchPar();

            /// <summary>
            /// Returns 1: return local distance.
            /// Use  Distance field in Find or Match Methods (like GetTableValuesEx).
            /// </summary>
            public bool FlagLocDist
            {
                get { return (MatchValue & 1) > 0; }
                set
                {
                    // Clearing uses an 8-bit mask, so it also clears any bits above bit 7; only
                    // bits 0 to 5 are ever set here.
                    if (value)
                        MatchValue = MatchValue | 1;
                    else
                        MatchValue = MatchValue & 0xfe;
                }
            }//end FlagLocDist;

            /// <summary>
            /// Returns 2: no case sensitive search.
            /// If value set false case sensitive flag is deleted.
            /// </summary>
            public bool FlagNoCase
            {
                get { return (MatchValue & 2) > 0; }
                set
                {
                    if (value)
                        MatchValue = MatchValue | 2;
                    else
                        MatchValue = MatchValue & 0xfd;
                }
            }//end FlagNoCase;

            /// <summary>
            /// Returns 4: completion.
            /// If value set false completion flag is deleted.
            /// </summary>
            public bool FlagCompletion
            {
                get { return (MatchValue & 4) > 0; }
                set
                {
                    if (value)
                        MatchValue = MatchValue | 4;
                    else
                        MatchValue = MatchValue & 0xfb;
                }
            }//end FlagCompletion;

            /// <summary>
            /// Returns 8: globbing.
            /// If value set false globbing flag is deleted.
            /// </summary>
            public bool FlagGlobbing
            {
                get { return (MatchValue & 8) > 0; }
                set
                {
                    if (value)
                        MatchValue = MatchValue | 8;
                    else
                        MatchValue = MatchValue & 0xf7;
                }
            }//end FlagGlobbing;

            /// <summary>
            /// Returns 16: wordwise.
            /// If value set false wordwise flag is deleted.
            /// </summary>
            public bool FlagWordwise
            {
                get { return (MatchValue & 16) > 0; }
                set
                {
                    if (value)
                        MatchValue = MatchValue | 16;
                    else
                        MatchValue = MatchValue & 0xef;
                }
            }//end FlagWordwise;

            /// <summary>
            /// Returns 32: as before but do not truncate the input value
            ///     before matchtool compression stage.
            /// If value set false truncate flag is deleted.
            /// </summary>
            public bool FlagTruncate
            {
                get { return (MatchValue & 32) > 0; }
                set
                {
                    if (value)
                        MatchValue = MatchValue | 32;
                    else
                        MatchValue = MatchValue & 0xdf;
                }
            }//end FlagTruncate;

            /// <summary>
            /// Example: setting completion, globbing and truncate gives 4 + 8 + 32 = 44.
            /// </summary>
            public int FlagsAsInteger { get { return MatchValue; } }

            /// <summary>
            /// clears all flags.
            /// </summary>
            public void Clear()
            {
                MatchValue = 0;
            }//end Clear();
        }//end MatchPar;
}
