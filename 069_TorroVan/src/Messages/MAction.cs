/*
 * Fields of an action message.
 */
namespace TorroVan.Messages {
	public partial class MAction
	{
		
		public string ExecutionConditionExpression;
		
		/// <summary>
		/// Nullable, so that no order can be told apart from order 0.
		/// </summary>
		public int? Order;
		
		public string Type;
	}
}
