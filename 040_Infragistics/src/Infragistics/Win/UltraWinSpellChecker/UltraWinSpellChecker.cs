/*
 * Defines the COM-visible contracts between the spell checker and the controls it checks.
 * ISpellCheckTarget gives the checker a control's text, selection, character geometry and editing
 * operations, plus events for repaint, scroll and text change. IProvideTextBox exposes an inner
 * TextBoxBase. IUltraSpellChecker is the surface editors use to enter and leave edit mode, show
 * the checker, draw errors and build context-menu items.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinSpellChecker
{
    [ComVisible(true)]
    public interface IProvideTextBox
    {
        TextBoxBase TextBox { get; }
    }

    [ComVisible(true)]
    public interface ISpellCheckTarget
    {
        event EventHandler ControlPaint;
        event ScrolledEventHandler Scrolled;
        event EventHandler TextChanged;

        void BeginUpdate();
        void EndUpdate();
        void EnsureCharacterInView(int characterPosition);
        int GetBaselineOffsetAtCharIndex(int characterPosition);
        int GetCharIndexFromPoint(Point location);
        int GetCharWidth(int characterPosition);
        int GetFirstVisibleCharIndex();
        Point GetPointFromCharIndex(int characterPosition);
        void Replace(int startIndex, int length, string newText);
        void Undo();

        bool CanUndo { get; }
        Control Control { get; }
        bool IsUpdating { get; }
        Point Offset { get; }
        string SelectedText { get; set; }
        int SelectionLength { get; set; }
        int SelectionStart { get; set; }
        Size Size { get; }
        string Text { get; }
        bool DrawsErrors { get; }
    }

    /// <summary>
    /// The TypeConverter attribute routes design-time conversion of values of this interface type
    /// through IUltraSpellCheckerConverter.
    /// </summary>
    [TypeConverter(typeof(IUltraSpellCheckerConverter))]
    [ComVisible(true)]
    public interface IUltraSpellChecker
    {
        void OnEnterEditMode(EmbeddableEditorBase editor);
        void OnExitEditMode(EmbeddableEditorBase editor, bool forceExit, bool applyChanges);
        Form ShowSpellCheck(object spellCheckTarget);
        DialogResult ShowSpellCheckDialog(object spellCheckTarget);
        DialogResult ShowSpellCheckDialog(IWin32Window owner, object spellCheckTarget);
        /// <summary>
        /// drawParams is passed by ref, so the implementation works on the caller's variable rather
        /// than on a copy of it.
        /// </summary>
        void DrawErrors(object spellCheckTarget, ref UIElementDrawParams drawParams);
        MenuItemDefinition[] GetContextMenuItemsAt(object spellCheckTarget, Point location);
    }

    /// <summary>
    /// This is the handler type of the Scrolled event declared by ISpellCheckTarget.
    /// </summary>
    [ComVisible(true)]
    public delegate void ScrolledEventHandler(object sender, ScrolledEventArgs e);
}
