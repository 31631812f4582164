// The keyword-highlighting rich text box of the rules editor (SyntaxRichTextBox with its settings), declared in
// no folder: words of the keyword list are coloured, optionally also strings and integers.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI
{
    public class SyntaxSettings
    {
        public List<string> Keywords { get; } = new List<string>();
        public Color KeywordColor { get; set; } = Color.Blue;
        public bool EnableIntegers { get; set; } = true;
        public Color IntegerColor { get; set; } = Color.Red;
        public bool EnableStrings { get; set; } = true;
        public Color StringColor { get; set; } = Color.Gray;
    }

    public class SyntaxRichTextBox : RichTextBox
    {
        private Regex _keywords;
        public SyntaxSettings Settings { get; } = new SyntaxSettings();
        /// <summary>True while the box selects text to colour it: those selections are not the user's.</summary>
        public bool IgnoreSelectionChanges { get; private set; }

        /// <summary>Builds the keyword pattern from the keyword list (whole words).</summary>
        public void CompileKeywords()
        {
            var parts = Settings.Keywords.ConvertAll(Regex.Escape);
            _keywords = parts.Count == 0 ? null : new Regex(@"\b(" + string.Join("|", parts) + @")\b");
        }

        /// <summary>Colours the whole text anew, keeping the caret.</summary>
        public void ProcessAllLines()
        {
            int start = SelectionStart, length = SelectionLength;
            IgnoreSelectionChanges = true;
            SelectAll();
            SelectionColor = ForeColor;
            if (_keywords != null) Paint(_keywords, Settings.KeywordColor);
            if (Settings.EnableIntegers) Paint(new Regex(@"\b\d+\b"), Settings.IntegerColor);
            if (Settings.EnableStrings) Paint(new Regex("\"[^\"\\n]*\""), Settings.StringColor);
            Select(start, length);
            IgnoreSelectionChanges = false;
        }

        private void Paint(Regex r, Color c)
        {
            foreach (Match m in r.Matches(Text)) { Select(m.Index, m.Length); SelectionColor = c; }
        }
    }
}
