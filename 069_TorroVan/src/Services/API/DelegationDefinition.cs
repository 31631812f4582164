/*
 * Wraps the DelegationDefinition operations as static calls over a Connection the caller supplies.
 * Each method sends its arguments as parallel name, type and value arrays, then fills a new
 * holder, fills a new list, or returns nothing. Calls on an existing definition (update,
 * desactivate, reactivate and delete) send its code as objid with the true flag. Creation, search,
 * count, load and the availability lookups use false. The operator codes from the supervisor
 * lookup have the MCode type that the substitute lookup takes as oper.
 */
using System.Collections;
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.API
{
	public class DelegationDefinition 
	{
		/// <summary>
		/// The private constructor blocks instantiation, so every member is reached statically.
		/// </summary>
		private DelegationDefinition()
		{
		}
        									public static MCode Create(MDelegationDefinitionCreateData delegationDefinition, Connection connection)
													{
																							var _ret_value_ = new MCode();
							 // The argument travels under the label delegationDefinition, so the
							 // names array has to keep that exact text.
							 connection.CallSingle(false, "DelegationDefinition" ,"create" , new string[] {"delegationDefinition" }, new System.Type[] { typeof(MDelegationDefinitionCreateData) }, new IMessage[] {delegationDefinition }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MDelegationDefinitionInfo> Search(MDelegationDefinitionSearchCriteria searchCriteria, Connection connection)
										{
																							var _ret_value_ = new List<MDelegationDefinitionInfo>();
							 connection.CallList(false, "DelegationDefinition" ,"search" , new string[] {"searchCriteria" }, new System.Type[] { typeof(MDelegationDefinitionSearchCriteria) }, new IMessage[] {searchCriteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static MInteger Count(MDelegationDefinitionSearchCriteria searchCriteria, Connection connection)
													{
																							var _ret_value_ = new MInteger();
							 connection.CallSingle(false, "DelegationDefinition" ,"count" , new string[] {"searchCriteria" }, new System.Type[] { typeof(MDelegationDefinitionSearchCriteria) }, new IMessage[] {searchCriteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static MDelegationDefinitionInfo Load(MCode instance, Connection connection)
													{
																							var _ret_value_ = new MDelegationDefinitionInfo();
							 connection.CallSingle(false, "DelegationDefinition" ,"load" , new string[] {"instance" }, new System.Type[] { typeof(MCode) }, new IMessage[] {instance }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MCode> GetAvailableOperatorsForSupervisor(MCode supervisor, Connection connection)
										{
																							var _ret_value_ = new List<MCode>();
							 connection.CallList(false, "DelegationDefinition" ,"getAvailableOperatorsForSupervisor" , new string[] {"supervisor" }, new System.Type[] { typeof(MCode) }, new IMessage[] {supervisor }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MCode> GetAvailableSubstitutesForSupervisor(MCode supervisor, MCode oper, Connection connection)
										{
																							var _ret_value_ = new List<MCode>();
							 // The call sends supervisor, then oper, and both are MCode. Because
							 // the types match, only the array order tells them apart, so swapping
							 // the two values would still compile.
							 connection.CallList(false, "DelegationDefinition" ,"getAvailableSubstitutesForSupervisor" , new string[] {"supervisor" , "oper" }, new System.Type[] { typeof(MCode) , typeof(MCode) }, new IMessage[] {supervisor , oper }, _ret_value_ );
							 return _ret_value_;
					}

										public static void Update(MCode tmpthisinstance, MDelegationDefinitionData definition, Connection connection)
										{
							 // Create takes MDelegationDefinitionCreateData, while update takes
							 // MDelegationDefinitionData under the label definition. The declared
							 // type in the types array must match the value that is sent.
							 connection.CallNone(true, "DelegationDefinition" ,"update" , new string[] {"objid" , "definition" }, new System.Type[] { typeof(MCode) , typeof(MDelegationDefinitionData) }, new IMessage[] {tmpthisinstance , definition });
					}

										public static void Desactivate(MCode tmpthisinstance, Connection connection)
										{
							 // Desactivate and Reactivate are separate operations on the same
							 // objid, and neither one returns a result.
							 connection.CallNone(true, "DelegationDefinition" ,"desactivate" , new string[] {"objid" }, new System.Type[] { typeof(MCode) }, new IMessage[] {tmpthisinstance });
					}

										public static void Reactivate(MCode tmpthisinstance, Connection connection)
										{
							 connection.CallNone(true, "DelegationDefinition" ,"reactivate" , new string[] {"objid" }, new System.Type[] { typeof(MCode) }, new IMessage[] {tmpthisinstance });
					}

										public static void Delete(MCode tmpthisinstance, Connection connection)
										{
							 connection.CallNone(true, "DelegationDefinition" ,"delete" , new string[] {"objid" }, new System.Type[] { typeof(MCode) }, new IMessage[] {tmpthisinstance });
					}

	}
}
