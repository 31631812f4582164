namespace DContextEngine
{
    static partial class ContextGlobals
    {
        /// <summary>
        /// The values of gTextEnhanceMode (Context.TextEnhanceMode, 0 to 2): plain recognised text,
        /// enhanced text (the default), segments merged.
        /// </summary>
        internal static class EenTextEnhanceMode
        {
            internal const int gfRegularText = 0;
            internal const int emBoth = 1;
            internal const int gfSegmentMerge = 2;
        }
    }
}
