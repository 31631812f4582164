using System;
using System.Collections.Generic;
using Zendelor.AddIn.AddInManager;

using System.Runtime.InteropServices;

namespace Zendelor.AddIn
{
    /// <summary>
    /// Member names start with the et prefix.
    /// </summary>
    public enum EFieldEntryType
    {
        etUnknown,
        etField,
        etFieldArray
    }

    /// <summary>
    /// Entry point for data-script add-ins; it collects per-document and per-template constraints
    /// until Seal is called.
    /// </summary>
    [CLSCompliant(true)]
    public class DataScriptApplication : BaseApplication, IAddInApplication
    {
        #region Private fields
        /// <summary>
        /// Keyed by handler type name plus document name, for example "Document" followed by the
        /// name, so a document and a template with the same name do not collide.
        /// </summary>
        Dictionary<string, DocumentInfo> m_DocumentsAndTemplates;
        /// <summary>
        /// Null until first read, then kept; ResetConstraintInfo clears it so the merge runs again.
        /// </summary>
        Dictionary<string, DocumentInfo> m_Documents;
        /// <summary>
        /// Once set, the Add methods throw; only ResetConstraintInfo clears it.
        /// </summary>
        private bool m_Sealed;
        #endregion

        #region Constructor
        internal DataScriptApplication()
        {
            this.ResetConstraintInfo();
        }
        #endregion

        #region Public Properties
        public DCore.Controller App
        {
            get
            {
                return m_DCoreWrapper;
            }
        }

        /// <summary>
        /// Throws unless the base class currently allows access to the previous handler's state.
        /// </summary>
        public bool PreviousHandlerCalled
        {
            get
            {
                if (!m_PreviousHandlerStateAccessAllowed)
                {
                    throw new Exception("Access to previous handler state not allowed at this time");
                }
                return m_PreviousHandlerCalled;
            }
        }

        public object PreviousHandlerResult
        {
            get
            {
                if (!m_PreviousHandlerStateAccessAllowed)
                {
                    throw new Exception("Access to previous handler state not allowed at this time");
                }
                return m_PreviousHandlerResult;
            }
        }
#if DCONTEXTENGINE // needs 050_DContextEngine, not in the build

        public ObjectFactory ObjectFactory
        {
            get { return m_ObjectFactory; }
        }
#endif
        #endregion

        #region Events
        public virtual void OnAddInInitialized(Zendelor.AddIn.EAddInStartMode StartMode )
        { }
        #endregion

        #region Private Methods
        /// <summary>
        /// Drops every registration and the merged view and unseals, so a later connect starts
        /// empty.
        /// </summary>
        internal void ResetConstraintInfo()
        {
            m_DocumentsAndTemplates = new Dictionary<string, DocumentInfo>();
            m_Documents = null;
            m_Sealed = false;
        }
        #endregion

        #region Internal Methods
        /// <summary>
        /// Builds a constraint list for each configured document by merging its template's
        /// constraints with its own.
        /// </summary>
        internal Dictionary<string, DocumentInfo> Documents
        {
            get
            {
                // Needs the controller to list the configured documents.
                if (m_Controller == null)
                {
                    throw new Exception("Not connected (Please call Connect first)");
                }
                if (m_Documents == null)
                {
                    m_Documents = new Dictionary<string, DocumentInfo>();


                    foreach (Zendelor.DCID.Interop.IDocument currentDocument in this.m_Controller.Config.CID.Documents)
                    {
                        DocumentInfo countDocInfo = new DocumentInfo(EDataHandlerType.Document, currentDocument.Name);
                        DocumentInfo infoDoc = null;
                        EDataHandlerType dataHandlerType;

                        dataHandlerType = EDataHandlerType.Document;
                        if (m_DocumentsAndTemplates.ContainsKey(dataHandlerType.ToString() + currentDocument.Name))
                        {
                            infoDoc = m_DocumentsAndTemplates[dataHandlerType.ToString() + currentDocument.Name];
                        }

                        DocumentInfo infoTemplate = null;
                        dataHandlerType = EDataHandlerType.DocumentTemplate;
                        if (m_DocumentsAndTemplates.ContainsKey(dataHandlerType.ToString() + currentDocument.Template.Name))
                        {
                            infoTemplate = m_DocumentsAndTemplates[dataHandlerType.ToString() + currentDocument.Template.Name];
                        }
                        // first current template constraints
                        if (infoTemplate != null)
                        {
                            // Template constraints come first. They are left out when the template
                            // or the document excludes them, and when the document defines a
                            // constraint of the same name, which it then adds itself below.
                            foreach (ConstraintInfo Constraint in infoTemplate.Constraints)
                            {
                                if (!infoTemplate.NoExecutionList.ContainsKey(Constraint.Name))
                                {
                                    if (infoDoc != null)
                                    {
                                        if (!infoDoc.NoExecutionList.ContainsKey(Constraint.Name) && !infoDoc.Constraints.Exists(Constraint.Name))
                                        {
                                            countDocInfo.AddConstraintInfo(Constraint, true);
                                        }
                                    }
                                    else
                                    {
                                        countDocInfo.AddConstraintInfo(Constraint, true);
                                    }
                                }
                            }
                        }

                        // Document constraints are added after the template ones, leaving out
                        // those in the document's exclusion list.
                        if (infoDoc != null)
                        {
                            foreach (ConstraintInfo Constraint in infoDoc.Constraints)
                            {
                                if (!infoDoc.NoExecutionList.ContainsKey(Constraint.Name))
                                {
                                    countDocInfo.AddConstraintInfo(Constraint, true);
                                }
                            }
                        }
                        // Throws if two configured documents share a name, because Dictionary.Add
                        // rejects duplicate keys.
                        m_Documents.Add(currentDocument.Name, countDocInfo);
                    }
                }

                return m_Documents;
            }
        }

