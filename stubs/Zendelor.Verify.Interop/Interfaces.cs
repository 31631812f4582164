// Stand-in for the verifier's interop (Zendelor.Verify.Interop): the interfaces the verifier's host implements and scripts call.
using System.Collections;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;
using IRegion = Zendelor.DRID.Interop.IRegion;

namespace Zendelor.Verify.Interop
{
    public interface IVerifyCore
    {
        void AddMenu(string MenuName, int Index, bool Override);
        int AddMenuEntry(string EntryName, string FunctionName, int MenuIndex, int SubMenuIndex, EKeyShift KeyShift, EKeyCode KeyCode, bool Override);
        int AddSubMenuEntry(string EntryName, string FunctionName, int MenuIndex, int ParentPos, int SubMenuIndex, EKeyShift KeyShift, EKeyCode KeyCode, bool Override);
        bool CancelJob();
        bool Canceled { get; set; }
        string Caption { get; set; }
        bool ClassifyDocument(string DocumentName);
        bool IsFeatureSupported(string FeatureName);
        bool CommitJob(int jobresult);
        Document CurrentDocument { get; set; }
        Page CurrentPage { get; }
        IRegion CurrentRegion { get; }
        string CurrentVerifyGroupName { get; }
        int DocumentCount { get; set; }
        IEditView EditView { get; }
        IImageView ImageView { get; }
        bool IsJobCanceled { get; }
        bool IsJobCommitted { get; }
        bool IsVerifyAdmin { get; }
        int JobCount { set; }
        object JobFilter { set; }
        object JobSort { set; }
        int LanguageID { get; }
        int LastJobResult { get; }
        bool LoadJob(int JobId);
        INavigator Navigator { get; }
        bool PrintCurrentDocument();
        bool PrintCurrentPage();
        bool PrintDocument(int eImageTag, int eShettSide);
        void Rebuild();
        void RemoveMenu(int MenuIndex);
        void RemoveMenuEntry(int MenuIndex, int nID);
        void SendCommand(int ID, bool Asynchron);
        void SendStringMessage(string Msg, int Panel, EMessageType MsgType);
        void SetMaskImageAttribute(int CColor, int Opacity);
        void SetMenuEntryCheckState(int nID, bool CheckState);
        void SetMenuEntryState(int nID, bool State);
        string ShowClassifyDialog(object List, string Default);
        string ShowInputBox(string title, string Text, string DefaultString);
        string ShowJobList(DGraph JobList);
        string ShowMessageBox(string title, string Text, object buttons, EMessageBoxOptions Type);
        bool IsCurrentRegionNotAvailable { get; set; }
        bool SnippetMode { get; set; }
        ITreeView TreeView { get; }
        void UpdateAll();
        EVerifyMode VerifyMode { get; set; }
        IVerifyUtilities VerifyUtilities { get; }
        string Version { get; }
        bool IsWebVerify { get; }
        void SetImageTypeVisible(string ImageTag, bool val);
        bool IsImageTypeVisible(string ImageTag);
        string SuperDocFilterProperty { get; set; }
    }

    public interface IEditView : IEnumerable
    {
        IControl ActiveControl { get; }
        void Clear();
        int Count { get; }
        IControl CreateControl(IRegion Region, SuperDoc Document, string DisplayName, int cx, int cy, bool Placement);
        void RemoveControl(string Name);
        void SetFocus(IRegion Region);
        void Update();
        bool get_ItemExists(string Name);
        object this[object Index] { get; }
    }

    public interface IImageView
    {
        void AddAnnotation(int x1, int y1, int x2, int y2, int RColor, string Caption, int CColor, bool Fill);
        void ClearAnnotations();
        int ImageHeight { get; }
        int ImageWidth { get; }
        EScaleMode ScaleMode { get; set; }
        void SetVisibleRect(int x1, int y1, int x2, int y2);
        void ShowAnnotations();
        void Update();
        IRect VisibleRect { get; }
    }

    public interface IRect
    {
        int x1 { get; set; }
        int y1 { get; set; }
        int x2 { get; set; }
        int y2 { get; set; }
    }

    public interface INavigator
    {
        bool GoToNextErrorField();
        bool NextDocument();
        bool NextField();
        bool NextGroup();
        bool PreviousDocument();
        bool PreviousField();
        bool PreviousGroup();
        bool SetActiveDocument(Document Document);
        bool SetActiveField(IRegion Region);
    }

    public interface IControl
    {
        IControl ActiveCell { get; }
        string Caption { get; set; }
        void ClearInternalLineInfo();
        bool CustomDBEnabled { get; set; }
        void DeleteLine(int Index);
        bool FieldInConstraint { get; }
        int FontHeight { get; set; }
        int Height { get; set; }
        void InsertLine(int IndexBefore);
        int ListHeight { set; }
        bool MultiLine { get; set; }
        string Name { get; }
        bool ReadOnly { get; set; }
        IRegion Region { get; }
        bool FieldInDB { get; }
        bool ScriptCompletionsEnabled { get; set; }
        bool ShowFieldAlternatives { get; set; }
        int SelEndPos { get; }
        int SelStartPos { get; }
        void SetSelection(int StartPos, int EndPos);
        void ShowList();
        string Text { get; set; }
        int TextLimit { get; set; }
    }

