/*
 * Wraps one Verify edit control for add-in code: its text, caption, read-only and multi-line
 * flags, sizes, selection, database and constraint flags, plus line editing and list commands.
 * Every property and method reads or calls m_InternalCOMObject on each use, so results reflect the
 * engine's state at that moment. Region and ActiveCell build a fresh wrapper on each read, so two
 * reads give different wrapper instances. Some members work one way only: TextLimit and ListHeight
 * can only be set, while Name, the two field flags and the selection positions can only be read.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Verify
{
    [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
    public class Control
    {
        internal Zendelor.Verify.Interop.IControl m_InternalCOMObject;

        /// <summary>
        /// Hands the raw interface and the label "Control" to WrapperList.AddToList before storing
        /// it. Every Control built by ActiveCell, EditView or EditViewEnumerator passes through
        /// this call as well.
        /// </summary>
        [System.CLSCompliant(false)]
        public Control(Zendelor.Verify.Interop.IControl value)
        {
            WrapperList.AddToList(value, "Control");
            m_InternalCOMObject = value;
        }

        public string Text
        {
            get
            {
                return this.m_InternalCOMObject.Text;
            }
            set
            {
                this.m_InternalCOMObject.Text = value;
            }
        }

        public string Caption
        {
            get
            {
                return this.m_InternalCOMObject.Caption;
            }
            set
            {
                this.m_InternalCOMObject.Caption = value;
            }
        }

        /// <summary>
        /// Write-only: there is no getter, so the limit cannot be read back through this wrapper.
        /// </summary>
        public int TextLimit
        {
            set
            {
                this.m_InternalCOMObject.TextLimit = value;
            }
        }

        public Zendelor.AddIn.DRID.Region Region
        {
            get
            {
                // The engine's Region is read twice, once for the null check and once to wrap it.
                // A missing region gives null rather than a wrapper around null.
                if (m_InternalCOMObject.Region == null)
                    return null;

                return new Zendelor.AddIn.DRID.Region(this.m_InternalCOMObject.Region);
            }
        }

        /// <summary>
        /// Name, FieldInConstraint and FieldInDB have only getters, so these values can be changed
        /// only on the engine side.
        /// </summary>
        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
        }

        public bool ReadOnly
        {
            get
            {
                return this.m_InternalCOMObject.ReadOnly;
            }
            set
            {
                this.m_InternalCOMObject.ReadOnly = value;
            }
        }

        public bool FieldInConstraint
        {
            get
            {
                return this.m_InternalCOMObject.FieldInConstraint;
            }
        }

        public bool FieldInDB
        {
            get
            {
                return this.m_InternalCOMObject.FieldInDB;
            }
        }

        public bool ScriptCompletionsEnabled
        {
            get
            {
                return this.m_InternalCOMObject.ScriptCompletionsEnabled;
            }
            set
            {
                this.m_InternalCOMObject.ScriptCompletionsEnabled = value;
            }
        }

        /// <summary>
        /// Returns a new Control around the engine's active cell on each read, or null when the
        /// engine reports none.
        /// </summary>
        public Control ActiveCell
        {
            get
            {
                if (m_InternalCOMObject.ActiveCell == null)
                    return null;

                return new Control(this.m_InternalCOMObject.ActiveCell);
            }
        }

        public bool CustomDBEnabled
        {
            get
            {
                return this.m_InternalCOMObject.CustomDBEnabled;
            }
            set
            {
                this.m_InternalCOMObject.CustomDBEnabled = value;
            }
        }

        /// <summary>
        /// SelStartPos and SelEndPos are read-only. The selection is changed through SetSelection,
        /// which passes both positions to the engine as given.
        /// </summary>
        public int SelStartPos
        {
            get
            {
                return this.m_InternalCOMObject.SelStartPos;
            }
        }

        public int SelEndPos
        {
            get
            {
                return this.m_InternalCOMObject.SelEndPos;
            }
        }

        public bool ShowFieldAlternatives
        {
            get
            {
                return this.m_InternalCOMObject.ShowFieldAlternatives;
            }
            set
            {
                this.m_InternalCOMObject.ShowFieldAlternatives = value;
            }
        }

        /// <summary>
        /// Write-only like TextLimit; the height is forwarded without a range check.
        /// </summary>
        public int ListHeight
        {
            set
            {
                this.m_InternalCOMObject.ListHeight = value;
            }
        }

        /// <summary>
        /// InsertLine and DeleteLine pass the index straight through; no range check is done in
        /// this wrapper.
        /// </summary>
        public void InsertLine(int IndexBefore)
        {
            this.m_InternalCOMObject.InsertLine(IndexBefore);
        }

        public void DeleteLine(int Index)
        {
            this.m_InternalCOMObject.DeleteLine(Index);
        }

        public void ShowList()
        {
            this.m_InternalCOMObject.ShowList();
        }

        public void SetSelection(int StartPos, int EndPos)
        {
            this.m_InternalCOMObject.SetSelection(StartPos, EndPos);
        }

        public void ClearInternalLineInfo()
        {
            this.m_InternalCOMObject.ClearInternalLineInfo();
        }

        public int Height
        {
            get
            {
                return this.m_InternalCOMObject.Height;
            }
            set
            {
                this.m_InternalCOMObject.Height = value;
            }
        }

        public int FontHeight
        {
            get
            {
                return this.m_InternalCOMObject.FontHeight;
            }
            set
            {
                this.m_InternalCOMObject.FontHeight = value;
            }
        }

        public bool MultiLine
        {
            get
            {
                return this.m_InternalCOMObject.MultiLine;
            }
            set
            {
                this.m_InternalCOMObject.MultiLine = value;
            }
        }
    }
}
