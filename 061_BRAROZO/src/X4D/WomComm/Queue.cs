/*
 * Holds a queue's numeric id and internal id, both fixed at construction; ToString formats them as
 * [internalId|queueId], e.g. [abc|17].
 */
namespace BRAROZO.X4D.WomComm
{

	internal class Queue
	{
		private int queueId;
		private string internalId;

		public Queue(int queueId, string internalId)
		{
			this.queueId = queueId;
			this.internalId = internalId;
		}

		public int QueueId
		{
			get { return queueId; }
		}

		public string InternalId
		{
			get { return internalId; }
		}

		public override string ToString()
		{
			return "[" + internalId + "|" + queueId + "]";
		}
	}
}
