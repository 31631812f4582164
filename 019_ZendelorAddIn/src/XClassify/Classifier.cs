/*
 * Proxy that forwards document and sheet classification requests to a remote classifier object
 * through the Visual Studio Tools for Applications remoting types. The constructor turns the
 * incoming add-in contract into a RemoteObject and records the matching type in its hierarchy. On
 * its first call, each public method looks up the remote method of the same name and parameter
 * list on that type and caches the MethodInfo in its own field. Each call then invokes it with the
 * arguments packed in an object array. COM objects held by DCore wrappers cross as IUnknown
 * pointers, and the Ex methods decode the returned strings into MatchItem objects.
 */
using System.Collections.ObjectModel;
using System.Collections.Generic;

namespace Zendelor.AddIn.XClassify
{
    using System;
    using Microsoft.VisualStudio.Tools.Applications;
    
    public class Classifier : IProxy
    {
        /// <summary>
        /// Backing field for RemoteObject. It is set during construction and used by the Contract
        /// property.
        /// </summary>
        private Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
        /// <summary>
        /// The type in the remote object's hierarchy whose full name matches this class. Every
        /// reflection lookup below is made against it.
        /// </summary>
        private System.Type remoteType;
        /// <summary>
        /// One cached MethodInfo per remote method, down to the GetClassList field. Each starts
        /// null, is filled on the first call of its wrapper method and is reused after that.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheInitialize0;
        private System.Reflection.MemberInfo __vstaCacheDispose1;
        private System.Reflection.MemberInfo __vstaCacheClassifyDocumentByFingerprints2;
        private System.Reflection.MemberInfo __vstaCacheClassifySheetByFingerprints3;
        private System.Reflection.MemberInfo __vstaCacheClassifyDocumentByFreetext4;
        private System.Reflection.MemberInfo __vstaCacheClassifySheetByFreetext5;
        private System.Reflection.MemberInfo __vstaCacheClassifyDocumentByFingerprintsEx6;
        private System.Reflection.MemberInfo __vstaCacheClassifySheetByFingerprintsEx7;
        private System.Reflection.MemberInfo __vstaCacheClassifyDocumentByFreetextEx8;
        private System.Reflection.MemberInfo __vstaCacheClassifySheetByFreetextEx9;
        private System.Reflection.MemberInfo __vstaCacheGetClassList10;
        
