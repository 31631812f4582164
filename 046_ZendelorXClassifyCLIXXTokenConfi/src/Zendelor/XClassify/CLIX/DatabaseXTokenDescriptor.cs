/*
 * Describes the Database XToken type through two fixed descriptors. The type descriptor reports a
 * constant name, display name, input kind, complexity and option flags. It also hands out the
 * token descriptor it creates once at construction.
 */
namespace Zendelor.XClassify.CLIX
{
    using Zendelor.XClassify.CLIX.Config.XToken;
    using System;

    public class DatabaseXTokenTypeDescriptor : IXTokenTypeDescriptor
    {
        /// <summary>
        /// Created in the constructor, so GetXTokenDescriptor returns the same non-null instance on
        /// every call.
        /// </summary>
        private DatabaseXTokenDescriptor _xtDescriptor;

        #region IXTokenTypeDescriptor Members

        public string Name
        {
            get { return "Database"; }
        }

        public string DisplayName
        {
            get { return "Database XToken engine"; }
        }

        public XTokenTypeInputDataTypes InputDataTypes
        {
            get { return XTokenTypeInputDataTypes.Freetext; }
        }

        public int Complexity
        {
            get { return 200; }
        }

        public XTokenTypeBehaviourOptions BehaviourOptions
        {
            get { return XTokenTypeBehaviourOptions.DependsOnUniverse; }
        }

        public XTokenTypeDesignOptions DesignOptions
        {
            get { return XTokenTypeDesignOptions.Configurable; }
        }

        public IXTokenDescriptor GetXTokenDescriptor()
        {
            return this._xtDescriptor;
        }

        public object GetConfigurationDialog()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        public DatabaseXTokenTypeDescriptor()
        {
            // The single token descriptor shared by all callers of this type descriptor.
            this._xtDescriptor = new DatabaseXTokenDescriptor();            
        }
    }

    /// <summary>
    /// Token-level descriptor whose Name matches the type descriptor's; it reports itself as
    /// configurable and able to match across multiple pages.
    /// </summary>
    public class DatabaseXTokenDescriptor : IXTokenDescriptor
    {
        #region IXTokenDescriptor Members

        public string Name
        {
            get { return "Database"; }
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
