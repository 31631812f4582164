/*
 * Keeps a text with its selection start and length, set once in the constructor and read back
 * through get-only properties; the values are stored as given, with no checks.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI
{
    public class UndoTextBox
    {
        private string _Text;
        private int _SelStart = 0;
        private int _SelLenght = 0;
        public UndoTextBox(string text, int selStart, int selLenght)
        {
            _Text = text;
            _SelStart = selStart;
            _SelLenght = selLenght;
        }
        public string Text
        {
            get { return _Text; }
        }
        public int SelStart
        {
            get { return _SelStart; }
        }

        public int SelLenght
        {
            get { return _SelLenght; }
        }
    }
}
