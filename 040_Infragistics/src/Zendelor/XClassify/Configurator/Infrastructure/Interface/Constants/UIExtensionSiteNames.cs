/*
 * Names of UI extension sites: the main menu, the file, edit, tools and help menus and their
 * anchors, the main tool strip container and the status area. Each value is the same as its
 * constant's name.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Constants
{
    public class UIExtensionSiteNames
    {
        public const string MainMenu = "MainMenu";
        public const string FileMenu = "FileMenu";
        public const string FileExitMenu = "FileExitMenu";
        public const string EditMenu = "EditMenu";
        public const string DynamicMenuAnchor = "DynamicMenuAnchor";
        public const string ToolsMenu = "ToolsMenu";
        public const string ToolsMenuAnchor = "ToolsMenuAnchor";
        public const string HelpMenu = "HelpMenu";
        public const string HelpMenuAnchor = "HelpMenuAnchor";
        public const string MainToolStripContainer = "MainToolStripContainer";
        public const string MainStatus = "MainStatus";
    }
}
