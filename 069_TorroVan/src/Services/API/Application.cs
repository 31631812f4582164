using System;
using TorroVan.Messages;
using TorroVan.LowLevel;

namespace TorroVan.Services.API
{
	/// <summary>
	/// Static wrappers over remote Application calls, with no instances. As with AccessControlList,
	/// the calls that return nothing pass true as the first argument and the calls that return a
	/// result pass false.
	/// </summary>
	public class Application
	{
 

		private Application () { }
		 
	
		/// <summary>
		/// { 'Application/importFromZip' } { } Imports from zip.
		/// </summary>
		/// <param name="options"></param>
		/// <param name="connection"></param>
		public static  void ImportFromZip( MApplicationImport options , Connection connection ) {
			// Returns nothing, so any outcome the server reports can only come back through the
			// connection.
			connection.CallNone(true, "Application", "importFromZip" ,new String[] {"options" } ,new Type[] {typeof(MApplicationImport) } ,new IMessage[] {options } );
		}
		 
		/// <summary>
		/// { 'Application/exportToZip' } { } Exports to zip.
		/// </summary>
		/// <param name="options"></param>
		/// <param name="connection"></param>
		/// <returns></returns>
		public static  MBinaryContent ExportToZip( MApplicationExportOptions options , Connection connection ) {
			MBinaryContent __result = new  MBinaryContent();
			// The archive comes back as an MBinaryContent, filled in place into the object created
			// here.
			connection.CallSingle<MBinaryContent>(false, "Application", "exportToZip" ,new String[] {"options" } ,new Type[] {typeof(MApplicationExportOptions) } ,new IMessage[] {options } , __result);
			return __result;
		}
		 
		/// <summary>
		/// { 'Application/getStartupPage' } { } Gets the startup page.
		/// </summary>
		/// <param name="connection"></param>
		/// <returns></returns>
		public static  MString GetStartupPage( Connection connection ) {
			MString __result = new  MString();
			// Takes no parameters, so the name, type and value arrays are empty but must still be
			// passed.
			connection.CallSingle<MString>(false, "Application", "getStartupPage" ,new String[] {} ,new Type[] {} ,new IMessage[] {} , __result);
			return __result;
		}
		 
		/// <summary>
		/// { 'Application/importLicense' } { } Imports a license.
		/// </summary>
		/// <param name="license"></param>
		/// <param name="connection"></param>
		public static  void ImportLicense( MBinaryContent license , Connection connection ) {
			// The license is sent as binary content. Like the other state-changing calls, it
			// passes true as the first argument.
			connection.CallNone(true, "Application", "importLicense" ,new String[] {"license" } ,new Type[] {typeof(MBinaryContent) } ,new IMessage[] {license } );
		}
		 
		/// <summary>
		/// { 'Application/getLicenseRequest' } { } When license is locked, get a license request to be sent to the vendor
		/// </summary>
		/// <param name="connection"></param>
		/// <returns></returns>
		public static  MBinaryContent GetLicenseRequest( Connection connection ) {
			MBinaryContent __result = new  MBinaryContent();
			connection.CallSingle<MBinaryContent>(false, "Application", "getLicenseRequest" ,new String[] {} ,new Type[] {} ,new IMessage[] {} , __result);
			return __result;
		}
	}
}