    public interface ITextItems
    {
        void AddWord(string Text, int x1, int y1, int x2, int y2, int PageIndex);
        EAlternativesListSource AlternativesListSource { get; }
        void ClearWords();
        bool IsListIncomplete { get; }
        void RemoveWord(int Index);
        object Tag { get; set; }
        object Words { get; }
        void LoadFromBuffer(ref byte[] pVal);
        byte[] SaveToBuffer();
    }

    public interface ITreeView
    {
        SuperDoc SelectedSuperDoc { get; set; }
        void Update();
        void UpdateDocumentState(SuperDoc Document);
    }

    public interface IVerifyUtilities
    {
        string FormatText(string DocumentName, string FieldName, string Text);
        string FormatTextForRegion(IRegion Region, string Text);
        int MessageBox(string Text, int Type);
    }

    public interface IWord
    {
        string DisplayText { get; set; }
        int ListIndex { get; set; }
        int OriginalListIndex { get; set; }
        int PageIndex { get; set; }
        string Text { get; set; }
        Zendelor.DRID.Interop.IRect BoundingBox { get; set; }
    }

    public enum EKeyShift { vfKeyShiftNone = 0, vfLButton = 1, vfRButton = 2, vfShift = 4, EKS_SHIFT = 4, vfControl = 8, EKS_CONTROL = 8, vfAlt = 16, EKS_ALT = 16 }
    public enum EKeyCode { vfKeyNone=0, vfKeyBACK=8, vfKeyTAB=9, vfKeyCLEAR=12, vfKeyRETURN=13, vfKeySPACE=32, vfKeyPRIOR=33, vfKeyNEXT=34, vfKeyEND=35, vfKeyHOME=36, vfKeyLEFT=37, vfKeyUP=38, vfKeyRIGHT=39, vfKeyDOWN=40, vfKeyINSERT=45, vfKeyDELETE=46, vfKeyNUMPAD0=96, vfKeyNUMPAD1=97, vfKeyNUMPAD2=98, vfKeyNUMPAD3=99, vfKeyNUMPAD4=100, vfKeyNUMPAD5=101, vfKeyNUMPAD6=102, vfKeyNUMPAD7=103, vfKeyNUMPAD8=104, vfKeyNUMPAD9=105, vfKeyF1=112, vfKeyF2=113, vfKeyF3=114, vfKeyF4=115, vfKeyF5=116, vfKeyF6=117, vfKeyF7=118, vfKeyF8=119, vfKeyF9=120, vfKeyF10=121, vfKeyF11=122, vfKeyF12=123, vfKeyF13=124, vfKeyF14=125, vfKeyF15=126, vfKeyF16=127, vfKeyF17=128, vfKeyF18=129, vfKeyF19=130, vfKeyF20=131, vfKeyF21=132, vfKeyF22=133, vfKeyF23=134, vfKeyF24=135, vfKey0=48, vfKey1=49, vfKey2=50, vfKey3=51, vfKey4=52, vfKey5=53, vfKey6=54, vfKey7=55, vfKey8=56, vfKey9=57, vfKeyA=65, vfKeyB=66, vfKeyC=67, vfKeyD=68, vfKeyE=69, vfKeyF=70, vfKeyG=71, vfKeyH=72, vfKeyI=73, vfKeyJ=74, vfKeyK=75, vfKeyL=76, vfKeyM=77, vfKeyN=78, vfKeyO=79, vfKeyP=80, vfKeyQ=81, vfKeyR=82, vfKeyS=83, vfKeyT=84, vfKeyU=85, vfKeyV=86, vfKeyW=87, vfKeyX=88, vfKeyY=89, vfKeyZ=90,  EKC_None = 0 }
    public enum EMessageType { vfUnknownMessage, vfErrorMessage, vfWarningMessage, vfInfoMessage, vfEventMessage }
    public enum EMessageBoxOptions { None = 0, embOK = 0, Information = 1, Warning = 2, Error = 3, Question = 4, mbXDefaultResult = 5 }
    public enum EScaleMode { vfNONE, vfFULL, vfHORFIT, vfVERFIT, vfGROUP, vfFIELD, vfCUTOUT, vfTOPLEFT, vfTOPRIGHT, vfBOTTOMLEFT, vfBOTTOMRIGHT }
    public enum EVerifyMode { vfDefault = 0, EVM_NORMAL = 0, vfUnitEditingMode, vfCustomFullImage, vfCustomClipImage }
    public enum EAlternativesListSource { vlsAlterenatives, vlsScriptCompletions, vlsDBMatch, vlsFreeTextCompletions }
    public enum EReturnValue { vfCancel = 0, RETVAL_CANCEL = 0, vfSilent = 1, vfNormal = 2, Verify_No = 3, Verify_Yes = 4, evrvLeaveDocument = 5, evrvResultFinal = 6 }
    public enum ENavigationMode { vfUndefined, vfNextField, vfPrevField, vfNextGroup, vfPrevGroup, vfNextDoc, vfPrevDoc, vfNextRow, vfPrevRow }
    public enum EPeekTextReturnValue { ptRvDefault = 0, vulDefaultPeekOperation = 0, ptRvOverwrite = 1, vulPeekOverwriteField = 1, ptRvAdd = 2, vulPeekMergeWithField = 2, ptRvCancel = 3, vulPeekRectAlreadyHandled = 3 }
}
