/*
 * Adapts the explorer bar to the embeddable editor framework. The editor calls these overrides
 * with an ownerContext, usually an UltraExplorerBarItem or UltraExplorerBarGroup, and each method
 * answers from that object's resolved settings or from the bar. The value is the item's or group's
 * Text, typed as string and never nullable. An UltraExplorerBarGroupHeaderUIElement context is
 * read-only, gets no editor and is ignored by the mouse handlers. Other contexts mostly get
 * neutral answers such as false, null, string.Empty or ShowInkButton.Never. The mouse-down and
 * leave-editor callbacks act on the bar: they activate groups, start renames, and end edit mode on
 * the active group or item.
 */
namespace Infragistics.Win.UltraWinExplorerBar
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class UltraExplorerBarEmbeddableEditorOwner : EmbeddableEditorOwnerBase
    {
        private UltraExplorerBar explorerBar;

        /// <summary>
        /// Rejecting a null bar here lets most members dereference explorerBar without checking it.
        /// </summary>
        public UltraExplorerBarEmbeddableEditorOwner(UltraExplorerBar explorerBar)
        {
            if (explorerBar == null)
            {
                throw new System.ArgumentException(SR.GetString("LE_V2_Exception_0"));
            }
            this.explorerBar = explorerBar;
        }

        public override Infragistics.Win.AppStyling.ComponentRole GetComponentRole(object ownerContext)
        {
            return explorerBar.ComponentRole;
        }

        /// <summary>
        /// While the navigation pane flyout is visible, the flyout's container control is returned
        /// instead of the bar itself.
        /// </summary>
        public override System.Windows.Forms.Control GetControl(object ownerContext)
        {
            if (explorerBar.IsNavigationPaneFlyoutVisible)
            {
                return explorerBar.NavigationPaneExpansionManager.FlyoutContainerControl;
            }
            return explorerBar;
        }

        public override System.Type GetDataType(object ownerContext)
        {
            return typeof(string);
        }

        /// <summary>
        /// maxLines is set to 0 first so the out parameter is always assigned; the method returns
        /// false for any context that is neither an item nor a group.
        /// </summary>
        public override bool GetMaxLines(object ownerContext, out int maxLines)
        {
            maxLines = 0;
            if (ownerContext is UltraExplorerBarItem)
            {
                UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                maxLines = item.SettingsResolved.MaxLines;
                return true;
            }
            if (ownerContext is UltraExplorerBarGroup)
            {
                UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
                maxLines = group.SettingsResolved.MaxLines;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Unknown contexts yield string.Empty rather than null, which matches IsNullable always
        /// returning false.
        /// </summary>
        public override object GetValue(object ownerContext)
        {
            if (ownerContext is UltraExplorerBarItem)
            {
                UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                return item.Text;
            }
            if (ownerContext is UltraExplorerBarGroup)
            {
                UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
                return group.Text;
            }
            return string.Empty;
        }

        /// <summary>
        /// Items use their resolved Enabled setting and groups use EnabledResolved; any other
        /// context is reported as enabled.
        /// </summary>
        public override bool IsEnabled(object ownerContext)
        {
            if (ownerContext is UltraExplorerBarItem)
            {
                UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                return item.SettingsResolved.Enabled;
            }
            if (ownerContext is UltraExplorerBarGroup)
            {
                UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
                return group.EnabledResolved;
            }
            return true;
        }

        public override bool IsNullable(object ownerContext)
        {
            return false;
        }

        /// <summary>
        /// Resolves only the Default and Text areas, and only for item or group contexts; every
        /// other combination returns false without touching appearance. Items use their own
        /// appearance resolution. Groups use header resolution with their current edit, hot-track,
        /// active, selected and large-image state.
        /// </summary>
        public override bool ResolveAppearance(object ownerContext, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, EmbeddableEditorArea area, bool hotTracking, string customArea)
        {
            if (area == EmbeddableEditorArea.Default || area == EmbeddableEditorArea.Text)
            {
                bool isInEditMode = false;
                if (ownerContext is UltraExplorerBarItem)
                {
                    UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                    item.ResolveAppearance(ref appearance, ref requestedProps);
                    isInEditMode = item.IsInEditMode;
                }
                else if (ownerContext is UltraExplorerBarGroup)
                {
                    UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
                    // True only when the bar uses the Outlook navigation pane style and this group
                    // is selected; a null bar or an unselected group gives false.
                    bool isNavigationPaneSelected = explorerBar != null && explorerBar.IsOutlookNavigationPaneStyle && group != null && group.Selected;
                    group.ResolveHeaderAppearance(ref appearance, ref requestedProps, group.IsInEditMode, group.IsHeaderHotTracking, group.Active, group.Selected, group.IsDisplayingLargeHeaderImages, isNavigationPaneSelected);
                    isInEditMode = group.IsInEditMode;
                }
                else
                {
                    return false;
                }
                // Images are cleared, and their bits removed from requestedProps, so the embedded
                // text editor gets no foreground or background image from the owner.
                appearance.Image = null;
                requestedProps = requestedProps & ~AppearancePropFlags.Image;
                appearance.ImageBackground = null;
                requestedProps = requestedProps & ~AppearancePropFlags.ImageBackground;
                appearance.ImageBackgroundDisabled = null;
                requestedProps = requestedProps & ~AppearancePropFlags.ImageBackgroundDisabled;
                // Outside edit mode the editor's background is forced transparent, and that bit is
                // dropped from requestedProps. While editing, the resolved BackColorAlpha is kept.
                if (!isInEditMode)
                {
                    appearance.BackColorAlpha = Alpha.Transparent;
                    requestedProps = requestedProps & ~AppearancePropFlags.BackColorAlpha;
                }
                return true;
            }
            return false;
        }

        public override bool ShouldDrawFocus(object ownerContext)
        {
            UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
            if (group != null && explorerBar.IsVisualStudio2005ToolboxStyle && group.Active)
            {
                return false;
            }
            return false;
        }

        /// <summary>
        /// MaxLines above 1 means multiline: MaxLines 1 gives false and 2 gives true. Unknown
        /// contexts are single-line.
        /// </summary>
        public override bool IsMultiLine(object ownerContext)
        {
            if (ownerContext is UltraExplorerBarItem)
            {
                UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                return item.SettingsResolved.MaxLines > 1;
            }
            if (ownerContext is UltraExplorerBarGroup)
            {
                UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
                return group.SettingsResolved.MaxLines > 1;
            }
            return false;
        }

        /// <summary>
        /// Only group header UI elements are read-only; items, groups and anything else are
        /// editable from the owner's point of view.
        /// </summary>
        public override bool IsReadOnly(object ownerContext)
        {
            if (ownerContext is UltraExplorerBarGroupHeaderUIElement)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Items get a Solid border only while in edit mode and None otherwise. Groups and header
        /// elements always get None with a true result, and any other context returns false.
        /// </summary>
        public override bool GetBorderStyle(object ownerContext, out UIElementBorderStyle borderStyle)
        {
            borderStyle = UIElementBorderStyle.None;
            if (ownerContext is UltraExplorerBarItem)
            {
                UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                if (item.IsInEditMode)
                {
                    borderStyle = UIElementBorderStyle.Solid;
                }
            }
            else if (ownerContext is UltraExplorerBarGroup || ownerContext is UltraExplorerBarGroupHeaderUIElement)
            {
                borderStyle = UIElementBorderStyle.None;
            }
            else
            {
                return false;
            }
            return true;
        }

        public override EmbeddableElementDisplayStyle GetDisplayStyle(object ownerContext)
        {
            return EmbeddableElementDisplayStyle.Standard;
        }

        public override System.Windows.Forms.ImageList GetImageList(object ownerContext)
        {
            return null;
        }

        public override System.Windows.Forms.ContextMenu GetContextMenu(object ownerContext)
        {
            return null;
        }

        public override System.Drawing.Color GetImageTransparentColor(object ownerContext)
        {
            return explorerBar.ImageTransparentColor;
        }

        public override bool UseDefaultEditorCursor(object ownerContext)
        {
            return false;
        }

        public override bool EnterEditModeOnClick(object ownerContext)
        {
            return false;
        }

        /// <summary>
        /// The bar's dontProcessOnLeaveEditor flag suppresses this handling entirely. Otherwise the
        /// active group is checked before the active item, and the early return means at most one
        /// of them leaves edit mode per call.
        /// </summary>
        public override void OnLeaveEditor(EmbeddableEditorBase editor)
        {
            if (explorerBar.dontProcessOnLeaveEditor)
            {
                return;
            }
            if (explorerBar.ActiveGroup != null && explorerBar.ActiveGroup.IsInEditMode)
            {
                explorerBar.ActiveGroup.SettingsResolved.Editor.ExitEditMode(false, true);
                return;
            }
            if (explorerBar.ActiveItem != null && explorerBar.ActiveItem.IsInEditMode)
            {
                explorerBar.ActiveItem.SettingsResolved.Editor.ExitEditMode(false, true);
            }
        }

        /// <summary>
        /// Ignores null elements and header-element contexts. It also ignores groups or items whose
        /// ExplorerBar is null, which keeps it from acting on objects no longer attached to a bar.
        /// </summary>
        public override void OnEditorMouseDown(EmbeddableUIElementBase embeddableElem, EmbeddableMouseDownEventArgs e)
        {
            if (embeddableElem == null)
            {
                return;
            }
            if (embeddableElem.OwnerContext is UltraExplorerBarGroupHeaderUIElement)
            {
                return;
            }
            UltraExplorerBarGroup group = embeddableElem.OwnerContext as UltraExplorerBarGroup;
            UltraExplorerBarItem item = embeddableElem.OwnerContext as UltraExplorerBarItem;
            // && binds tighter than ||, so this reads as (group detached) or (item detached).
            if (group != null && group.ExplorerBar == null || item != null && item.ExplorerBar == null)
            {
                return;
            }
            if (group != null)
            {
                // Recorded before the left-button test, so right and middle presses on a group are
                // remembered as well.
                group.lastMouseButtonDownOnHeader = e.MouseArgs.Button;
            }
            // A bitwise test, so any button combination that includes Left passes.
            if ((e.MouseArgs.Button & System.Windows.Forms.MouseButtons.Left) == System.Windows.Forms.MouseButtons.Left)
            {
                if (item != null)
                {
                    // A press on the editor's button starts a rename when the item allows editing,
                    // and DoMouseDown then runs either way.
                    if (e.IsButton && item.SettingsResolved.AllowEdit)
                    {
                        item.Rename();
                    }
                    item.DoMouseDown(e.MouseArgs);
                    return;
                }
                if (group != null)
                {
                    if (group.IsActivateable && group.ExplorerBar != null)
                    {
                        explorerBar.ActiveGroup = group;
                    }
                    // Copies HeaderState into ButtonState and dirties the child elements so the
                    // header is repainted in its new pressed state.
                    if (group.UltraExplorerBarGroupHeaderUIElement != null)
                    {
                        group.UltraExplorerBarGroupHeaderUIElement.ButtonState = group.UltraExplorerBarGroupHeaderUIElement.HeaderState;
                        group.UltraExplorerBarGroupHeaderUIElement.DirtyChildElements(true);
                    }
                }
            }
        }

        /// <summary>
        /// Unlike mouse-down, this tests for exactly Left, so a chord that includes Left does
        /// nothing. For an item it only dirties the item's element so it is redrawn.
        /// </summary>
        public override void OnEditorMouseUp(EmbeddableUIElementBase embeddableElem, EmbeddableMouseEventArgs e)
        {
            if (embeddableElem == null)
            {
                return;
            }
            if (embeddableElem.OwnerContext is UltraExplorerBarGroupHeaderUIElement)
            {
                return;
            }
            UltraExplorerBarItem item = embeddableElem.OwnerContext as UltraExplorerBarItem;
            if (item != null && e.MouseArgs.Button == System.Windows.Forms.MouseButtons.Left)
            {
                ItemUIElementBase itemElement = item.UIElement;
                if (itemElement != null)
                {
                    itemElement.DirtyChildElements(true);
                }
            }
        }

        /// <summary>
        /// The group branch is tested first; a context that is neither a group nor an item shows no
        /// hotkey prefix.
        /// </summary>
        public override bool ShowHotkeyPrefix(object ownerContext)
        {
            UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
            UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
            if (group != null)
            {
                return group.SettingsResolved.UseMnemonics;
            }
            if (item != null)
            {
                return item.SettingsResolved.UseMnemonics;
            }
            return false;
        }

        public override Infragistics.Win.UltraWinScrollBar.ScrollBarLook GetScrollBarLook(object ownerContext)
        {
            UltraExplorerBar bar = explorerBar;
            if (bar == null)
            {
                return null;
            }
            return bar.ScrollBarLook;
        }

        public override bool DesignMode
        {
            get
            {
                return explorerBar.IsDesignMode;
            }
        }

        /// <summary>
        /// Items and groups return their resolved editor; header elements and any other context get
        /// null.
        /// </summary>
        public override EmbeddableEditorBase GetEditor(object ownerContext)
        {
            if (ownerContext is UltraExplorerBarItem)
            {
                UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                return item.SettingsResolved.Editor;
            }
            if (ownerContext is UltraExplorerBarGroup)
            {
                UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
                return group.SettingsResolved.Editor;
            }
            if (ownerContext is UltraExplorerBarGroupHeaderUIElement)
            {
                return null;
            }
            return null;
        }

        /// <summary>
        /// Starts from the item's UI element or the group's header element and returns its first
        /// EmbeddableUIElementBase descendant. The result is null when there is no element or no
        /// such descendant.
        /// </summary>
        public override EmbeddableUIElementBase GetEditorElement(object ownerContext)
        {
            UIElement element = null;
            if (ownerContext is UltraExplorerBarItem)
            {
                element = ((UltraExplorerBarItem)ownerContext).UIElement;
            }
            else if (ownerContext is UltraExplorerBarGroup)
            {
                element = ((UltraExplorerBarGroup)ownerContext).UltraExplorerBarGroupHeaderUIElement;
            }
            if (element == null)
            {
                return null;
            }
            return element.GetDescendant(typeof(EmbeddableUIElementBase)) as EmbeddableUIElementBase;
        }

        /// <summary>
        /// Non-item, non-group contexts always get Never. For items and groups, a resolved value
        /// other than Default wins; Default defers to the base class.
        /// </summary>
        public override ShowInkButton GetShowInkButton(object ownerContext)
        {
            ShowInkButton showInkButton = ShowInkButton.Default;
            if (ownerContext is UltraExplorerBarItem)
            {
                UltraExplorerBarItem item = ownerContext as UltraExplorerBarItem;
                showInkButton = item.SettingsResolved.ShowInkButton;
            }
            else if (ownerContext is UltraExplorerBarGroup)
            {
                UltraExplorerBarGroup group = ownerContext as UltraExplorerBarGroup;
                showInkButton = group.SettingsResolved.ShowInkButton;
            }
            else
            {
                if (ownerContext is UltraExplorerBarGroupHeaderUIElement)
                {
                    return ShowInkButton.Never;
                }
                return ShowInkButton.Never;
            }
            if (showInkButton != ShowInkButton.Default)
            {
                return showInkButton;
            }
            return base.GetShowInkButton(ownerContext);
        }
    }
}
