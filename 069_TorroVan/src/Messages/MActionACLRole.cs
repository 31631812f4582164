/*
 * Fields of an access-control role entry, with the short codes allowed for TargetType.
 */
namespace TorroVan.Messages {
	public partial class MActionACLRole
	{
		
		public MCode Role;
		
		public string TargetType;
		
		public string TargetExpression;
		
		public MCode TargetCode;

		public static readonly string TARGETTYPE_EVALUATED_USER = "EU";
		public static readonly string TARGETTYPE_FIXED_USER = "FU";
		public static readonly string TARGETTYPE_EVALUATED_GROUP = "EG";
		public static readonly string TARGETTYPE_FIXED_GROUP = "FG";
		/// <summary>
		/// Lists all four target-type codes declared above, for code that needs to go through or
		/// check them.
		/// </summary>
		public static readonly string[] ALL_TARGETTYPE = { TARGETTYPE_EVALUATED_USER, TARGETTYPE_FIXED_USER, TARGETTYPE_EVALUATED_GROUP, TARGETTYPE_FIXED_GROUP };
	}
}
