/*
 * Holds one token hit for display, either a word token alone or a name paired with an XToken.
 * Whichever constructor is used, the fields it does not set keep their default values.
 */
using Zendelor.XClassify.CLIX.Config.TokenMatchInfo;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities
{
    [System.Diagnostics.DebuggerStepThrough()]
    public class TokenHitInfo
    {
        public TokenHitInfo(WordToken wordToken)
        {
            this.WordToken = wordToken;
        }

        public TokenHitInfo(string name, XToken xtoken)
        {
            this.Name = name;
            this.XToken = xtoken;
        }

        #region Data Members

        public readonly string Name;
        public readonly WordToken WordToken;
        public readonly XToken XToken;
        #endregion
    }
}
