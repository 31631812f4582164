using System;
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Static wrappers over remote AccessControlList calls, with no instances. Each call sends
    /// parallel arrays of parameter names, types and values. These must line up index by index, and
    /// the names must match what the server expects.
    /// </summary>
    public class AccessControlList
    {
        private AccessControlList() { }
        
        /// <summary>
        /// { 'AccessControlList/create' } { } Create.
        /// </summary>
        /// <param name="accesControlList"></param>
        /// <param name="connection"></param>
        /// <returns></returns>
        public static  MCode Create( MAccessControlListCreateData accesControlList , Connection connection ) {
			// The result object is created here and filled by the call, so callers always get a
			// non-null MCode.
			MCode __result = new  MCode();
			connection.CallSingle<MCode>(false, "AccessControlList", "create" ,new String[] {"accesControlList" } ,new Type[] {typeof(MAccessControlListCreateData) } ,new IMessage[] {accesControlList } , __result);
			return __result;
		}
		 
		/// <summary>
		/// { 'AccessControlList/count' } { } Count with criteria {all :: true}
		/// </summary>
		/// <param name="criteria"></param>
		/// <param name="connection"></param>
		/// <returns></returns>
		public static  MInteger Count( MAccessControlListSearchCriteria criteria , Connection connection ) {
			MInteger __result = new  MInteger();
			// The count comes back as an MInteger message rather than a plain int.
			connection.CallSingle<MInteger>(false, "AccessControlList", "count" ,new String[] {"criteria" } ,new Type[] {typeof(MAccessControlListSearchCriteria) } ,new IMessage[] {criteria } , __result);
			return __result;
		}
		 
		/// <summary>
		/// { 'AccessControlList/search' } { } Search with criteria {all :: true}
		/// </summary>
		/// <param name="criteria"></param>
		/// <param name="connection"></param>
		/// <returns></returns>
		public static  IList<MAccessControlListInfo> Search( MAccessControlListSearchCriteria criteria , Connection connection ) {
			// The list is filled in place. It stays empty when the server returns no matches.
			IList<MAccessControlListInfo> __result = new  List<MAccessControlListInfo>();
			connection.CallList<MAccessControlListInfo>(false, "AccessControlList", "search" ,new String[] {"criteria" } ,new Type[] {typeof(MAccessControlListSearchCriteria) } ,new IMessage[] {criteria } , __result);
			return __result;
		}
		 
		/// <summary>
		/// { 'AccessControlList/load' } { } Load
		/// </summary>
		/// <param name="code"></param>
		/// <param name="connection"></param>
		/// <returns></returns>
		public static  MAccessControlListInfo Load( MCode code , Connection connection ) {
			MAccessControlListInfo __result = new  MAccessControlListInfo();
			connection.CallSingle<MAccessControlListInfo>(false, "AccessControlList", "load" ,new String[] {"code" } ,new Type[] {typeof(MCode) } ,new IMessage[] {code } , __result);
			return __result;
		}
		 
		/// <summary>
		/// { 'AccessControlList/loadInstance' } { } Load instance
		/// </summary>
		/// <param name="code"></param>
		/// <param name="connection"></param>
		/// <returns></returns>
		public static  MAccessControlListInstanceInfo LoadInstance( MCode code , Connection connection ) {
			MAccessControlListInstanceInfo __result = new  MAccessControlListInstanceInfo();
			connection.CallSingle<MAccessControlListInstanceInfo>(false, "AccessControlList", "loadInstance" ,new String[] {"code" } ,new Type[] {typeof(MCode) } ,new IMessage[] {code } , __result);
			return __result;
		}
		 
		/// <summary>
		/// { 'AccessControlList/update' } { } Update
		/// </summary>
		/// <param name="tmpthisinstance">This ACL</param>
		/// <param name="data"></param>
		/// <param name="connection"></param>
		public static  void Update( MCode tmpthisinstance ,  MAccessControlListData data , Connection connection ) {
			// The wire name is "objid" even though the parameter is tmpthisinstance. The first
			// argument is true for this and the other state-changing calls, and false for the
			// reads above.
			connection.CallNone(true, "AccessControlList", "update" ,new String[] {"objid" ,"data" } ,new Type[] {typeof(MCode) ,typeof(MAccessControlListData) } ,new IMessage[] {tmpthisinstance ,data } );
		}
		 
		/// <summary>
		/// { 'AccessControlList/desactivate' } { } Desactivate
		/// </summary>
		/// <param name="tmpthisinstance">This ACL</param>
		/// <param name="connection"></param>
		public static  void Desactivate( MCode tmpthisinstance , Connection connection ) {
			// Same "objid" naming and first-argument convention as Update.
			connection.CallNone(true, "AccessControlList", "desactivate" ,new String[] {"objid" } ,new Type[] {typeof(MCode) } ,new IMessage[] {tmpthisinstance } );
		}
		 
		/// <summary>
		/// { 'AccessControlList/reactivate' } { } Reactivate
		/// </summary>
		/// <param name="tmpthisinstance">This ACL</param>
		/// <param name="connection"></param>
		public static  void Reactivate( MCode tmpthisinstance , Connection connection ) {
			connection.CallNone(true, "AccessControlList", "reactivate" ,new String[] {"objid" } ,new Type[] {typeof(MCode) } ,new IMessage[] {tmpthisinstance } );
		}
		 
		/// <summary>
		/// { 'AccessControlList/delete' } { } Delete
		/// </summary>
		/// <param name="tmpthisinstance">This ACL</param>
		/// <param name="connection"></param>
		public static  void Delete( MCode tmpthisinstance , Connection connection ) {
			connection.CallNone(true, "AccessControlList", "delete" ,new String[] {"objid" } ,new Type[] {typeof(MCode) } ,new IMessage[] {tmpthisinstance } );
		}
    }
}
