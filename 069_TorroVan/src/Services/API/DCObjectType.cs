/*
 * Exposes the DCObjectType operations as static wrappers that each forward one request through a
 * Connection the caller supplies. Every wrapper packs its arguments into three parallel arrays
 * (parameter names, declared types and message values), together with the service name and an
 * operation name. It then hands them to CallSingle, CallList or CallNone, depending on whether it
 * expects one result, a list or nothing. Result holders are created empty before the call and
 * returned afterward, so the caller gets whatever state the call leaves in them. The class keeps
 * no state between calls.
 */
using System.Collections;
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.API
{
	public class DCObjectType 
	{
		/// <summary>
		/// The private constructor blocks instantiation, so the class is used only through its
		/// static methods.
		/// </summary>
		private DCObjectType()
		{
		}
        									public static MCode Create(MDCObjectTypeCreateData data, Connection connection)
													{
																							// The holder is created before the call because
																							// CallSingle takes it as an argument instead of
																							// returning a value, and this same object is what
																							// the method returns.
																							var _ret_value_ = new MCode();
							 // Position i in the names, types and values arrays describes one
							 // argument, so a new parameter has to be added to all three arrays at
							 // the same index. In this class the leading flag is true exactly for
							 // the calls whose first argument is sent as objid.
							 connection.CallSingle(false, "DCObjectType" ,"create" , new string[] {"data" }, new System.Type[] { typeof(MDCObjectTypeCreateData) }, new IMessage[] {data }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MCode> SearchCode(MDCObjectTypeSearchCriteria criteria, Connection connection)
										{
																							var _ret_value_ = new List<MCode>();
							 // A fresh empty list is passed to CallList and returned unchanged as
							 // an object, so the result holds whatever items the call adds and is
							 // never shared between calls.
							 connection.CallList(false, "DCObjectType" ,"searchCode" , new string[] {"criteria" }, new System.Type[] { typeof(MDCObjectTypeSearchCriteria) }, new IMessage[] {criteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MDCObjectTypeInfo> SearchInfo(MDCObjectTypeSearchCriteria criteria, Connection connection)
										{
																							var _ret_value_ = new List<MDCObjectTypeInfo>();
							 connection.CallList(false, "DCObjectType" ,"searchInfo" , new string[] {"criteria" }, new System.Type[] { typeof(MDCObjectTypeSearchCriteria) }, new IMessage[] {criteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static MCode SearchCommonIndexModel(MDCObjectTypeSearchCriteria criteria, Connection connection)
													{
																							var _ret_value_ = new MCode();
							 connection.CallSingle(false, "DCObjectType" ,"searchCommonIndexModel" , new string[] {"criteria" }, new System.Type[] { typeof(MDCObjectTypeSearchCriteria) }, new IMessage[] {criteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static IList<MCodeList> ComputeTypePaths(MCode instance, Connection connection)
										{
																							var _ret_value_ = new List<MCodeList>();
							 // The result is a list of MCodeList entries, so each item is itself a
							 // list of codes. The instance code goes out under the name instance,
							 // not objid, and with the false flag.
							 connection.CallList(false, "DCObjectType" ,"computeTypePaths" , new string[] {"instance" }, new System.Type[] { typeof(MCode) }, new IMessage[] {instance }, _ret_value_ );
							 return _ret_value_;
					}

										public static MInteger Count(MDCObjectTypeSearchCriteria criteria, Connection connection)
													{
																							var _ret_value_ = new MInteger();
							 // The count arrives in an MInteger holder rather than as an int,
							 // because CallSingle fills an object passed to it. Callers read the
							 // number from that holder.
							 connection.CallSingle(false, "DCObjectType" ,"count" , new string[] {"criteria" }, new System.Type[] { typeof(MDCObjectTypeSearchCriteria) }, new IMessage[] {criteria }, _ret_value_ );
							 return _ret_value_;
					}

										public static MDCObjectTypeInfo Load(MCode instance, Connection connection)
													{
																							var _ret_value_ = new MDCObjectTypeInfo();
							 connection.CallSingle(false, "DCObjectType" ,"load" , new string[] {"instance" }, new System.Type[] { typeof(MCode) }, new IMessage[] {instance }, _ret_value_ );
							 return _ret_value_;
					}

										public static MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo indexCard, MDCObjectTypeCreateData context, Connection connection)
													{
																							var _ret_value_ = new MIndexModelInfo();
							 // The call sends two arguments in the order indexCard, then context,
							 // and all three arrays must list them in that order. The returned
							 // MIndexModelInfo is a new object, not the indexCard that was passed
							 // in.
							 connection.CallSingle(false, "DCObjectType" ,"updateIndexModelBasedOnContext" , new string[] {"indexCard" , "context" }, new System.Type[] { typeof(MIndexModelInfo) , typeof(MDCObjectTypeCreateData) }, new IMessage[] {indexCard , context }, _ret_value_ );
							 return _ret_value_;
					}

										public static void Update(MCode tmpthisinstance, MDCObjectTypeData data, Connection connection)
										{
							 // The C# parameter tmpthisinstance is sent under the name objid,
							 // which marks the object the call acts on. CallNone takes no result
							 // holder, so nothing comes back.
							 connection.CallNone(true, "DCObjectType" ,"update" , new string[] {"objid" , "data" }, new System.Type[] { typeof(MCode) , typeof(MDCObjectTypeData) }, new IMessage[] {tmpthisinstance , data });
					}

										public static void Desactivate(MCode tmpthisinstance, Connection connection)
										{
							 connection.CallNone(true, "DCObjectType" ,"desactivate" , new string[] {"objid" }, new System.Type[] { typeof(MCode) }, new IMessage[] {tmpthisinstance });
					}

										public static void Reactivate(MCode tmpthisinstance, Connection connection)
										{
							 connection.CallNone(true, "DCObjectType" ,"reactivate" , new string[] {"objid" }, new System.Type[] { typeof(MCode) }, new IMessage[] {tmpthisinstance });
					}

										public static void Delete(MCode tmpthisinstance, Connection connection)
										{
							 connection.CallNone(true, "DCObjectType" ,"delete" , new string[] {"objid" }, new System.Type[] { typeof(MCode) }, new IMessage[] {tmpthisinstance });
					}

										public static MDCObjectTypeBCTemplateFullInfo LoadBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode, Connection connection)
													{
																							var _ret_value_ = new MDCObjectTypeBCTemplateFullInfo();
							 // The call sends two MCode arguments: the object code as objid, then
							 // the template code. Both have the same type, so only their order in
							 // the arrays tells them apart.
							 connection.CallSingle(true, "DCObjectType" ,"loadBinaryContentTemplate" , new string[] {"objid" , "templateCode" }, new System.Type[] { typeof(MCode) , typeof(MCode) }, new IMessage[] {tmpthisinstance , templateCode }, _ret_value_ );
							 return _ret_value_;
					}

										public static MCode AddBinaryContentTemplate(MCode tmpthisinstance, MDCObjectTypeBCTemplateCreateData template, Connection connection)
													{
																							var _ret_value_ = new MCode();
							 // The MCode filled here has the same type as the templateCode that
							 // LoadBinaryContentTemplate and RemoveBinaryContentTemplate take.
							 connection.CallSingle(true, "DCObjectType" ,"addBinaryContentTemplate" , new string[] {"objid" , "template" }, new System.Type[] { typeof(MCode) , typeof(MDCObjectTypeBCTemplateCreateData) }, new IMessage[] {tmpthisinstance , template }, _ret_value_ );
							 return _ret_value_;
					}

										public static void RemoveBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode, Connection connection)
										{
							 connection.CallNone(true, "DCObjectType" ,"removeBinaryContentTemplate" , new string[] {"objid" , "templateCode" }, new System.Type[] { typeof(MCode) , typeof(MCode) }, new IMessage[] {tmpthisinstance , templateCode });
					}

	}
}
