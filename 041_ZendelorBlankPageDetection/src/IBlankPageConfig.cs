using System;

namespace Zendelor.BlankPageDetection
{
    /// <summary>
    /// Not exposed to COM; only IBlankPageDetection is COM visible in this library.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ExitRequestHandler(object sender, EventArgs e);

    /// <summary>
    /// Defines basic frontend for blank page masks
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface IBlankPageConfig
    {
        /// <summary>
        /// Raised by a config frontend to ask its host to close it; the host is expected to call
        /// OnClose afterwards.
        /// </summary>
        event ExitRequestHandler OnExitRequest;

        void SetBlankPageImages(BlankPageImages blankPageImages);

        void SetBlankPagesPar(BlankPagesPar blankPagesPar);

        void ShowView(int blankPageId);

        /// <summary>
        /// delete and save files as required.
        /// </summary>
        void OnClose();

        /// <summary>
        /// Lets the host decide whether OnClose has anything to store.
        /// </summary>
        bool IsModified();
    }
}
