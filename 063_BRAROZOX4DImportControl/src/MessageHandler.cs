/*
 * Wraps a DCore controller and creates a private queue for its component role on construction.
 * Both fields are static, so each new instance replaces the controller and queue id shared by all.
 * ReceiveQueueMessage returns false and SendQueueMessage has an empty body.
 */
using System;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.Import.Control
{
    class MessageHandler
    {
        public MessageHandler(Zendelor.DCore.Interop.Controller DCoreController)
        {
            mDCoreController = DCoreController;
            CreatePrivateQueue();
        }

        internal void CreatePrivateQueue()
        {
            mQueueID = mDCoreController.CreatePrivateQueue(mDCoreController.ComponentRole);
        }

        internal Boolean ReceiveQueueMessage()
        {
            return false;
        }

        static int mQueueID;

        internal void SendQueueMessage()
        {
        }

        private static Zendelor.DCore.Interop.Controller mDCoreController = null;
    }
}
