using System;

using Zendelor.DRID.Interop;
using Zendelor.DCore.Interop;

using DContextEngine.Finders;

namespace DContextEngine
{
    static class ContextEnvironment
    {
        internal static RID Result {
            get {
                return gResultPtr;
            }
        }

        internal static SuperDoc SuperDoc {
            get {
                return gSuperDocPtr;
            }
        }

        static RID gResultPtr;
        static SuperDoc gSuperDocPtr;

        /// <summary>
        /// Both arguments must be non-null. The superdoc is reset in Training before the globals
        /// are replaced.
        /// </summary>
        internal static void Init(RID Result, SuperDoc superdoc) {
            try {
                if (superdoc == null)
                    throw new ArgumentException("The superdoc must not be null!");

                if (Result == null)
                    throw new ArgumentException("The result RID must not be null!");

                Training.ResetSuperDoc(superdoc);
                gResultPtr = Result;
                gSuperDocPtr = superdoc;

                if (superdoc != null) {
                    // Level 0 always rebuilds the enhanced text. Level 1 rebuilds only when the
                    // superdoc changed or no free text exists yet. Other levels leave it
                    // untouched.
                    switch (superdoc.Level) {
                        case 0:
                            // Reset EnhancedText, create new FreeText
                            EnhancedText.Reset(superdoc.Id, superdoc, Result);
                            break;
                        case 1:
                            // Check whether Enhanced Text and CFreeText must be renewed
                            if (superdoc.Id != LastSuperDocId | EnhancedText.FreeText == null) {
                                // DocPage has changed, initialize oCFreeText
                                EnhancedText.Reset(superdoc.Id, superdoc, Result);

                                // Update DataCache for TCurrencyList, CQuantityUnitList, and TGoodsWordsList positions -> is now buffered
                                RegBase.ReInitializeCurrencies(ContextGlobals.gDatabaseMapping.Currencies);
                                RegBase.ReInitializeQuantityUnits(ContextGlobals.gDatabaseMapping.QuantityUnits);
                                RegBase.ReInitializeGoodWords(ContextGlobals.gDatabaseMapping);
                            }
                            break;
                    }
                }

                // Stored after the switch so the next level-1 call can detect a changed superdoc.
                LastSuperDocId = superdoc.Id;
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Clears the result and superdoc globals, so Result and SuperDoc return null until the
        /// other Init runs again.
        /// </summary>
        internal static void Init(string FreeTextId, CFreeText FreeText, RID RIDResult, string Classifier) {
            Clear();

            RecoText.Reset(FreeText, Classifier);
        }

        static private void Clear() {
            try {
                gResultPtr = null;
                gSuperDocPtr = null;

                // clear data for a new superdoc and document page
                LastSuperDocId = null;
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns the value of any existing region in RID with this name.
        /// Error message in case of non existent or not existing result
        /// </summary>
        internal static string GetValue(string Name) {
            try {
                if (Name.Length == 0) {
                    modDebug.log_debug2("GetEnvironmentValue", "empty name specified");
                    return "";
                }

                if (gResultPtr == null) {
                    modDebug.log_error("GetEnvironmentValue", "no result exists");
                    return "";
                }

                // analyze result, whether this name is a defined region in result
                if (gResultPtr.Regions.get_ItemExists(Name)) {
                    // get value of region and return it
                    IField Region;

                    Region = (IField)gResultPtr.Regions.get_Item(Name);
                    if (Region.RegionType == ERegionType.eField) {
                        return Region.Value.Text;
                    } else {
                        modDebug.log_error("GetEnvironmentValue", "cannot handle region " + Name + " (invalid type)");
                        return "";
                    }
                } else {
                    modDebug.log_error("GetEnvironmentValue", "non-existing Value asked: " + Name);
                    return (""); // return empty if non existing
                }
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns the value of any existing region in RID with this name.
        /// Error message in case of non existent or not existing result
        /// </summary>
        internal static IRegion GetRegion(ref string Name) {
            try {
                if (Name.Length == 0) {
                    modDebug.log_error("GetEnvironmentRegion", "empty name specified");
                    return null;
                }

                if (gResultPtr == null) {
                    modDebug.log_error("GetEnvironmentRegion", "no result exists");
                    return null;
                }

                // analyze result, whether this name is a defined region in result
                if (gResultPtr.Regions.get_ItemExists(Name)) {
                    return gResultPtr.Regions.get_Item(Name);
                } else {
                    return null;
                }
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        // to determine when a new instance of the enhanced text must be created
        static private string LastSuperDocId = null;
        /// <summary>
        /// Shared by EnhancedText, so resetting RecoText in the free text Init affects the same
        /// object that EnhancedText uses.
        /// </summary>
        static private CRecoText RecoText = new CRecoText();
        internal static CEnhancedText EnhancedText = new CEnhancedText(RecoText);
    }
}
