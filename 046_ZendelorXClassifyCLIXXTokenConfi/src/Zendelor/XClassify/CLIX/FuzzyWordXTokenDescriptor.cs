/*
 * Reports fixed descriptor values for the FuzzyWord XToken: its name, that it is configurable, and
 * that it matches across multiple pages.
 */
namespace Zendelor.XClassify.CLIX
{
    using Zendelor.XClassify.CLIX.Config.XToken;

    public class FuzzyWordXTokenDescriptor : IXTokenDescriptor
    {
        #region IXTokenDescriptor Members

        public string Name
        {
            get { return "FuzzyWord"; }
        }

        public XTokenDesignOptions DesignOptions
        {
            get { return Zendelor.XClassify.CLIX.Config.XToken.XTokenDesignOptions.Configurable; }
        }

        public XTokenMatchOptions MatchOptions
        {
            get { return XTokenMatchOptions.MultiplePages; }
        }

        #endregion
    }
}
