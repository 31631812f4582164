/*
 * Wraps one SyntaxRichTextBox that fills the control and sets it up for keyword highlighting in
 * red, with string and integer highlighting off. Events of the inner box are caught by private
 * handlers and raised again as this control's own events, whose subscribers are stored in delegate
 * fields updated by compare-and-swap loops. Setting Text goes through SetText, which raises
 * _suspendEvents so that loading text fires neither TextChanged nor ContextChanged. After each key
 * release RecalculateSize recounts the lines, and LineCountChanged fires when that count differs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.RuleEditor
{
    /// <summary>
    /// Kombiniert eine Textbox mit einer Syntax-Hervorhebung und einer Zeilenzählung
    /// </summary>
    public class RulesEditor : UserControl
    {
        #region WINMSG

        private const int WM_KEYDOWN = 0x100;
        private const int WM_KEYUP = 0x101;
        #endregion

        #region Events
        private EventHandler _textChangedHandler;
        /// <summary>
        /// Subscribers are kept in _textChangedHandler, not in the base control's event list, and
        /// TextBox_TextChanged raises them with this control as sender. The add and remove
        /// accessors of every event below use this same lock-free retry loop.
        /// </summary>
        public event EventHandler TextChanged
        {
            add
            {
                EventHandler current = _textChangedHandler;
            EventHandler expected, updated;

                do {
                expected = current;
                updated = (EventHandler)Delegate.Combine(expected, value);
                    // CompareExchange writes updated only if the field still holds expected, and
                    // it always returns the value it found; if another thread changed the field in
                    // between, that value differs from expected and the loop combines again on top
                    // of it.
                    current = System.Threading.Interlocked.CompareExchange(ref _textChangedHandler, updated, expected);
            } while (current != expected);
            }
            remove
            {
                EventHandler current = _textChangedHandler;
            EventHandler expected, updated;

                do {
                expected = current;
                // Delegate.Remove drops the last occurrence of value from the invocation list; if
                // value was never added the list comes back unchanged, and removing the last
                // handler leaves null.
                updated = (EventHandler)Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _textChangedHandler, updated, expected);
            } while (current != expected);
            }
        }

        /// <summary>
        /// Raised from TextBox_SelectionChanged when the inner box reports a selection change.
        /// </summary>
        private EventHandler _contextChangedHandler;
        public event EventHandler ContextChanged
        {
            add
            {
                EventHandler current = _contextChangedHandler;
            EventHandler expected, updated;

                do {
                expected = current;
                updated = (EventHandler)Delegate.Combine(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _contextChangedHandler, updated, expected);
            } while (current != expected);
            }
            remove
            {
                EventHandler current = _contextChangedHandler;
            EventHandler expected, updated;

                do {
                expected = current;
                updated = (EventHandler)Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _contextChangedHandler, updated, expected);
            } while (current != expected);
            }
        }

        private KeyEventHandler _keyDownHandler;
        public event KeyEventHandler KeyDown
        {
            add
            {
                KeyEventHandler current = _keyDownHandler;
            KeyEventHandler expected, updated;

                do {
                expected = current;
                updated = (KeyEventHandler)Delegate.Combine(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _keyDownHandler, updated, expected);
            } while (current != expected);
            }
            remove
            {
                KeyEventHandler current = _keyDownHandler;
            KeyEventHandler expected, updated;

                do {
                expected = current;
                updated = (KeyEventHandler)Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _keyDownHandler, updated, expected);
            } while (current != expected);
            }
        }

        private KeyEventHandler _keyUpHandler;
        public event KeyEventHandler KeyUp
        {
            add
            {
                KeyEventHandler current = _keyUpHandler;
            KeyEventHandler expected, updated;

                do {
                expected = current;
                updated = (KeyEventHandler)Delegate.Combine(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _keyUpHandler, updated, expected);
            } while (current != expected);
            }
            remove
            {
                KeyEventHandler current = _keyUpHandler;
            KeyEventHandler expected, updated;

                do {
                expected = current;
                updated = (KeyEventHandler)Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _keyUpHandler, updated, expected);
            } while (current != expected);
            }
        }

        private KeyPressEventHandler _keyPressHandler;
        public event KeyPressEventHandler KeyPress
        {
            add
            {
                KeyPressEventHandler current = _keyPressHandler;
            KeyPressEventHandler expected, updated;

                do {
                expected = current;
                updated = (KeyPressEventHandler)Delegate.Combine(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _keyPressHandler, updated, expected);
            } while (current != expected);
            }
            remove
            {
                KeyPressEventHandler current = _keyPressHandler;
            KeyPressEventHandler expected, updated;

                do {
                expected = current;
                updated = (KeyPressEventHandler)Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _keyPressHandler, updated, expected);
            } while (current != expected);
            }
        }

        private MouseEventHandler _mouseUpHandler;
        public event MouseEventHandler MouseUp
        {
            add
            {
                MouseEventHandler current = _mouseUpHandler;
            MouseEventHandler expected, updated;

                do {
                expected = current;
                updated = (MouseEventHandler)Delegate.Combine(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _mouseUpHandler, updated, expected);
            } while (current != expected);
            }
            remove
            {
                MouseEventHandler current = _mouseUpHandler;
            MouseEventHandler expected, updated;

                do {
                expected = current;
                updated = (MouseEventHandler)Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _mouseUpHandler, updated, expected);
            } while (current != expected);
            }
        }

        /// <summary>
        /// Raised only from TextBox_KeyUp, after RecalculateSize has changed _lineCount.
        /// </summary>
        private EventHandler _lineCountChangedHandler;
        /// <summary>
        /// Wird ausgelöst, wenn sich die Anzahl der Zeilen ändert
        /// </summary>
        public event EventHandler LineCountChanged
        {
            add
            {
                EventHandler current = _lineCountChangedHandler;
            EventHandler expected, updated;

                do {
                expected = current;
                updated = (EventHandler)Delegate.Combine(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _lineCountChangedHandler, updated, expected);
            } while (current != expected);
            }
            remove
            {
                EventHandler current = _lineCountChangedHandler;
            EventHandler expected, updated;

                do {
                expected = current;
                updated = (EventHandler)Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange(ref _lineCountChangedHandler, updated, expected);
            } while (current != expected);
            }
        }
        #endregion

        /// <summary>
        /// Written only by RecalculateSize and read by LineCount; it stays 0 for empty text and
        /// also for single-line text, because the one-line branch there does not set it.
        /// </summary>
        private int _lineCount = 0;
        /// <summary>
        /// True only while SetText runs; it mutes TextChanged and ContextChanged but not the key
        /// and mouse events.
        /// </summary>
        private bool _suspendEvents = false;

        #region Konstruktoren
        /// <summary>
        /// Erstellt eine neue Instanz der Klasse RulesEditor
        /// </summary>
        public RulesEditor()
        {
            InitializeComponent();
            // The color and the string and integer options are set before CompileKeywords runs;
            // AddKeywords likewise calls CompileKeywords after each change to the keyword list.
            syntaxRichTextBox.Settings.KeywordColor = Color.Red;
            syntaxRichTextBox.Settings.EnableStrings = false;
            syntaxRichTextBox.Settings.EnableIntegers = false;
            syntaxRichTextBox.CompileKeywords();
        }

        public void AddKeywords(IEnumerable<string> keywords)
        {
            // Keywords are appended as given, with no check for duplicates, and then
            // CompileKeywords is called again.
            syntaxRichTextBox.Settings.Keywords.AddRange(keywords);
            syntaxRichTextBox.CompileKeywords();
        }
        #endregion

        #region Eigenschaften
        /// <summary>
        /// Gibt die Schriftfarbe an
        /// </summary>
        public override Color ForeColor
        {
            get
            {
                return base.ForeColor;
            }
            set
            {
                // Unlike BackColor, the value is stored only on this control and is not passed to
                // syntaxRichTextBox.
                base.ForeColor = value;
            }
        }

        /// <summary>
        /// Text
        /// </summary>
        public override string Text
        {
            get
            {
                return syntaxRichTextBox.Text;
            }
            set
            {
                // Goes through SetText, so an empty string clears the current text, and null
                // throws before the try block.
                SetText(value);
            }
        }

        /// <summary>
        /// Hintergrundfarbe
        /// </summary>
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                // The inner box covers the whole control, so it gets the same color to keep the
                // background uniform.
                base.BackColor = value;
                syntaxRichTextBox.BackColor = value;
            }
        }
        #endregion

        #region Ereignisse

        /// <summary>
        /// Textbox wurde verändert
        /// </summary>
        private void TextBox_TextChanged(object sender, System.EventArgs e)
        {
            // Handlers get this control as sender and EventArgs.Empty, not the inner box's
            // arguments; nothing is raised while SetText is loading text.
            if (!_suspendEvents)
            {
                if (_textChangedHandler != null)
            {
                _textChangedHandler(this, EventArgs.Empty);
            }
            }
        }

        /// <summary>
        /// Auswahl in der Textbox wurde verändert
        /// </summary>
        private void TextBox_SelectionChanged(object sender, System.EventArgs e)
        {
            if (!_suspendEvents)
            {
                // Selection changes are also dropped while the inner box reports
                // IgnoreSelectionChanges.
                if ((!syntaxRichTextBox.IgnoreSelectionChanges))
            {
                if (_contextChangedHandler != null)
                {
                    _contextChangedHandler(this, EventArgs.Empty);
                }
            }
            }
        }
        #endregion

        #region Methoden

        private void SetText(string Text)
        {
            // Empty text also goes through, so the box is cleared; null throws here.
            if (Text.Length >= 0)
            {
                try
                {
                    // The flag goes up before Clear so that clearing, assigning and
                    // ProcessAllLines all run without raising TextChanged or ContextChanged to
                    // subscribers.
                    _suspendEvents = true;
                    syntaxRichTextBox.Clear();
                    syntaxRichTextBox.Text = Text;
                    syntaxRichTextBox.ProcessAllLines();
                    _suspendEvents = false;
                }
                catch (System.Exception ex)
                {
                    // The exception is shown in a message box with an empty caption and is not
                    // rethrown, so a failing Text assignment returns normally; the flag is reset
                    // here too so events do not stay muted.
                    System.Windows.Forms.MessageBox.Show(ex.Message, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    _suspendEvents = false;
                }
            }
        }

        /// <summary>
        /// Berechnet die Größe des Text unter der gewählten Schriftart
        /// </summary>
        public Size RecalculateSize()
        {
            // Only Height is computed and Width is always 0; the method also resets _lineCount as
            // a side effect, which TextBox_KeyUp relies on.
            Size sz = new Size();

            sz.Width = 0;
            string Text = this.Text;
            _lineCount = 0;
            if ((Text.Length > 0))
            {
                      // Two line counts are taken, the length of Lines and the line index of the
                      // last character plus one, and the larger wins; for the three characters a,
                      // newline, b, Lines gives 2 and the last character sits on line index 1, so
                      // 1 + 1 = 2 and i = 2.
                      int i = syntaxRichTextBox.Lines.GetLength(0);
                int lastCharLinenr = syntaxRichTextBox.GetLineFromCharIndex(Text.Length - 1);
                lastCharLinenr = lastCharLinenr + 1;

                if ((lastCharLinenr > i))
                {
                    i = lastCharLinenr;
                }

                // One line gives exactly the font height and leaves _lineCount at 0; more lines
                // add one pixel per line, so with a font height of 15 and i = 3 the height is (15
                // + 1) * 3 = 48 and _lineCount becomes 3.
                if ((i == 1))
                {
                    sz.Height = syntaxRichTextBox.Font.Height;
                }
                else
                {
                    int Hoehe = (syntaxRichTextBox.Font.Height);
                    sz.Height = (Hoehe + 1) * i;
                    _lineCount = i;
                }

            }
            else
            {
                // Empty text still reports one line's height, with _lineCount at 0.
                sz.Height = syntaxRichTextBox.Font.Height;
            }

            return sz;

        }

        #endregion

        #region Ereignisse der Klassenkomponenten

        /// <summary>
        /// Taste wird gedrückt
        /// </summary>
        private void TextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Key events pass this control as sender together with the inner box's own event
            // arguments, so a subscriber sees and can change that same KeyEventArgs object.
            if ((_keyDownHandler != null))
            {
                _keyDownHandler(this, e);
            }
        }

        /// <summary>
        /// Taste wird gelöst
        /// </summary>
        private void TextBox_KeyUp(object sender, KeyEventArgs e)
        {
            // Subscribers to KeyUp run before the line count is refreshed, so they still read the
            // previous LineCount.
            if ((_keyUpHandler != null))
            {
                _keyUpHandler(this, e);
            }

            // The old count is kept to compare after RecalculateSize; since empty text and one
            // line both count as 0, going from one line to two fires LineCountChanged (0 to 2),
            // but typing the first character does not. LineCount is refreshed only here and when
            // RecalculateSize is called directly, so Paste, Delete or setting Text leave it
            // unchanged until the next key release.
            int LCount = _lineCount;
            RecalculateSize();
            if ((LCount != _lineCount))
            {
                if ((_lineCountChangedHandler != null))
                {
                    _lineCountChangedHandler(this, EventArgs.Empty);
                }
            }

        }

        private void syntaxRichTextBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            if ((_keyPressHandler != null))
            {
                _keyPressHandler(this, e);
            }
        }

        #endregion

        #region "Anzahl der Zeilen"

        /// <summary>
        /// Gibt die Anzahl der Zeilen zurück
        /// </summary>
        public int LineCount
        {
            get
            {
                return _lineCount;
            }
        }
        #endregion

        #region "Text/Leistentreiber"


        /// <summary>
        /// Nachricht für MouseUp erhalten
        /// </summary>
        private void TextBox_MouseUp(object sender, MouseEventArgs e)
        {
            if ((_mouseUpHandler != null))
            {
                // Unlike the other forwarded events, the inner box is passed on as sender here,
                // not this control.
                _mouseUpHandler(sender, e);
            }
        }

        /// <summary>
        /// Gibt an ob Text "Ausschneiden" kann
        /// </summary>
        public bool CanCut()
        {
            // CanCut, CanDelete and CanCopy share one test: true only when the selection holds at
            // least one character.
            return (syntaxRichTextBox.SelectedText.Length > 0);
        }

        /// <summary>
        /// Gibt an ob Text "Löschen" kann
        /// </summary>
        public bool CanDelete()
        {
            return (syntaxRichTextBox.SelectedText.Length > 0);
        }

        /// <summary>
        /// Gibt an ob Text "Kopieren" kann
        /// </summary>
        public bool CanCopy()
        {
            return (syntaxRichTextBox.SelectedText.Length > 0);
        }


        /// <summary>
        /// Editor-Methoden
        /// </summary>
        public void Cut()
        {
            syntaxRichTextBox.Cut();
        }

        public void Delete()
        {
            // Assigning an empty string replaces the selection; because _suspendEvents is not set,
            // removing text here raises TextChanged just as typing does.
            syntaxRichTextBox.SelectedText = "";
        }

        public void Copy()
        {
            syntaxRichTextBox.Copy();
        }

        public void Paste()
        {
            syntaxRichTextBox.Paste();
        }

        public void SetSelection(int startIndex, int length)
        {
            // Start is set before length because SelectionLength counts from the current
            // SelectionStart.
            syntaxRichTextBox.SelectionStart = startIndex;
            syntaxRichTextBox.SelectionLength = length;
        }

        public int CursorPosition
        {
            get
            {
                // Reads and writes SelectionStart, so while text is selected this is the
                // selection's start index.
                return syntaxRichTextBox.SelectionStart;
            }
            set
            {
                syntaxRichTextBox.SelectionStart = value;
            }
        }

        public Point GetPositionFromCharIndex(int index)
        {
            return syntaxRichTextBox.GetPositionFromCharIndex(index);
        }
        #endregion

        #region "Ressourcen freigeben"
        /// <summary>
        /// Gibt die verwendeten Ressourcen frei
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion



        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        ///Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// The only child control; the text, selection, clipboard and highlighting calls of
        /// RulesEditor all go to it, and InitializeComponent docks it to fill the control.
        /// </summary>
        private SyntaxRichTextBox syntaxRichTextBox;

        /// <summary>
        /// Hooks the six inner-box events to the private handlers above, which are the only places
        /// where this control's public events are raised.
        /// </summary>
        private void InitializeComponent()
        {
            this.syntaxRichTextBox = new SyntaxRichTextBox();
            this.SuspendLayout();
            // 
            // syntaxRichTextBox
            // 
            this.syntaxRichTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.syntaxRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.syntaxRichTextBox.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.syntaxRichTextBox.Location = new System.Drawing.Point(0, 0);
            this.syntaxRichTextBox.Name = "TextBox";
            this.syntaxRichTextBox.Size = new System.Drawing.Size(10, 14);
            this.syntaxRichTextBox.TabIndex = 0;
            this.syntaxRichTextBox.Text = "";
            this.syntaxRichTextBox.SelectionChanged += new System.EventHandler(this.TextBox_SelectionChanged);
            this.syntaxRichTextBox.MouseUp += new System.Windows.Forms.MouseEventHandler(this.TextBox_MouseUp);
            this.syntaxRichTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TextBox_KeyDown);
            this.syntaxRichTextBox.KeyUp += new System.Windows.Forms.KeyEventHandler(this.TextBox_KeyUp);
            this.syntaxRichTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.syntaxRichTextBox_KeyPress);
            this.syntaxRichTextBox.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // RulesEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.syntaxRichTextBox);
            this.Name = "RulesEditor";
            this.Size = new System.Drawing.Size(10, 14);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
