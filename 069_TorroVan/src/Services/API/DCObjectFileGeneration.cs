/*
 * Exposes the remote "DCObjectFileGeneration" service as static wrappers for submitting and
 * generating reports, sending mail, checking links and handling the PDF generation configuration.
 * Each wrapper hands the Connection three parallel arrays of parameter names, types and values,
 * along with the service and operation names. Methods that return data pass a newly created result
 * object or empty list to CallSingle or CallList and return it after the call. SendMail,
 * CheckLinkValidity and SaveConfiguration use CallNone with the flag set to true and return
 * nothing. LoadConfiguration returns the same MDatabasePdfGenerationOptions type that
 * SaveConfiguration accepts.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;

namespace TorroVan.Services.API
{
	/// <summary>
	///	Utility class, otherwise client code would just contain raw SOAP calls.
	/// </summary>
	public class DCObjectFileGeneration {
		private DCObjectFileGeneration () { }

		/// <summary>
		/// submitOverviewReport
		/// </summary>
		public static IList<MCode> SubmitOverviewReport (MOverviewCreateData createData, Connection connection) {
			IList<MCode> _ret_ = new List<MCode> ();

			// This uses CallList, so the result is a list of codes rather than the single MCode
			// returned by the hierarchical and thesaurus report calls further down.
			connection.CallList (
				false,
				"DCObjectFileGeneration", "submitOverviewReport",
				new string[] { "createData" },
				new System.Type[] { typeof (MOverviewCreateData) },
			    new IMessage[] { createData },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// sendMail
		/// </summary>
		public static void SendMail (MDCObjectMail mail, Connection connection) {
			connection.CallNone (
				true,
				"DCObjectFileGeneration", "sendMail",
				new string[] { "mail" },
				new System.Type[] { typeof (MDCObjectMail) },
			    new IMessage[] { mail });
		}

		/// <summary>
		/// checkLinkValidity
		/// </summary>
		public static void CheckLinkValidity (MString link, Connection connection) {
			connection.CallNone (
				true,
				"DCObjectFileGeneration", "checkLinkValidity",
				new string[] { "link" },
				new System.Type[] { typeof (MString) },
			    new IMessage[] { link });
		}

		/// <summary>
		/// generateOverviewDirectly
		/// </summary>
		public static IList<MReportFullInfo> GenerateOverviewDirectly (MOverviewCreateData createData, Connection connection) {
			IList<MReportFullInfo> _ret_ = new List<MReportFullInfo> ();

			connection.CallList (
				false,
				"DCObjectFileGeneration", "generateOverviewDirectly",
				new string[] { "createData" },
				new System.Type[] { typeof (MOverviewCreateData) },
			    new IMessage[] { createData },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// generateExtractionDirectly
		/// </summary>
		public static IList<MReportFullInfoList> GenerateExtractionDirectly (MExtractionList extractionList, Connection connection) {
			IList<MReportFullInfoList> _ret_ = new List<MReportFullInfoList> ();

			// Takes a whole MExtractionList in one call and returns a list of MReportFullInfoList,
			// one level deeper than the list of MReportFullInfo from GenerateOverviewDirectly.
			connection.CallList (
				false,
				"DCObjectFileGeneration", "generateExtractionDirectly",
				new string[] { "extractionList" },
				new System.Type[] { typeof (MExtractionList) },
			    new IMessage[] { extractionList },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// generateHierarchicalTreeReport
		/// </summary>
		public static MCode GenerateHierarchicalTreeReport (MCodeList roots, Connection connection) {
			MCode _ret_ = new MCode ();

			// The roots are sent as one MCodeList argument rather than as separate parameters, so
			// each array holds a single entry.
			connection.CallSingle (
				false,
				"DCObjectFileGeneration", "generateHierarchicalTreeReport",
				new string[] { "roots" },
				new System.Type[] { typeof (MCodeList) },
			    new IMessage[] { roots },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// generateHierarchicalThesaurusReport
		/// </summary>
		public static MCode GenerateHierarchicalThesaurusReport (MCode code, Connection connection) {
			MCode _ret_ = new MCode ();

			// This call and the next two thesaurus calls differ only in the operation name string,
			// and that string alone selects the report variant.
			connection.CallSingle (
				false,
				"DCObjectFileGeneration", "generateHierarchicalThesaurusReport",
				new string[] { "code" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { code },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// generateAlphabeticalThesaurusReport
		/// </summary>
		public static MCode GenerateAlphabeticalThesaurusReport (MCode code, Connection connection) {
			MCode _ret_ = new MCode ();

			connection.CallSingle (
				false,
				"DCObjectFileGeneration", "generateAlphabeticalThesaurusReport",
				new string[] { "code" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { code },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// generateInvAlphabeticalThesaurusReport
		/// </summary>
		public static MCode GenerateInvAlphabeticalThesaurusReport (MCode code, Connection connection) {
			MCode _ret_ = new MCode ();

			connection.CallSingle (
				false,
				"DCObjectFileGeneration", "generateInvAlphabeticalThesaurusReport",
				new string[] { "code" },
				new System.Type[] { typeof (MCode) },
			    new IMessage[] { code },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// loadConfiguration
		/// </summary>
		public static MDatabasePdfGenerationOptions LoadConfiguration (Connection connection) {
			MDatabasePdfGenerationOptions _ret_ = new MDatabasePdfGenerationOptions ();

			// No arguments are sent, so all three arrays are empty but are still passed, keeping
			// the call the same shape as the others.
			connection.CallSingle (
				false,
				"DCObjectFileGeneration", "loadConfiguration",
				new string[] {  },
				new System.Type[] {  },
			    new IMessage[] {  },
				_ret_);

			return _ret_;
		}

		/// <summary>
		/// saveConfiguration
		/// </summary>
		public static void SaveConfiguration (MDatabasePdfGenerationOptions pdfGenerationConfiguration, Connection connection) {
			// Sends the options under the name "pdfGenerationConfiguration". Unlike
			// LoadConfiguration, this call returns nothing to the caller.
			connection.CallNone (
				true,
				"DCObjectFileGeneration", "saveConfiguration",
				new string[] { "pdfGenerationConfiguration" },
				new System.Type[] { typeof (MDatabasePdfGenerationOptions) },
			    new IMessage[] { pdfGenerationConfiguration });
		}
	} // public class DCObjectFileGeneration
}
