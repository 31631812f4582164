/*
 * Defines the queue-messaging contract the endpoints rely on, plus one implementation that
 * forwards calls to a controller given at construction. Queue creation and control messages go
 * straight to the controller, while both queue lookups throw, so only queues created here are
 * usable.
 */
namespace BRAROZO.X4D.WomComm
{
    using System;
    using System.Collections.Generic;

    internal interface Wire
    {
        Queue CreatePrivateQueue(string name);
        Queue GetQueueById(int id);
        Queue GetQueueByName(string name);
        bool ReceiveControlMessage(int queueId, ref object data);
        void SendControlMessage(object data, Queue srcqueue, Queue dstqueue);
        bool MultiThreadCapable { get; }
    }

    internal class DCoreWire : Wire
    {
        Zendelor.DCore.Interop.Controller dcore;
        public DCoreWire(Zendelor.DCore.Interop.Controller dcore)
        {
            this.dcore = dcore;
        }

        public Queue CreatePrivateQueue(string name)
        {
            Queue returnValue = new Queue(dcore.CreatePrivateQueue(name),null);
            return (returnValue);
        }

        public Queue GetQueueById(int id)
        {
            // Always throws, so this wire cannot serve a component that looks up queues by id.
            throw new InvalidOperationException(@"A DCore based component MUST NOT be a client due to platform restrictions :-/");
        }

        public Queue GetQueueByName(string name)
        {
            Socket.DebPrint("ERROR No way to get a queue list in DCore", false);
            throw new InvalidOperationException("No way to get a queue list in DCore");
        }

        public bool ReceiveControlMessage(int queueId, ref object data)
        {
            // These ref arguments only satisfy the controller's signature; their returned values
            // are discarded.
            int dummyTransactionID = -1;
            string dummyNote = "";
            string dummyUnknown = "";
            DateTime dummyDateTime = System.DateTime.Now;
            object payload = new object();

            bool returnValue = dcore.ReceiveQueueMessage(queueId, 0, ref dummyTransactionID, ref dummyNote, ref dummyUnknown, ref dummyDateTime, ref payload);
            // data is overwritten even when the call returns false, so check the result before
            // using it.
            data = payload;

            return (returnValue);
        }

        public void SendControlMessage(object data, Queue srcqueue, Queue dstqueue)
        {
            // Destination id comes before source id in the controller's argument order.
            dcore.SendQueueMessage(dstqueue.QueueId, srcqueue.QueueId, "", 0, data);
        }

        public bool MultiThreadCapable
        {
            get
            {
                // Constant false; it does not ask the controller.
                return false;
            }
        }
    }
}