        internal override void Disconnect()
        {
            // Clears the constraints before the base disconnect so that no stale merge survives a
            // reconnect.
            this.ResetConstraintInfo();
            base.Disconnect();
        }
        #endregion

        #region public Methods
        /// <summary>
        /// Throws after Seal. A constraint name that repeats within the same key throws, while the
        /// same name under a template key and a document key is allowed.
        /// </summary>
        [CLSCompliant(false)]
        public ConstraintInfo AddConstraintEntry(EDataHandlerType HandlerType, string DocumentName, string ConstraintName, string MethodName, EConstraintType ConstraintType, int Priority)
        {
            if (m_Sealed)
            {
                throw new Exception("Method can't be called at this time");
            }
            DocumentInfo info;
            var constraintInfo = new ConstraintInfo(ConstraintName, MethodName, ConstraintType, Priority);
            // The first registration for a key creates its DocumentInfo.
            if (m_DocumentsAndTemplates.ContainsKey(HandlerType.ToString() + DocumentName))
            {
                if (m_DocumentsAndTemplates[HandlerType.ToString() + DocumentName].ExistsConstraint(ConstraintName))
                {
                    throw new Exception("Error: A second constraint definition for element " + DocumentName + " of type " + HandlerType.ToString() + " found: " + ConstraintName);
                }
                m_DocumentsAndTemplates[HandlerType.ToString() + DocumentName].AddConstraintInfo(constraintInfo, false);
            }
            else
            {
                info = new DocumentInfo(HandlerType, DocumentName);
                info.AddConstraintInfo(constraintInfo, false);
                m_DocumentsAndTemplates.Add(HandlerType.ToString() + DocumentName, info);
            }
            return constraintInfo;
        }

        /// <summary>
        /// Marks a constraint as excluded for this document or template; the entry can be made
        /// before any constraint is registered.
        /// </summary>
        [CLSCompliant(false)]
        public void AddConstraintNoExecutionEntry(EDataHandlerType HandlerType, string DocumentName, string ConstraintName )
        {
            DocumentInfo info;
            if (m_Sealed)
            {
                throw new Exception("Method can't be called at this time");
            }
            if (m_DocumentsAndTemplates.ContainsKey(HandlerType.ToString() + DocumentName))
            {
                m_DocumentsAndTemplates[HandlerType.ToString() + DocumentName].AddConstraintNoExecutionEntry( ConstraintName);
            }
            else
            {
                info = new DocumentInfo(HandlerType, DocumentName);
                info.AddConstraintNoExecutionEntry( ConstraintName);
                m_DocumentsAndTemplates.Add(HandlerType.ToString() + DocumentName, info);
            }
        }

        /// <summary>
        /// Throws after Seal or when the constraint already has a field of that name.
        /// </summary>
        [CLSCompliant(false)]
        public FieldInfo AddFieldToConstraint(ConstraintInfo cInfo, string Name, bool MustBeValid, bool InOnly)
        {
            if (m_Sealed)
            {
                throw new Exception("Method can't be called at this time");
            }
            if (cInfo.ExistsField(Name))
            {
                throw new Exception("Error: A second field definition for constraint " + cInfo.Name + " found: " + Name);
            }
            return cInfo.AddField(Name, MustBeValid, InOnly);

        }

        /// <summary>
        /// Seals every registered document and template along with this object, blocking further
        /// registration.
        /// </summary>
        public void Seal()
        {
            m_Sealed = true;
            foreach (DocumentInfo docInfo in m_DocumentsAndTemplates.Values)
            {
                docInfo.Seal();
            }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Returns zero when there is no COM object. Otherwise GetIUnknownForObject adds a
        /// reference that the caller must release.
        /// </summary>
        internal IntPtr AppIntPtr
        {
            get
            {
                System.IntPtr AppIntPtr = System.IntPtr.Zero;
                if (this.m_DCoreWrapper.m_InternalCOMObject != null)
                {
                    AppIntPtr = Marshal.GetIUnknownForObject(this.m_DCoreWrapper.m_InternalCOMObject);
                }
                return AppIntPtr;
            }
        }
        #endregion
    
    }

}
