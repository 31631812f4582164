/*
 * Declares the calls an exporter uses to read the host's current super document (kind, level,
 * deletion flag, properties, sheet rotation, recognition results), move to the next child and log
 * debug text.
 */
namespace XExportExtension {
    using XExportExtensionBG;

    public

    interface ICallbackInterface {
	void log_debug2(string FunctionName, string msg);
	void DisposeSuperDoc();
	bool SuperDocIsRegular();
	bool SuperDocIsAttachment();
	bool SuperDocHasResult(string prefix);
	int SuperDocLevel();
	bool SuperDocIsDeleted();
	byte[] SuperDocGetBlobProperty(string name);
	string SuperDocGetStringProperty(string name);
	double SuperDocSheetRotation(string prefix);
	bool NextChildSuperDoc();
	RecoResultClone GetRecoResult(string prefix, string mClassifierPrefix);



    }
}
