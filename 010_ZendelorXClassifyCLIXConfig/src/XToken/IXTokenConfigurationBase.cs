namespace Zendelor.XClassify.CLIX.Config.XToken {
    /// <summary>
    /// Common type of the XToken configurations (per token and global); callers only pass it on
    /// and cast it to the concrete configuration.
    /// </summary>
    public interface IXTokenConfigurationBase {
    }
}
