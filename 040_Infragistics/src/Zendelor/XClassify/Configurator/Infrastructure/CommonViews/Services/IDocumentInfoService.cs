/*
 * Declares queries about an IViewableDocument: whether free text exists, where its DFT file lies,
 * and whether a token list exists for a token type id.
 */
using System.Collections.Generic;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services
{
    // ReSharper disable InconsistentNaming
    public interface IDocumentInfoService
    {
        bool FreeTextAvailable(IViewableDocument doc);
        string GetDFTFilePath(IViewableDocument doc);
        /// <summary>
        /// Pairs with GetTokenList, which takes the same document and tokenTypeId and returns the
        /// hits.
        /// </summary>
        bool TokenListAvailable(IViewableDocument doc, int tokenTypeId);
        List<TokenHitInfo> GetTokenList(IViewableDocument document, int tokenTypeId);
    }
    // ReSharper restore InconsistentNaming
}
