namespace IPSxDesigner
{
    /// <summary>
    /// List of all wizards
    /// </summary>
    public enum WizardFlow
    {
        /// <summary>
        /// Wizard Type
        /// </summary>
        choice,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addImage,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addImageToPage,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addImageToDocument,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addImageToBatch,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addCondition,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addHint,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addOperation,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addImageOperation,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addPageType,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addPageTypeCondition,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addBatchType,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addBatchTypeCondition,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addBatchNaming,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addBatchNamingOnCreate,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addBatchSeparation,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addBatchSeparationBasedOnZone,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDocumentType,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDocumentTypeCondition,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDocumentNaming,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDocumentNamingOnCreate,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDocumentSeparation,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDocumentSeparationBasedOnZone,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addInputType,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addInputTypeSettings,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addOutputType,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addOutputTypeNaming,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addOutputTypeDestination,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addOutputTypeCondition,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addSettingsCondition,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDataSourceType,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDataSourceList,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDataSourceOdbc,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDataSourceExcel,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDataSourceFolders,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addDataSourceDrareNo,
        /// <summary>
        /// Wizard Type
        /// </summary>
        editDataSourceDrareNo,
        /// <summary>
        /// Wizard Type
        /// </summary>
        autoLearning,
        /// <summary>
        /// Wizard Type
        /// </summary>
        createProject,
        /// <summary>
        /// Wizard Type
        /// </summary>
        zoneOperation,
        /// <summary>
        /// Wizard Type
        /// </summary>
        blobFiltering,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addCustomBatchNaming,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addCustomBatchSeparation,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addCustomBatchIdentification,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addCustomDocumentNaming,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addCustomDocumentSeparation,
        /// <summary>
        /// Wizard Type
        /// </summary>
        addCustomDocumentIdentification,
        /// <summary>
        /// Wizard Type
        /// </summary>
        selectOnce,
        none,
    }
}
