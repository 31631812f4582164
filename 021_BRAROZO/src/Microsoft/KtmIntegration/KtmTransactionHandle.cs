namespace Microsoft.KtmIntegration
{
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using System.Security;
    using System.Security.Permissions;
    using Microsoft.Win32;
    using Microsoft.Win32.SafeHandles;
    using System.Transactions;

    /// <summary>
    /// A SafeHandle class for a KTM transaction handle.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    public class KtmTransactionHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        /// <summary>
        /// ownsHandle is true, so this wrapper is responsible for closing the handle it is given.
        /// </summary>
        internal KtmTransactionHandle(IntPtr handle) : base(true)
        {
            SetHandle(handle);
        }

        /// <summary>
        /// Creates a KTM transaction handle using Transaction.Current.
        /// </summary>
        /// <returns>A KTM transaction handle</returns>
        public static KtmTransactionHandle CreateKtmTransactionHandle()
        {
            // Without an ambient transaction there is nothing to enlist in, so this fails fast
            // instead of passing null on.
            if (Transaction.Current == null)
            {
                throw new InvalidOperationException("Cannot create a KTM handle without Transaction.Current");
            }

            return CreateKtmTransactionHandle(Transaction.Current);
        }

        /// <summary>
        /// Creates a KTM transaction handle using the suplied managed transaction.
        /// </summary>
        /// <remarks>
        /// This is the same as KtmTransaction.GetHandleFromTransaction.  If you need to obtain a KTM transaction handle, this is
        /// the right api to call.  All other APIs are for support scenarios.
        /// </remarks>
        /// <param name="managedTransaction">Managed transaction to obtain the KTM handle from.</param>
        /// <returns>A KTM transaction handle</returns>
        public static KtmTransactionHandle CreateKtmTransactionHandle(Transaction managedTransaction)
        {
            //
            // GetHandleFromTransaction assumed that a transaction has already been created
            //
            IDtcTransaction transaction = TransactionInterop.GetDtcTransaction(managedTransaction);
            IKernelTransaction kernelTransaction = (IKernelTransaction)transaction;

            IntPtr handle;

            int error = kernelTransaction.GetHandle(out handle);

            // A nonzero HRESULT-style code becomes a Win32Exception before any handle object is
            // wrapped.
            HandleError(error);

            // The SafeHandle owns the handle, so ReleaseHandle closes it once when it is disposed
            // or finalized.
            return new KtmTransactionHandle(handle);
        }

        /// <summary>
        /// Releases the handle (the XA which the File handle was created for)
        /// </summary>
        /// <returns></returns>
        protected override bool ReleaseHandle()
        {
            return NativeMethods.CloseHandle(handle);
        }

        private static void HandleError(int error)
        {
            if (error != 0)
            {
                throw new Win32Exception(error);
            }
        }
    }

}
