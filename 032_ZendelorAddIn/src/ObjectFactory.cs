using System;

namespace Zendelor.AddIn
{
	/// <summary>
	/// This class is used by the AddIns to create an instance of different components of ZENDELOR 
	/// DVCoreEngine. 
	/// </summary>
	public partial class ObjectFactory
	{
        internal DCore.Controller App;

        private static Zendelor.AddIn.XClassify.Classifier m_XClassifyClassifier;

        /// <summary>
        /// Hidden from IntelliSense and designers. It leaves App null, so the members that read App
        /// throw NullReferenceException on an instance made this way.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		[System.ComponentModel.Browsable(false)]
		public ObjectFactory()
		{
			
		}

        /// <summary>
        /// App is used by the context, classifier and fingerprint members; the plain Create*
        /// methods do not need it.
        /// </summary>
        public ObjectFactory(DCore.Controller App)
        {
            this.App = App;
        }

#if DCONTEXTENGINE // needs 050_DContextEngine, not in the build
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		[System.ComponentModel.Browsable(false)]
        [Obsolete("Replaced by GetContextEngine")]
		public DContext.Context CreateNewDContext()
		{
			DContext.Context returnValue = null;

            // The context engine is read from the controller's extended property "AE::Context".
            // When the property is null, null is returned instead of a wrapper.
            object ctxEngineObj = App.m_InternalCOMObject.get_ExtendedProperty("AE::Context");

            if (ctxEngineObj != null)
            {
                returnValue = new DContext.Context((global::DContextEngine.Context)ctxEngineObj);
            }
           

			return returnValue;
		}
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        [Obsolete("Replaced by GetContextEngine")]
        public DContext.Context CreateNewDContext(DCore.Controller App)
        {
            DContext.Context returnValue = null;

            object ctxEngineObj = App.m_InternalCOMObject.get_ExtendedProperty("AE::Context");
            
            if (ctxEngineObj != null)
            {
                returnValue = new DContext.Context((global::DContextEngine.Context)ctxEngineObj);
            }

            return returnValue;
        }
        /// <summary>
        /// returns an instance of DContextEngine.Context.
        /// </summary>
        /// <returns>An instance of DContextEngine.Context</returns>
        public DContext.Context GetContextEngine()
        {
            DContext.Context returnValue = null;

            // Throws NullReferenceException when App is null, as with the parameterless
            // constructor.
            object ctxEngineObj = App.m_InternalCOMObject.get_ExtendedProperty("AE::Context");

            if (ctxEngineObj != null)
            {
                returnValue = new DContext.Context((global::DContextEngine.Context)ctxEngineObj);
            }


            return returnValue;
        }
#endif


