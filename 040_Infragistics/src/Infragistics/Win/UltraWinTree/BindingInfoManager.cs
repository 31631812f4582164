/*
 * Holds one BindingInfo per binding manager so each manager's info can be found again. Disposing
 * this registry disposes every registered info, which detaches their event handlers.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Maps binding managers to their <see cref="BindingInfo"/> objects and disposes them together.
    /// </summary>
    internal class BindingInfoManager : DisposableObject
    {
        private Hashtable bindingInfoHash;

        public BindingInfoManager()
        {
            this.bindingInfoHash = new Hashtable();
        }

        public BindingInfo GetBindingInfo(System.Windows.Forms.BindingManagerBase bindingManager)
        {
            // Returns null for a manager that was never added.
            return this.bindingInfoHash[bindingManager] as BindingInfo;
        }

        public void Add(System.Windows.Forms.BindingManagerBase bindingManager, BindingInfo bindingInfo)
        {
            // A manager may be registered only once; a second Add for it throws ArgumentException.
            if (this.bindingInfoHash.ContainsKey(bindingManager))
                throw new ArgumentException("bindingManager already exists in this BindingInfoManager");

            this.bindingInfoHash.Add(bindingManager, bindingInfo);
        }

        protected override void OnDispose()
        {
            foreach (BindingInfo bindingInfo in this.bindingInfoHash.Values)
            {
                bindingInfo.Dispose();
            }

            this.bindingInfoHash = null;
        }
    }
}