        internal System.Type RemoteType
        {
            get
            {
                return this.remoteType;
            }
            set
            {
                // A value is accepted only while remoteType is null, so any later assignment is
                // ignored.
                if ((this.remoteType == null))
                {
                    this.remoteType = value;
                    // Walks up BaseType from the assigned type until its full name equals this
                    // proxy's class name. If no type in the chain matches, BaseType reaches null
                    // and reading FullName throws NullReferenceException.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.XClassify.Classifier") != 0))
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        
        /// <summary>
        /// Explicit IProxy member. It returns the contract of the RemoteObject by casting that
        /// object to IProxy, so the cast throws if the remote object does not implement the
        /// interface.
        /// </summary>
        System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Virtual, so a derived class can override it. The constructor assigns through this
        /// property, so an override's setter runs during construction, before the derived
        /// constructor body.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.BrowsableAttribute(false)]
        protected virtual Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject
        {
            get
            {
                return this.remoteObject;
            }
            set
            {
                this.remoteObject = value;
            }
        }
        
        /// <summary>
        /// Both arguments are checked for null before anything else is done.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.BrowsableAttribute(false)]
        public Classifier(System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager)
        {
            this.remoteObject = null;
            if ((contract == null))
            {
                throw new System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null))
            {
                throw new System.ArgumentNullException("typeInfrastructureManager");
            }
            // Asks the contract for its remote-object contract, named by assembly-qualified type
            // name. That contract and the infrastructure manager then build the RemoteObject.
            System.AddIn.Contract.Automation.IRemoteObjectContract convertedRemoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Cleared here so that the RemoteType setter, which only accepts a value while the
            // field is null, takes the type assigned next.
            this.remoteType = null;
            this.RemoteObject = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(convertedRemoteObjectContract, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// coreController must not be null, because its wrapped field is read directly. The
        /// controller's COM object is sent as an IUnknown pointer, or as IntPtr.Zero when the
        /// controller wraps none.
        /// </summary>
        internal void Initialize(Zendelor.AddIn.DCore.Controller coreController)
        {
            IntPtr objectHandlecoreController = System.IntPtr.Zero;
            if ((coreController.m_InternalCOMObject != null))
            {
                objectHandlecoreController = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(coreController.m_InternalCOMObject);
            }
            object[] remoteParametersInitialize = new object[] {
                    objectHandlecoreController};
            if ((__vstaCacheInitialize0 == null))
            {
                // The lookup matches by name, public instance binding and a parameter list of
                // exactly one IntPtr. If no such method exists, GetMethod returns null and the
                // Invoke below throws.
                this.__vstaCacheInitialize0 = this.remoteType.GetMethod("Initialize", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            ((System.Reflection.MethodInfo)(__vstaCacheInitialize0)).Invoke(this, remoteParametersInitialize);
        }

        /// <summary>
        /// Calls the remote parameterless Dispose. The caches and the remote object are left as
        /// they are, so the proxy keeps the same references afterwards.
        /// </summary>
        public void Dispose()
        {
            object[] remoteParametersDispose = new object[0];
            if ((__vstaCacheDispose1 == null))
            {
                __vstaCacheDispose1 = this.remoteType.GetMethod("Dispose", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[0], null);
                ;
            }
            ((System.Reflection.MethodInfo)(__vstaCacheDispose1)).Invoke(this, remoteParametersDispose);
        }
        
        /// <summary>
        /// sdDoc must not be null. Its COM object goes across as an IUnknown pointer, or
        /// IntPtr.Zero when it wraps none, and the remote result is cast to string.
        /// </summary>
        public string ClassifyDocumentByFingerprints(Zendelor.AddIn.DCore.SuperDoc sdDoc)
        {
            IntPtr objectHandlesdDoc = System.IntPtr.Zero;
            if ((sdDoc.m_InternalCOMObject != null))
            {
                objectHandlesdDoc = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdDoc.m_InternalCOMObject);
            }
            object[] remoteParametersClassifyDocumentByFingerprints = new object[] {
                    objectHandlesdDoc};
            string result;
            if ((__vstaCacheClassifyDocumentByFingerprints2 == null))
            {
                this.__vstaCacheClassifyDocumentByFingerprints2 = this.remoteType.GetMethod("ClassifyDocumentByFingerprints", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            // A null remote result casts to null and is returned as null. A result of any other
            // non-string type throws InvalidCastException.
            result = ((string)(((System.Reflection.MethodInfo)(__vstaCacheClassifyDocumentByFingerprints2)).Invoke(this, remoteParametersClassifyDocumentByFingerprints)));
            return result;
        }

        /// <summary>
        /// Same pattern as ClassifyDocumentByFingerprints, but for a sheet and the remote
        /// ClassifySheetByFingerprints.
        /// </summary>
        public string ClassifySheetByFingerprints(Zendelor.AddIn.DCore.SuperDoc sdSheet)
        {
            IntPtr objectHandlesdSheet = System.IntPtr.Zero;
            if ((sdSheet.m_InternalCOMObject != null))
            {
                objectHandlesdSheet = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdSheet.m_InternalCOMObject);
            }
            object[] remoteParametersClassifySheetByFingerprints = new object[] {
                    objectHandlesdSheet};
            string result;
            if ((__vstaCacheClassifySheetByFingerprints3 == null))
            {
                this.__vstaCacheClassifySheetByFingerprints3 = this.remoteType.GetMethod("ClassifySheetByFingerprints", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            result = ((string)(((System.Reflection.MethodInfo)(__vstaCacheClassifySheetByFingerprints3)).Invoke(this, remoteParametersClassifySheetByFingerprints)));
            return result;
        }
        
        /// <summary>
        /// Same pattern, calling the remote ClassifyDocumentByFreetext.
        /// </summary>
        public string ClassifyDocumentByFreetext(Zendelor.AddIn.DCore.SuperDoc sdDoc)
        {
            IntPtr objectHandlesdDoc = System.IntPtr.Zero;
            if ((sdDoc.m_InternalCOMObject != null))
            {
                objectHandlesdDoc = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdDoc.m_InternalCOMObject);
            }
            object[] remoteParametersClassifyDocumentByFreetext = new object[] {
                    objectHandlesdDoc};
            string result;
            if ((__vstaCacheClassifyDocumentByFreetext4 == null))
            {
                this.__vstaCacheClassifyDocumentByFreetext4 = this.remoteType.GetMethod("ClassifyDocumentByFreetext", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            result = ((string)(((System.Reflection.MethodInfo)(__vstaCacheClassifyDocumentByFreetext4)).Invoke(this, remoteParametersClassifyDocumentByFreetext)));
            return result;
        }
        
        /// <summary>
        /// Same pattern, calling the remote ClassifySheetByFreetext for a sheet.
        /// </summary>
        public string ClassifySheetByFreetext(Zendelor.AddIn.DCore.SuperDoc sdSheet)
        {
            IntPtr objectHandlesdSheet = System.IntPtr.Zero;
            if ((sdSheet.m_InternalCOMObject != null))
            {
                objectHandlesdSheet = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdSheet.m_InternalCOMObject);
            }
            object[] remoteParametersClassifySheetByFreetext = new object[] {
                    objectHandlesdSheet};
            string result;
            if ((__vstaCacheClassifySheetByFreetext5 == null))
            {
                this.__vstaCacheClassifySheetByFreetext5 = this.remoteType.GetMethod("ClassifySheetByFreetext", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            result = ((string)(((System.Reflection.MethodInfo)(__vstaCacheClassifySheetByFreetext5)).Invoke(this, remoteParametersClassifySheetByFreetext)));
            return result;
        }

        /// <summary>
        /// Unlike the plain variant, the remote method returns a string array with one encoded
        /// match per entry. ConvertResultToMatchTemList turns that array into MatchItems.
        /// </summary>
        public ReadOnlyCollection<MatchItem> ClassifyDocumentByFingerprintsEx(Zendelor.AddIn.DCore.SuperDoc sdDoc)
        {
            IntPtr objectHandlesdDoc = System.IntPtr.Zero;
            if ((sdDoc.m_InternalCOMObject != null))
            {
                objectHandlesdDoc = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdDoc.m_InternalCOMObject);
            }
            object[] remoteParametersClassifyDocumentByFingerprintsEx = new object[] {
                    objectHandlesdDoc};
            string[] result;
            if ((__vstaCacheClassifyDocumentByFingerprintsEx6 == null))
            {
                this.__vstaCacheClassifyDocumentByFingerprintsEx6 = this.remoteType.GetMethod("ClassifyDocumentByFingerprintsEx", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            result = ((string[])(((System.Reflection.MethodInfo)(__vstaCacheClassifyDocumentByFingerprintsEx6)).Invoke(this, remoteParametersClassifyDocumentByFingerprintsEx)));
            return ConvertResultToMatchTemList(result);
        }

        /// <summary>
        /// Sheet counterpart of ClassifyDocumentByFingerprintsEx, with the same marshalling and
        /// decoding.
        /// </summary>
        public ReadOnlyCollection<MatchItem> ClassifySheetByFingerprintsEx(Zendelor.AddIn.DCore.SuperDoc sdSheet)
        {
            IntPtr objectHandlesdSheet = System.IntPtr.Zero;
            if ((sdSheet.m_InternalCOMObject != null))
            {
                objectHandlesdSheet = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdSheet.m_InternalCOMObject);
            }
            object[] remoteParametersClassifySheetByFingerprintsEx = new object[] {
                    objectHandlesdSheet};
            string[] result;
            if ((__vstaCacheClassifySheetByFingerprintsEx7 == null))
            {
                this.__vstaCacheClassifySheetByFingerprintsEx7 = this.remoteType.GetMethod("ClassifySheetByFingerprintsEx", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            result = ((string[])(((System.Reflection.MethodInfo)(__vstaCacheClassifySheetByFingerprintsEx7)).Invoke(this, remoteParametersClassifySheetByFingerprintsEx)));
            return ConvertResultToMatchTemList(result);
        }

        /// <summary>
        /// Freetext counterpart of the fingerprint Ex method, with the same marshalling and
        /// decoding.
        /// </summary>
        public ReadOnlyCollection<MatchItem> ClassifyDocumentByFreetextEx(Zendelor.AddIn.DCore.SuperDoc sdDoc)
        {
            IntPtr objectHandlesdDoc = System.IntPtr.Zero;
            if ((sdDoc.m_InternalCOMObject != null))
            {
                objectHandlesdDoc = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdDoc.m_InternalCOMObject);
            }
            object[] remoteParametersClassifyDocumentByFreetextEx = new object[] {
                    objectHandlesdDoc};
            string[] result;
            if ((__vstaCacheClassifyDocumentByFreetextEx8 == null))
            {
                this.__vstaCacheClassifyDocumentByFreetextEx8 = this.remoteType.GetMethod("ClassifyDocumentByFreetextEx", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            result = ((string[])(((System.Reflection.MethodInfo)(__vstaCacheClassifyDocumentByFreetextEx8)).Invoke(this, remoteParametersClassifyDocumentByFreetextEx)));
            return ConvertResultToMatchTemList(result);
        }

        /// <summary>
        /// Sheet counterpart of ClassifyDocumentByFreetextEx.
        /// </summary>
        public ReadOnlyCollection<MatchItem> ClassifySheetByFreetextEx(Zendelor.AddIn.DCore.SuperDoc sdSheet)
        {
            IntPtr objectHandlesdSheet = System.IntPtr.Zero;
            if ((sdSheet.m_InternalCOMObject != null))
            {
                objectHandlesdSheet = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(sdSheet.m_InternalCOMObject);
            }
            object[] remoteParametersClassifySheetByFreetextEx = new object[] {
                    objectHandlesdSheet};
            string[] result;
            if ((__vstaCacheClassifySheetByFreetextEx9 == null))
            {
                this.__vstaCacheClassifySheetByFreetextEx9 = this.remoteType.GetMethod("ClassifySheetByFreetextEx", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(System.IntPtr)}, null);
                ;
            }
            result = ((string[])(((System.Reflection.MethodInfo)(__vstaCacheClassifySheetByFreetextEx9)).Invoke(this, remoteParametersClassifySheetByFreetextEx)));
            return ConvertResultToMatchTemList(result);
        }
        
        /// <summary>
        /// Takes no arguments, so the lookup passes an empty parameter-type array. The returned
        /// array is wrapped, not copied. A null array makes the ReadOnlyCollection constructor
        /// throw ArgumentNullException.
        /// </summary>
        public ReadOnlyCollection<string> GetClassList()
        {
            object[] remoteParametersGetClassList = new object[0];
            if ((__vstaCacheGetClassList10 == null))
            {
                __vstaCacheGetClassList10 = this.remoteType.GetMethod("GetClassList", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                        }, null);
                ;
            }
            string[] result = ((string[])(((System.Reflection.MethodInfo)(__vstaCacheGetClassList10)).Invoke(this, remoteParametersGetClassList)));
            return new ReadOnlyCollection<string>(result);
        }

        /// <summary>
        /// Keeps the order of the input: a three-entry array gives a three-item collection, and an
        /// empty array gives an empty one. A null array throws NullReferenceException in the
        /// foreach. Entries that do not split into three parts still become MatchItems, with
        /// default field values.
        /// </summary>
        private ReadOnlyCollection<MatchItem> ConvertResultToMatchTemList(string[] res)
        {
            var DecodedList = new List<MatchItem>();
            foreach(var Match in res)
            {
                DecodedList.Add(new MatchItem(Match));
            }

            return new ReadOnlyCollection<MatchItem>(DecodedList);
        }
    }
}
