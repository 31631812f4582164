/*
 * Declares a message box service and the info object used by one of its Show overloads. The other
 * Show overloads take the same parameters as System.Windows.Forms.MessageBox.Show, adding one at a
 * time. ShowException reports an exception, and InputBox returns a string. The cursor members set
 * or read the cursor, and SetWaitCursor returns a DisposableCursor. CreateMessageBoxInfo builds an
 * IMessageBoxInfo, which AddContent fills line by line before it is passed to Show.
 */
using System;
using System.Windows.Forms;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    /// <summary>
    /// Buttons and icon have no setters, so their values come from whoever builds the object, such
    /// as CreateMessageBoxInfo with its two matching parameters.
    /// </summary>
    public interface IMessageBoxInfo
    {
        bool ShowDetails { get; set; }

        object DetailsTag { get; set; }

        MessageBoxButtons Buttons { get; }
        
        MessageBoxIcon MessageIcon { get; }

        void AddContent(string line, MessageEntryType entryType, System.Drawing.Color color);

        void AddContent(string line, MessageEntryType entryType);
    }

    public interface IMessageBoxService
    {

        DialogResult Show(string text);
        DialogResult Show(string text, string caption);
        DialogResult Show(string text, string caption, MessageBoxButtons buttons);
        DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon);
        DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton);
        DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions messageBoxOptions);
        DialogResult Show(IMessageBoxInfo messageBoxInfo);

        DialogResult ShowException(Exception ex);
        DialogResult ShowException(Exception ex, string caption);
        DialogResult ShowException(Exception ex, string caption, MessageBoxButtons buttons);

        void SetCursor(Cursor cursor);
        Cursor CurrentCursor { get; }
        DisposableCursor SetWaitCursor();
        DisposableCursor SetWaitCursor(string message);

        string InputBox(string Prompt, string Title);
        string InputBox(string Prompt, string Title, string DefaultResponse);
        string InputBox(string Prompt, string Title, string DefaultResponse, int XPos, int YPos);

        IMessageBoxInfo CreateMessageBoxInfo(MessageBoxButtons buttons, MessageBoxIcon icon);
    }
}
