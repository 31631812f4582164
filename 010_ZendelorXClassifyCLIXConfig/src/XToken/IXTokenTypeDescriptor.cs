/*
 * Describes a token type through read-only names, input kinds, complexity and option flags, and
 * yields a token descriptor and a configuration dialog.
 */
namespace Zendelor.XClassify.CLIX.Config.XToken {
    public interface IXTokenTypeDescriptor {
        string Name { get; }

        string DisplayName { get; }

        XTokenTypeInputDataTypes InputDataTypes { get; }

        int Complexity { get; }

        XTokenTypeBehaviourOptions BehaviourOptions { get; }

        XTokenTypeDesignOptions DesignOptions { get; }

        IXTokenDescriptor GetXTokenDescriptor();

        /// <summary>
        /// Returns a plain object, so callers must cast it themselves.
        /// </summary>
        object GetConfigurationDialog();
    }
}
