/*
 * Holds keyboard shortcut and menu entry data and writes each as attributes onto an XmlElement the
 * caller supplies; neither class creates or appends elements. Values are fixed at construction,
 * apart from the public Menu setters, and booleans are written as "1" or "0". Menu ids come from
 * one static counter shared by every Menu, advanced only for entries built as submenus.
 */
namespace BRAROZO.X4D.WebVerify.Core {
    using System.Collections.Generic;
    using System.Xml;

    public class Shortcut {
        public Shortcut(string key, string displayName, string functionId, int id, bool isShift, bool isAlt, bool isCtrl) {
            Key = key;
            DisplayName = displayName;
            FunctionId = functionId;
            IsShift = isShift;
            IsAlt = isAlt;
            IsCtrl = isCtrl;
            Id = id;
        }

        private int Id { get; set; }

        private string Key { get; set; }

        private string FunctionId { get; set; }

        private bool IsShift { get; set; }

        private bool IsAlt { get; set; }

        private bool IsCtrl { get; set; }

        private string DisplayName { get; set; }

        /// <summary>
        /// CommandId is written from FunctionId and KeyDisplayName from Key; the DisplayName given
        /// to the constructor is not written.
        /// </summary>
        public void ToXMLString(XmlElement shortcutXML) {
            shortcutXML.SetAttribute("Key", Key);
            shortcutXML.SetAttribute("CommandId", FunctionId);
            shortcutXML.SetAttribute("IsShift", IsShift ? "1" : "0");
            shortcutXML.SetAttribute("IsAlt", IsAlt ? "1" : "0");
            shortcutXML.SetAttribute("IsCtrl", IsCtrl ? "1" : "0");
            shortcutXML.SetAttribute("KeyDisplayName", Key);

            shortcutXML.SetAttribute("Id", Id.ToString());
        }
    }

    public class Menu {
        /// <summary>
        /// Next id to hand out; it starts at 1 and only grows for the life of the process, so Id 0
        /// means a menu never received one.
        /// </summary>
        private static int _id = 1;

        /// <summary>
        /// Header or label entries get no command, and their Id stays 0.
        /// </summary>
        public Menu(string displayName, bool isHeader = false, string styleIdentifier = null) {
            DisplayName = displayName;
            IsHeader = isHeader;
            IsEnabled = true;
            StyleIdentifier = styleIdentifier;
        }

        /// <summary>
        /// StyleIdentifier defaults to the command. The first two menus built with isSubMenu true
        /// get Id 1 and 2; all others keep 0.
        /// </summary>
        public Menu(string displayName, string command, bool isSubMenu = false, bool isEnabled = true, string styleIdentifier = null) {
            if (styleIdentifier == null)
                styleIdentifier = command;

            IsEnabled = isEnabled;
            DisplayName = displayName;
            Command = command;
            StyleIdentifier = styleIdentifier;
            if (isSubMenu)
                Id = _id++;
        }

        private string DisplayName { get; set; }

        public string Command { get; private set; }

        public string StyleIdentifier { get; set; }

        public bool IsFromScript { get; set; }

        public bool IsExternalUrl { get; set; }

        private bool IsHeader { get; set; }

        public bool IsEnabled { get; set; }

        public int Id { get; private set; }

        private List<Menu> _subMenus = new List<Menu>();

        public List<Menu> SubMenus {
            get { return _subMenus; }
        }

        /// <summary>
        /// Writes only this entry's attributes, so the caller must walk SubMenus itself. Command
        /// and StyleIdentifier can be null for header entries.
        /// </summary>
        public void ToXml(XmlElement menuXML) {
            menuXML.SetAttribute("Command", Command);
            menuXML.SetAttribute("DisplayName", DisplayName);
            menuXML.SetAttribute("IsHeader", IsHeader ? "1" : "0");
            menuXML.SetAttribute("IsFromScript", IsFromScript ? "1" : "0");
            menuXML.SetAttribute("IsExternalUrl", IsExternalUrl ? "1" : "0");
            menuXML.SetAttribute("StyleIdentifier", StyleIdentifier);
            menuXML.SetAttribute("Id", Id.ToString());
            menuXML.SetAttribute("IsEnabled", IsEnabled ? "1" : "0");
        }
    }
}
