using System;

using Infragistics.Win.UltraWinToolbars;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolbars.Design
{
    /// <summary>
    /// Specialized button element for controlling the <i>Office2007UICompatibility</i> property of Ultra Toolbars Manager
    /// </summary>	
    [System.Runtime.InteropServices.ComVisible(true)]
    public class Office2007UICompatibilityButtonUIElement : ToolbarsDesignerButtonUIElement
    {
        /// <summary>
        /// Initializes a new <b>Office2007UICompatibilityButtonUIElement</b>.
        /// </summary>
        /// <param name="parent">The parent element</param>
        public Office2007UICompatibilityButtonUIElement(UIElement parent) : base(parent) { }

        /// <summary>
        /// Invoked when the button is clicked.
        /// </summary>
        protected override bool ButtonClick()
        { 
            // Any other control owner makes the click a no-op that still reports handled.
            UltraToolbarsManager toolbarsManager = ControlElement.UltraControl as UltraToolbarsManager;
			
            if (toolbarsManager != null)
            {
                try
                {
                    // Flipping the setting can throw; the exception is shown to the designer user
                    // instead of escaping the click handler.
                    toolbarsManager.Office2007UICompatibility = !toolbarsManager.Office2007UICompatibility;
                }
                catch (Exception ex)
                {
                    Infragistics.Win.UltraMessageBox.UltraMessageBoxManager.Show(ex.Message, Infragistics.Shared.SR.GetString("ErrorMessageCaption"));
                }				
            }
			
            // Returns true whether the toggle succeeded, failed, or was skipped.
            return true;
        }

    }
}
