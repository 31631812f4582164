/*
 * Enumerates the kinds of free-text objects, numbered 0 to 5, each tagged with a Description
 * attribute whose text equals the member's own name.
 */
using System.ComponentModel;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DocumentImage2
{
    public enum FreetextObjects
    {
        [Description("CustomRegion")] CustomRegion = 0,
        [Description("OCR_words")] OCR_words = 1,
        [Description("Universe_words")] Universe_words = 2,
        [Description("XTokens")] XTokens = 3,
        [Description("FreeTextLine")] FreeTextLine = 4,
        [Description("FreeText")] FreeText = 5
    }
}
