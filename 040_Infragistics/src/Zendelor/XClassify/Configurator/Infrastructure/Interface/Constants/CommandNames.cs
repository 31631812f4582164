namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Constants
{
    /// <summary>
    /// Command names; a handler and the code invoking it must use the same string.
    /// </summary>
    public class CommandNames
    {
        // Help menu commands
        public const string HelpAbout = "cmd://HelpAbout";
        public const string HelpFeedback = "cmd://HelpFeedback";
        public const string ShowStartPage = "cmd://ShowStartPage";
        public const string HelpTopics = "cmd://HelpTopics";
        public const string CheckForClickOnceUpdates = "cmd://CheckForClickOnceUpdates";
    }
}
