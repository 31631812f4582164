/*
 * Wraps the Delegation operations as static calls over a Connection the caller supplies, one
 * request per method. Creation, search, count, load and the availability lookups use the false
 * flag and fill a fresh holder or list. Update and delete send the target code as objid with the
 * true flag and return nothing. The MCode returned by Create has the same type that Load, Update
 * and Delete take to pick a delegation.
 */
using System.Collections;
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.API
{
	public class Delegation 
	{
		private Delegation()
		{
		}
        									public static MCode Create(MDelegationData data, Connection connection)
													{
																							var _ret_value_ = new MCode();
							 connection.CallSingle(false, "Delegation" ,"create" , new string[] {"data" }, new System.Type[] { typeof(MDelegationData) }, new IMessage[] {data }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MDelegationInfo> Search(MDelegationSearchCriteria criteria, Connection connection)
										{
																							var _ret_value_ = new List<MDelegationInfo>();
							 connection.CallList(false, "Delegation" ,"search" , new string[] {"criteria" }, new System.Type[] { typeof(MDelegationSearchCriteria) }, new IMessage[] {criteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static MInteger Count(MDelegationSearchCriteria criteria, Connection connection)
													{
																							var _ret_value_ = new MInteger();
							 connection.CallSingle(false, "Delegation" ,"count" , new string[] {"criteria" }, new System.Type[] { typeof(MDelegationSearchCriteria) }, new IMessage[] {criteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static MDelegationInfo Load(MCode instance, Connection connection)
													{
																							var _ret_value_ = new MDelegationInfo();
							 connection.CallSingle(false, "Delegation" ,"load" , new string[] {"instance" }, new System.Type[] { typeof(MCode) }, new IMessage[] {instance }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MCode> GetAvailableOperatorsForUser(MCode substituteCode, Connection connection)
										{
																							var _ret_value_ = new List<MCode>();
							 // This method and GetAvailableSubsitutesForUser mirror each other.
							 // This one sends a substitute code and gets operator codes back, and
							 // the other sends an operator code and gets substitute codes.
							 connection.CallList(false, "Delegation" ,"getAvailableOperatorsForUser" , new string[] {"substituteCode" }, new System.Type[] { typeof(MCode) }, new IMessage[] {substituteCode }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MCode> GetAvailableSubsitutesForUser(MCode operatorCode, Connection connection)
										{
																							var _ret_value_ = new List<MCode>();
							 // The operation string is sent verbatim, so its spelling here is the
							 // name the connection is asked to run, and changing it changes which
							 // operation is requested.
							 connection.CallList(false, "Delegation" ,"getAvailableSubsitutesForUser" , new string[] {"operatorCode" }, new System.Type[] { typeof(MCode) }, new IMessage[] {operatorCode }, _ret_value_ );
							 return _ret_value_;
					}

										public static void Update(MCode tmpthisinstance, MDelegationData delegation, Connection connection)
										{
							 // Update sends the new data under the label delegation, while Create
							 // uses data. The names array carries that label alongside the value.
							 connection.CallNone(true, "Delegation" ,"update" , new string[] {"objid" , "delegation" }, new System.Type[] { typeof(MCode) , typeof(MDelegationData) }, new IMessage[] {tmpthisinstance , delegation });
					}

										public static void Delete(MCode tmpthisinstance, Connection connection)
										{
							 connection.CallNone(true, "Delegation" ,"delete" , new string[] {"objid" }, new System.Type[] { typeof(MCode) }, new IMessage[] {tmpthisinstance });
					}

	}
}
