/*
 * Declares the contract of a document classifier, whose methods take untyped objects and return
 * either strings or objects, and of a match item that exposes an engine name, a class name and a
 * confidence; only the match item is marked visible to COM.
 */
using System;
using System.Runtime.InteropServices;


/// Beschreibung der Assembly, und Name jedes bereitgestellten Typs: CLASSIFIER-INTERFACE

namespace Zendelor.XClassify.DocClassifier
{
    [ComVisible(false), Guid("8c153c8e-a4c3-44a0-9954-607f6b3199b2")]
    public interface IDocClassifier
    {
        #region "METHODS"

        /// <summary>
        /// Each parameter typed Object leaves type checking to implementations at run time.
        /// </summary>
        void Initialize(Object oController);
        void LoadClassifier(String universePath);
        void SetMatchConfig(String matchCfgFile);
        String ClassifySuperDocByFreetext(Object oSuperDoc);
        String ClassifySuperDocByFingerprints(Object oSuperDoc);
        Object ClassifySuperDocByFreetextEx(Object oSuperDoc);
        Object ClassifySuperDocByFingerprintsEx(Object oSuperDoc);
        String ClassifySuperDocByDocFreetext(Object oSuperDoc, Object bufDocFreetext);
        Object ClassifySuperDocByDocFreetextEx(Object oSuperDoc, Object bufDocFreetext);
        void DumpDocumentFreeText(Object oSuperDoc, String outDftFile);

        #endregion "METHODS"

        #region "PROPERTIES"

        Boolean XClassifyCfgAvailable { get; }

        #endregion "PROPERTIES"
    };

	[ComVisible(true), Guid("8c153c8e-a4c3-44a0-9954-607f6b3199b4")]
	public interface IMatchItem
	{
		#region "PROPERTIES"

		String EngineName { get; }
		String ClassName { get; }
		/// <summary>
		/// This interface fixes no range or scale for the confidence value.
		/// </summary>
		double Confidence { get; }

		#endregion "PROPERTIES"
	};
}
