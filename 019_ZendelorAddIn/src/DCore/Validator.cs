/*
 * Wraps the core's validator so add-in code can set and evaluate results, evaluate and revalidate
 * regions, promote document state, and report table row changes. The three table notifications
 * first check a feature name through the owning Controller's Config. When there is no controller,
 * or Config throws NotSupportedException, the check yields false and the notification throws
 * NotSupportedException instead of calling the core.
 */
using Zendelor.DCore.Interop;
using RID = Zendelor.AddIn.DRID.RID;

namespace Zendelor.AddIn.DCore
{
    #region System usings

    #endregion

    #region User usings

    #endregion

    /// <summary>
    /// Proxy class to fullfill CLR Compliant guidelines
    /// /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [global::System.CLSCompliant(true)]  
        public class Validator
    {

        #region Constructors

        /// <summary>
        /// Initialization constructor
        /// </summary>
        /// <param name="controller"></param>
        [global::System.CLSCompliant(false)]
        public Validator(Controller controller)
        {
            // The COM validator is taken from the controller's COM object, so a null controller
            // throws NullReferenceException here. Keeping the controller is what lets the table
            // notifications check features.
            m_Controller = controller;
            m_InternalCOMObject = controller.m_InternalCOMObject.Validator;
        }

        /// <summary>
        /// A validator built this way has no controller, so the private feature check reports the
        /// feature as not supported.
        /// </summary>
        [global::System.CLSCompliant(false)]
        public Validator(Zendelor.DCore.Interop.ValidatorClass value)
        {
            m_InternalCOMObject = value;
        }

        internal Zendelor.DCore.Interop.Validator m_InternalCOMObject;
        /// <summary>
        /// Set only by the Controller constructor and null for a validator built from a
        /// ValidatorClass.
        /// </summary>
        private Controller m_Controller;

        #endregion

        #region Public Methods

            public bool FieldsChanged
        {
            get
            {
				return m_InternalCOMObject.FieldsChanged;
            }
        }

            public void SetResult(global::Zendelor.AddIn.DRID.RID Result)
            {
                // As in the other methods here that take add-in objects, a null argument is passed
                // to the core as null and any other is unwrapped to its COM object.
                m_InternalCOMObject.SetResult(Result == null ? null : Result.m_InternalDerivedCOMObject);
            }

            public global::Zendelor.AddIn.DRID.EState EvaluateResult([System.Runtime.InteropServices.Optional] bool CompleteEvaluation)
            {
                // The core's result goes through Convert.ToInt32 before the cast to EState, so the
                // mapping rests on matching numeric values; EvaluateDocTree does the same for
                // EDocState.
                return (global::Zendelor.AddIn.DRID.EState)System.Convert.ToInt32(m_InternalCOMObject.EvaluateResult(CompleteEvaluation));
            }

            public bool EvaluateRegion(global::Zendelor.AddIn.DRID.Region Region, [System.Runtime.InteropServices.Optional] bool CompleteEvaluation)
            {
                return m_InternalCOMObject.EvaluateRegion(Region == null ? null : Region.m_InternalCOMObject, CompleteEvaluation);
            }

            public bool RevalidateRegion(global::Zendelor.AddIn.DRID.Region Region)
            {
                return m_InternalCOMObject.RevalidateRegion(Region == null ? null : Region.m_InternalCOMObject);
            }

            public void PromoteDocState(global::Zendelor.AddIn.DCore.SuperDoc SuperDoc, EDocState MaxState, EErrorState ErrorState, string ErrorDescription)
            {
                // MaxState and ErrorState are cast by number to the interop enums before the call.
                m_InternalCOMObject.PromoteDocState(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject, (Zendelor.DCore.Interop.EDocState)MaxState, (Zendelor.DCore.Interop.EErrorState)ErrorState, ErrorDescription);
            }

            public EDocState EvaluateDocTree(global::Zendelor.AddIn.DCore.SuperDoc SuperDoc)
            {
                return (EDocState)System.Convert.ToInt32(m_InternalCOMObject.EvaluateDocTree(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject));
            }

            public bool EvaluateAscendingTree(global::Zendelor.AddIn.DCore.SuperDoc SuperDoc)
            {
                return m_InternalCOMObject.EvaluateAscendingTree(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject);
            }

            public bool RevalidateRegions(RevalidateRegionList Regions)
            {
                return m_InternalCOMObject.RevalidateRegions(RevalidateRegionList.GetDCoreRepresentation(Regions));
            }

            #region Notify Table Structure Changed
            public bool NotifyTableContentDeleted(global::Zendelor.AddIn.DRID.Table Table)
            {
                // Each table notification checks the same "validator:notifytablestructurechanged"
                // name. That name is not in Config's own list, so the core answers it, and a false
                // answer throws here before any COM call is made.
                if (IsFeatureSupported("validator:notifytablestructurechanged") == false)
                {
                    throw new System.NotSupportedException(@"""NotifyTableContentDeleted"" is not supported by the current DCore runtime. Please update at least to version 4.1. with update 48.");
                }

                return m_InternalCOMObject.NotifyTableContentDeleted(Table == null ? null : Table.m_InternalDerivedCOMObject);
            }

            public bool NotifyTableRowAdded(global::Zendelor.AddIn.DRID.Table Table)
            {
                if (IsFeatureSupported("validator:notifytablestructurechanged") == false)
                {
                    throw new System.NotSupportedException(@"""NotifyTableRowAdded"" is not supported by the current DCore runtime. Please update at least to version 4.1. with update 48.");
                }

                return m_InternalCOMObject.NotifyTableRowAdded(Table == null ? null : Table.m_InternalDerivedCOMObject);
            }

            public bool NotifyTableRowDeleted(global::Zendelor.AddIn.DRID.Table Table)
            {
                if (IsFeatureSupported("validator:notifytablestructurechanged") == false)
                {
                    throw new System.NotSupportedException(@"""NotifyTableRowDeleted"" is not supported by the current DCore runtime. Please update at least to version 4.1. with update 48.");
                }

                return m_InternalCOMObject.NotifyTableRowDeleted(Table == null ? null : Table.m_InternalDerivedCOMObject);
            }

            private bool IsFeatureSupported(string FeatureName)
            {
                try
                {
                    if (m_Controller == null)
                    {
                        return false;
                    }
                    // Config throws NotSupportedException when the core lacks eSupportsCore340.
                    // The catch below turns that into false, while any other exception still
                    // propagates to the caller.
                    return m_Controller.Config.IsFeatureSupported(FeatureName);
                }
                catch (System.NotSupportedException)
                {
                }
                return false;
            }
            #endregion Notify Table Structure Changed

            #endregion
        }
}