        /// <summary>
        /// returns a new instance of FilterList. In ZENDELOR VSTA it  is replaced by CreateFilterList.
        /// </summary>
        [System.Obsolete("Replaced by CreateFilterList")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
		public DCore.FilterList CreateNewFilterList()
		{
			return new DCore.FilterList();
		}

        /// <summary>
        /// returns a new instance of FilterList.
        /// </summary>
        public DCore.FilterList CreateFilterList()
        {
            return new DCore.FilterList();
        }

        /// <summary>
        /// returns a new instance of SortList. In ZENDELOR VSTA it is replaced by CreateSortList.
        /// </summary>
        [Obsolete("Replaced by CreateSortList")]
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public DCore.SortList CreateNewSortList()
        {
            return new DCore.SortList();
        }

        /// <summary>
        /// returns a new instance of SortList.
        /// </summary>
        public DCore.SortList CreateSortList()
        {
            return new DCore.SortList();
        }

        /// <summary>
        /// returns a new instance of RevalidateRegionList. In ZENDELOR VSTA it is replaced by CreateRevalidateRegionList.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by CreateRevalidateRegionList")]
        public DCore.RevalidateRegionList CreateNewRevalidateRegionList()
        {
            return new DCore.RevalidateRegionList();
        }

        /// <summary>
        /// returns a new instance of RevalidateRegionList.
        /// </summary>
        public DCore.RevalidateRegionList CreateRevalidateRegionList()
        {
            return new DCore.RevalidateRegionList();
        }

        /// <summary>
        /// returns a new instance of RowElements. In ZENDELOR VSTA it is replaced by CreateRowElements.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by CreateRowElements")]
        public DCore.RowElements CreateNewRowElements()
        {
            return new DCore.RowElements();
        }

        /// <summary>
        /// returns a new instance of RowElements.
        /// </summary>
        public DCore.RowElements CreateRowElements()
        {
            return new DCore.RowElements();
        }

        /// <summary>
        /// returns a new instance of FormatDecimalOptions. In ZENDELOR VSTA it is replaced by CreateFormatDecimalOptions.
        /// </summary>
        [System.Obsolete("Replaced by CreateFormatDecimalOptions")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public DCore.FormatDecimalOptions CreateNewFormatDecimalOptions()
        {
            return new DCore.FormatDecimalOptions();
        }

        /// <summary>
        /// returns a new instance of FormatDecimalOptions.
        /// </summary>
        public DCore.FormatDecimalOptions CreateFormatDecimalOptions()
        {
            return new DCore.FormatDecimalOptions();
        }

        /// <summary>
        /// returns a new instance of DGraph. In ZENDELOR VSTA it is replaced by CreateDGraph
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by CreateDGraph")]
        public LibDGraph2.DGraph CreateNewDGraph()
        {
            // Each call creates a new DGraph COM object; no instance is shared.
            return new LibDGraph2.DGraph(new global::Zendelor.LibDGraph2.Interop.DGraphClass());
        }

        /// <summary>
        /// returns a new instance of DGraph
        /// </summary>
        public LibDGraph2.DGraph CreateDGraph()
        {
            return new LibDGraph2.DGraph(new global::Zendelor.LibDGraph2.Interop.DGraphClass());
        }

#if !DVSTAPROXYLIB // the add-in side (019) has proxies of the classifier and the dialogue configuration, made by the host
        /// <summary>
        /// returns an instance of XClassify Engine.
        /// </summary>
        /// <returns>An Instance of XClassify.Calssifier. The Engine is created only on the first time this method is called. At the second and following times, the existing instance of the XClassify.Classifier is returned back</returns>
        public XClassify.Classifier GetXClassifiyEngine()
        {
            if (m_XClassifyClassifier != null)
                return m_XClassifyClassifier;

            Zendelor.AddIn.XClassify.Classifier classifier = new XClassify.Classifier(new global::Zendelor.XClassify.VSTA.Classifier());
            // Initialize receives an IUnknown pointer obtained through
            // Marshal.GetIUnknownForObject, which adds a reference to the controller.
            classifier.Initialize(System.Runtime.InteropServices.Marshal.GetIUnknownForObject(this.App.m_InternalCOMObject));
            
            // The instance is cached only after Initialize returns. If Initialize throws, nothing
            // is cached and the next call tries again.
            m_XClassifyClassifier = classifier;            

            return classifier;
        }
#endif


        /// <summary>
        /// returns a new instance of the Component CID. In ZENDELOR VSTA it is replaced by CreateCID.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        [System.Obsolete("Replaced by CreateCID")]
        public DCID.CID CreateNewCID()
        {
            // Each call creates a new COM object; the obsolete and current methods build identical
            // objects.
            return new DCID.CID(new global::Zendelor.DCID.Interop.CIDClass());
        }

        /// <summary>
        /// returns a new instance of the Component CID
        /// </summary>
        public DCID.CID CreateCID()
        {
            return new DCID.CID(new global::Zendelor.DCID.Interop.CIDClass());
        }

        /// <summary>
        /// returns a new instance of the Component RID. In ZENDELOR VSTA it is replaced by CreateRID.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by CreateRID")]
        public DRID.RID CreateNewRID()
        {
            return new DRID.RID(new global::Zendelor.DRID.Interop.RIDClass());
        }

        /// <summary>
        /// returns a new instance of the Component RID
        /// </summary>
        public DRID.RID CreateRID()
        {
            return new DRID.RID(new global::Zendelor.DRID.Interop.RIDClass());
        }

        /// <summary>
        /// returns a new instance of the Component Interpreter. In ZENDELOR VSTA it is replaced by CreateInterpreter.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        [System.Obsolete("Replaced by CreateInterpreter")]
        public DCAT.Interpreter CreateNewInterpreter()
        {
            return new DCAT.Interpreter(new global::Zendelor.DCat.Interop.InterpClass());
        }

        /// <summary>
        /// returns a new instance of the Component Interpreter
        /// </summary>
        public DCAT.Interpreter CreateInterpreter()
        {
            return new DCAT.Interpreter(new global::Zendelor.DCat.Interop.InterpClass());
        }

        /// <summary>
        /// returns a new instance of the Component RegExp. In ZENDELOR VSTA it is replaced by CreateRegExp.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        [System.Obsolete("Replaced by CreateRegExp")]
        public DCAT.RegExp CreateNewRegExp()
        {
            return new DCAT.RegExp(new global::Zendelor.DCat.Interop.RexpClass());
        }

        /// <summary>
        /// returns a new instance of the Component RegExp
        /// </summary>
        public DCAT.RegExp CreateRegExp()
        {
            return new DCAT.RegExp(new global::Zendelor.DCat.Interop.RexpClass());
        }

        /// <summary>
        /// returns a new instance of the Component Database. In ZENDELOR VSTA it is replaced by CreateDatabase.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by CreateDatabase")]
        public DCAT.Database CreateNewDatabase()
        {
            return new Zendelor.AddIn.DCAT.Database(new global::Zendelor.DCat.Interop.DatabaseClass());
        }

        /// <summary>
        /// returns a new instance of the Component Database
        /// </summary>
        public DCAT.Database CreateDatabase()
        {
            return new DCAT.Database(new global::Zendelor.DCat.Interop.DatabaseClass());
        }

        /// <summary>
        /// returns a new instance of FieldDictionary. In DVCoreEngine VSTA it is replaced by CreateFieldDictionary.
        /// </summary>
        [System.Obsolete("Replaced by CreateFieldDictionary")]
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public FieldDictionary CreateNewFieldDictionary()
        {
            return new FieldDictionary();
        }

        /// <summary>
        /// returns a new instance of FieldDictionary.
        /// </summary>
        public FieldDictionary CreateFieldDictionary()
        {
            return new FieldDictionary();
        }

#if DCONTEXTENGINE // needs 050_DContextEngine, not in the build
        /// <summary>
        /// returns a new instance of the DContext Table finder
        /// </summary>
        public DContext.TableFinder CreateTableFinder(string TableName,
                                                        DCore.SuperDoc SuperDoc, 
                                                        DRID.RID Result           )
        {
            var ctx = GetContextEngine();
            return new DContext.TableFinder(TableName, SuperDoc, Result);
        }

        /// <summary>
        /// returns a new instance of DContext.SolutionSupport.Invoices.VATIdFinder
        /// </summary>
        public DContext.SolutionSupport.Invoices.VATIdFinder CreateVATIdFinder()
        {
            return new DContext.SolutionSupport.Invoices.VATIdFinder(new global::DContextEngine.SolutionSupport.Invoices.VATIdFinder());
        }

        /// <summary>
        /// returns a new instance of DContext.SolutionSupport.Invoices.Footer
        /// </summary>
        public DContext.SolutionSupport.Invoices.Footer CreateFooter()
        {
            return new DContext.SolutionSupport.Invoices.Footer();
        }

        /// <summary>
        /// returns a new instance of DContext.SolutionSupport.Invoices.IBANFinder (035's IBAN search and check)
        /// </summary>
        public DContext.SolutionSupport.Invoices.IBANFinder CreateIBANFinder()
        {
            return new DContext.SolutionSupport.Invoices.IBANFinder();
        }

        /// <summary>
        /// returns a new instance of FieldFinder
        /// </summary>
        public DContext.FieldFinder CreateFieldFinder(DCore.SuperDoc SuperDoc)
        {
            return new DContext.FieldFinder(SuperDoc);
        }
#endif

        /// <summary>
        /// returns a new instance of the Component FingerprintMatch. In ZENDELOR VSTA it has been replaced by CreateFingerprintEngine.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by CreateFingerprintEngine")]
        public DFingerprint.FingerprintMatch CreateNewFingerprintMatch()
        {
            // Delegates to the current method, so the obsolete path also gets an initialized
            // engine.
            return this.CreateFingerprintEngine();
        }

        /// <summary>
        /// returns a new instance of the Component FingerprintMatch
        /// </summary>
        public DFingerprint.FingerprintMatch CreateFingerprintEngine()
        {
            // The match engine must be initialized with App before use. That makes this method
            // need a factory constructed with a controller.
            DFingerprint.FingerprintMatch returnValue = new DFingerprint.FingerprintMatch(new global::Zendelor.DFingerprint.Interop.FingerprintMatchClass());
            returnValue.Initialize(this.App);
            return returnValue;
        }

        /// <summary>
        /// returns a new instance of the Component Fingerprint. In ZENDELOR VSTA is replaced by CreateFingerprint in class FingerprintMatch. To create a new Fingerprint use ObjectFactory().CreateFingerprint().CreateFingerprint().
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by CreateFingerprint in class FingerprintMatch.  To create a new Fingerprint use ObjectFactory().CreateFingerprint().CreateFingerprint()")]
        public DFingerprint.Fingerprint CreateNewFingerprint()
        {
            // Unlike CreateFingerprintEngine, this wraps a new COM object without calling
            // Initialize.
            return new DFingerprint.Fingerprint(new global::Zendelor.DFingerprint.Interop.FingerprintClass());
        }

        /// <summary>
        /// returns a new instance of the Component Fingerprints. In ZENDELOR VSTA it has been replaced by CreateFingerprintCollection in class FingerprintMatch. To create a new FingerprintCollection use ObjectFactory().CreateFingerprintEngine().CreateFingerprintCollection()
        /// </summary>
        [System.Obsolete("Replaced by CreateFingerprintCollection in class FingerprintMatch.  To create a new FingerprintCollection use ObjectFactory().CreateFingerprintEngine().CreateFingerprintCollection()")]
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public DFingerprint.Fingerprints CreateNewFingerprints()
        {
            // The collection is created directly, without going through a FingerprintMatch.
            return new DFingerprint.Fingerprints(new global::Zendelor.DFingerprint.Interop.FingerprintsClass());
        }


#if !DVSTAPROXYLIB // the add-in side (019) has proxies of the classifier and the dialogue configuration, made by the host
        /// <summary>
        /// Returns an instance of Verify.DBDialogConfig. In ZENDELOR VSTA it is replaced by VerifyApplication.CreateVerifyDBDialogConfig (e.g. Me.CreateVerifyDBDialogConfig() in VB.Net Verify AddIn).
        /// </summary>
        /// <returns>A new instance of Verify.DBDialogConfig.</returns>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by VerifyApplication.CreateVerifyDBDialogConfig (e.g. Me.CreateVerifyDBDialogConfig() in VB.Net Verify AddIn)")]
        public Verify.DBDialogConfig CreateNewDBDialogConfig()
        {
            // Builds the same object as VerifyApplication.CreateVerifyDBDialogConfig, but is
            // callable from any stage.
            return new Zendelor.AddIn.Verify.DBDialogConfig();
        }
#endif

        /// <summary>
        /// returns an instance of Import.BatchList. In ZENDELOR VSTA it is replaced by ImportApplication.CreateImportBatchList (e.g. Me.CreateImportBatchList() in VB.Net Import AddIn).
        /// </summary>
        /// <returns>A new instance of Import.BatchList</returns>
        [Obsolete("Replaced by ImportApplication.CreateImportBatchList (e.g. Me.CreateImportBatchList() in VB.Net Import AddIn)")]
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public Import.BatchList CreateNewBatchList()
        {
            // Builds the same object as ImportApplication.CreateImportBatchList, but is reachable
            // outside the Import stage.
            return new Import.BatchList();
        }

        /// <summary>
        /// returns an instance of Import.BatchListItem. In ZENDELOR VSTA it is replaced by ImportApplication.CreateImportBatchListItem (e.g. Me.CreateImportBatchListItem() in VB.Net Import AddIn).
        /// </summary>
        /// <returns>A new instance of Import.BatchListItem</returns>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        [System.Obsolete("Replaced by ImportApplication.CreateImportBatchListItem (e.g. Me.CreateImportBatchListItem() in VB.Net Import AddIn)")]
        public Import.BatchListItem CreateNewBatchListItem()
        {
            return new Import.BatchListItem();
        }

        /// <summary>
        /// returns an instance of Import.ImportFilterList. In ZENDELOR VSTA it is replaced by ImportApplication.CreateImportFilterList (e.g. Me.CreateImportFilterList() in VB.Net Import AddIn).
        /// </summary>
        /// <returns>A new instance of Import.ImportFilterList</returns>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by ImportApplication.CreateImportFilterList (e.g. Me.CreateImportFilterList() in VB.Net Import AddIn)")]
        [System.ComponentModel.Browsable(false)]
        public Import.ImportFilterList CreateNewImportFilterList()
        {
            return new Import.ImportFilterList();
        }
        /// <summary>
        ///  returns an instance of Export.ExportFilterList. In ZENDELOR VSTA it is replaced by ExportApplication.CreateExportFilterList (e.g. Me.CreateExportFilterList() in VB.Net Export AddIn).
        /// </summary>
        /// <returns>A new instance of Export.ExportFilterList</returns>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by ExportApplication.CreateExportFilterList (e.g. Me.CreateExportFilterList() in VB.Net Export AddIn)")]
        public Export.ExportFilterList CreateNewExportFilterList()
        {
            return new Export.ExportFilterList();
        }

        /// <summary>
        /// returns an instance of Export.ExportFilterSignalList. In ZENDELOR VSTA it is replaced by ExportApplication.CreateExportFilterSignalList (e.g. Me.CreateExportFilterSignalList() in VB.Net Export AddIn).
        /// </summary>
        /// <returns>A new instance of Export.ExportFilterSignalList</returns>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Obsolete("Replaced by ExportApplication.CreateExportFilterSignalList (e.g. Me.CreateExportFilterSignalList() in VB.Net Export AddIn)")]
        [System.ComponentModel.Browsable(false)]
        public Export.ExportFilterSignalList CreateNewExportFilterSignalList()
        {
            return new Export.ExportFilterSignalList();
        }
	}
}
