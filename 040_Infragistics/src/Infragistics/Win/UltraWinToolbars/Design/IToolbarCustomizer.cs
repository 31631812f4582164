/*
 * Declares a delegate for tool-filter events and the IToolbarCustomizer interface, which lists
 * what a customizer object must provide: showing and closing context menus and the toolbar list,
 * screen-point hit tests, drag start and end, and notifications when ribbon tabs, groups, gallery
 * parts, toolbars or tools are clicked or added. It also covers entering and leaving customize
 * mode and showing dialogs. Some members come in pairs that share a parameter type, such as
 * DragItemStart and DragItemEnd with DragItemType. The interface inherits IDisposable, so every
 * implementer must supply Dispose, and holders can release it with a using block or an explicit
 * call.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars.Design
{
    /// <summary>
    /// Uses the usual sender-plus-arguments shape, so any method taking an object and a
    /// FilterToolEventArgs can be attached.
    /// </summary>
    internal delegate void FilterToolEventHandler(object sender, FilterToolEventArgs e);

    internal interface IToolbarCustomizer : IDisposable
    {
        void CloseToolContextMenus();

        void DisplayNewToolContextMenu(NewToolPlaceHolderTool placeHolder, Point screenPt);

        void DisplayToolContextMenu(ToolBase tool, Point pt);

        /// <summary>
        /// Overload of the two-argument form that also receives an exclusion rectangle and a
        /// DropDownPosition.
        /// </summary>
        void DisplayToolContextMenu(ToolBase tool, Point pt, Rectangle exclusionRect, DropDownPosition dropdownPosition);

        void DisplayToolbarList(Point screenPt);

        void DragItemStart(DragItemType itemType);

        void DragItemEnd(DragItemType itemType);

        bool ExpandToolbarsToDisplayAllTools { get; }

        bool IsCustomizeDialogHandle(IntPtr handle);

        bool IsEnabled { get; }

        bool IsPointInCurrentOpenSubForm(Point screenPt);

        bool IsPointOverCustomizer(Point screenPt);

        bool IsPointOverPopupMenu(Point screenPt);

        void OnContextualTabGroupClicked(ContextualTabGroup group);

        void OnEnterCustomizeMode(UltraToolbarsManager managerBeingDesigned);

        void OnExitCustomizeMode();

        void OnExistingToolsInserted(ToolsCollectionBase destination);

        void OnApplicationMenuButtonClicked();

        void OnGalleryFilterClicked(GalleryToolItemGroupFilter filter);

        void OnGalleryGroupClicked(GalleryToolItemGroup group);

        void OnGalleryItemClicked(GalleryToolItem item);

        void OnNewCustomizeToolSelected(ToolBase tool, Point mousePoint);

        void OnNewToolAdded(ToolBase tool);

        void OnRibbonGroupClicked(RibbonGroup group);

        void OnTabClicked(RibbonTab tab);

        void OnToolbarClicked(UltraToolbarBase toolbar);

        void OnToolbarsManagerInitialized(UltraToolbarsManager manager);

        object SelectedObject { get; }

        void SetCapture(bool capture);

        bool ShouldDisplayInsertionPoint(ToolBase tool, UIElement toolElement);

        bool ShouldDisplayRibbonAddButtons { get; }

        bool ShouldDisplayToolbarList { get; }

        bool ShouldDisplayDesignerButtons { get; }

        bool ShouldDisplayNewToolPlaceHolder(object toolsOwner);

        /// <summary>
        /// Returns the DialogResult of the shown form, so callers can branch on how it was closed.
        /// </summary>
        DialogResult ShowDialog(Form form);

        IWin32Window DialogOwner { get; }

        bool AllowToolCustomization { get; }
    }
}
