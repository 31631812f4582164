/*
 * Managed document set tied to a CLIXRoot and a native document set. Reset detaches it and frees
 * the native set. The shorter InsertFolder and InsertTree overloads default to no import flags.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Microsoft.VisualC;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.XClassify.CLIX
{
    public partial class DocSet : IDisposable 
    {
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
        {
            if (bDisposing)
            {
                this.release_internal();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private DocSet()
        {
        }

        internal unsafe void Reset()
        {
            // The root reference gates the whole reset. After a first Reset clears it, later calls
            // do nothing. When the root is already null, the native set is not destroyed here.
            if (this._root !=null)
            {
                this._root = null;

                if (this.m_pDocSet != null)
                {
                    Module1.DestroyDocSet(this.m_pDocSet, 1);
                }
                this.m_pDocSet = null;
                this.m_bLoaded = false;
            }
        }

        public void InsertFolder(int classId, string folder)
        {
            // Forwards with DocImportFlags.None; InsertTree below does the same.
            this.InsertFolder(classId, folder, DocImportFlags.None);
        }

        public void InsertTree(string rootFolder)
        {
            this.InsertTree(rootFolder, DocImportFlags.None);
        }

        internal bool m_bLoaded;

        internal CLIXRoot _root;

        internal unsafe CDDInterface.CDocSet* m_pDocSet;
    }
}
