/*
 * Runs one spell-check pass over the text-bearing controls inside a container. SpellCheck first
 * calls GetSpellCheckTargets, which walks the control tree depth-first and gathers labels, link
 * labels and multiline text boxes that have text. It then switches the spell checker to
 * multi-control mode, loads the shared dictionaries, registers each gathered control as a target
 * and opens the dialog. Collection must finish before registration, because targets are registered
 * in the order the walk found them.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Infragistics.Win.UltraWinSpellChecker;
using Infragistics.Win.TextEditor.Spelling;

namespace ChronicleReport
{
    public class SpellCheckHelper
    {

        #region Public Methods

        public static void SpellCheck(Control parentControl, ref UltraSpellChecker spellChecker)
        {
            List<Control> spellCheckTargets = new List<Control>();
            GetSpellCheckTargets(parentControl, ref spellCheckTargets);

            spellChecker.SpellCheckMode = SpellCheckMode.SpellCheckMulticontrols;
            // The dictionaries are built from the file on every call, so changes to that file are
            // picked up the next time this method runs.
            spellChecker.SharedDictionaries = SharedDictionarySettings.BuildFromFile(spellChecker.SharedDictionarySource.StorageLocation);

            foreach (Control spellCheckTarget in spellCheckTargets)
            {
                spellChecker.SetSpellCheckTarget(spellCheckTarget, spellCheckTarget, true);
            }

            // The dialog is shown even when the walk found no targets.
            spellChecker.ShowSpellCheckDialog();

        }

        /// <summary>
        /// Returns groups of controls that will utilize independent spell-check dictionaries
        /// </summary>   
        private static void GetSpellCheckTargets(Control parentControl, ref List<Control> controls)
        {
            // A label is a leaf. It is added only when its text is non-empty, and its children are
            // never walked.
            if (parentControl is Label)
            {
                Label oLbl = (Label)parentControl;
                if (!string.IsNullOrEmpty(oLbl.Text))
                {
                    controls.Add(parentControl);
                }
            }
            else if (parentControl is GroupBox)
            {
                // A group box is never added itself; only its children are searched. For example,
                // a group box holding a label with text and a label without text contributes just
                // the first label.
                GroupBox grpBx = (GroupBox)parentControl;
                foreach (Control childControl in grpBx.Controls)
                {
                    GetSpellCheckTargets(childControl, ref controls);
                }
            }

            else if (parentControl is LinkLabelCtrl)
            {
                LinkLabelCtrl llbl = (LinkLabelCtrl)parentControl;
                if (!string.IsNullOrEmpty(llbl.Text))
                {
                    controls.Add(llbl);
                }

            }
            else if (parentControl is TextBoxCtrl)
            {
                TextBoxCtrl txtBx = (TextBoxCtrl)parentControl;
                // A multiline text box is a leaf that is added only when it has text, so an empty
                // one is skipped and its children are not searched. A single-line box is never
                // added, but its children are searched, just as in the default branch.
                if (txtBx.Multiline)
                {
                    if (!string.IsNullOrEmpty(txtBx.Text))
                    {
                        controls.Add(parentControl);
                    }
                }
                else
                {
                    foreach (Control childControl in parentControl.Controls)
                    {
                        GetSpellCheckTargets(childControl, ref controls);
                    }

                }
            }
            else
            {
                // Any other control is not added but is searched for children. A form or panel
                // therefore contributes matches nested at any depth, in the order of each Controls
                // collection.
                foreach (Control childControl in parentControl.Controls)
                {
                    GetSpellCheckTargets(childControl, ref controls);
                }

            }
        }
        #endregion
    }
}
