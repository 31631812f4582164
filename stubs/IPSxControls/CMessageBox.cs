// Stands in for the product WPF control library IPSxControls: its message box.
using System.Windows;

namespace IPSxControls
{
    public enum eMessageBoxButton { OK, OKCancel, YesNo, YesNoCancel }
    public enum eMessageBoxImage { None, Information, Question, Warning, Error }
    public enum eMessageBoxResult { None, OK, Cancel, Yes, No }

    public static partial class CMessageBox
    {
        public static eMessageBoxResult Show(string text, string caption = "", eMessageBoxButton button = eMessageBoxButton.OK, eMessageBoxImage icon = eMessageBoxImage.None)
        {
            // no WPF application runs (a service, or any program under Mono): there is no one to ask, the text goes to the log
            if (Application.Current == null) { IPSxCore.Log.TraceError(text.Replace('\n', ' ')); return eMessageBoxResult.None; }
            return ShowBox(text, caption, button, icon);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static eMessageBoxResult ShowBox(string text, string caption, eMessageBoxButton button, eMessageBoxImage icon)
        {
            var r = MessageBox.Show(text, caption, (MessageBoxButton)button, (MessageBoxImage)(icon == eMessageBoxImage.Error ? 16 : icon == eMessageBoxImage.Warning ? 48 : icon == eMessageBoxImage.Question ? 32 : icon == eMessageBoxImage.Information ? 64 : 0));
            switch (r) { case MessageBoxResult.OK: return eMessageBoxResult.OK; case MessageBoxResult.Cancel: return eMessageBoxResult.Cancel; case MessageBoxResult.Yes: return eMessageBoxResult.Yes; case MessageBoxResult.No: return eMessageBoxResult.No; }
            return eMessageBoxResult.None;
        }

        public static eMessageBoxResult Show(Window owner, string text, string caption = "", eMessageBoxButton button = eMessageBoxButton.OK, eMessageBoxImage icon = eMessageBoxImage.None)
        {
            return Show(text, caption, button, icon);
        }
    }
}
