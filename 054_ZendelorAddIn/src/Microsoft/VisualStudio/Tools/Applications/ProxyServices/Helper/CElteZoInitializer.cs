/*
 * Builds, once and in a static field, a TypeInfrastructureManager whose two lookup maps register
 * thirty Zendelor add-in types. These are enums, interfaces and classes alike, and each is paired
 * with a closed NonProxiableType<T> wrapper. CreateTypeInfrastructureManager is the only entry
 * point. The first call creates the manager and fills both maps, and every later call returns that
 * same instance without touching the maps again. The forward map goes from a canonical name string
 * to the wrapper type, and the reverse map goes from the plain type back to the same string, so
 * the two maps are joined only by identical strings.
 */
using System;

using Microsoft.VisualStudio.Tools.Applications.ProxyServices;
using Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper;



namespace Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper
{
    /// <summary>
    /// Holds no instance state; its one field and its one method are static, so all callers share
    /// the manager it builds.
    /// </summary>
    public sealed class CElteZoInitializer
    {
        /// <summary>
        /// Stays null until the first call to CreateTypeInfrastructureManager and is never set back
        /// to null in this class, so the registration block runs only on that first call.
        /// </summary>
        private static TypeInfrastructureManager m_TypeInfrastructureManager = null;

        /// <summary>
        /// Returns the cached manager, creating and filling it on first use. Each caller gets a
        /// reference to the same object, so callers work on the shared maps.
        /// </summary>
        public static TypeInfrastructureManager CreateTypeInfrastructureManager()
        {
            // Only when no manager exists yet are the maps filled, which keeps the Add calls from
            // running a second time against maps that already hold these keys.
            if (m_TypeInfrastructureManager == null)
            {
                // The field is assigned before any entry is added. If an Add call below throws,
                // the field already points at the partly filled manager, and later calls skip this
                // block and return that manager as it stands instead of trying again.
                m_TypeInfrastructureManager = new TypeInfrastructureManager();

                // Scratch locals reused by every entry. Each entry sets both of them before its
                // two Add calls, so their null starting values are never stored in either map.
                Type type = null;
                Type proxyType = null;


                // ProxyType for "Zendelor.AddIn.AddInManager.IStorageManager":
                type = typeof(Zendelor.AddIn.AddInManager.IStorageManager);
                // The forward map stores the wrapper, not the interface itself. A lookup of the
                // name below yields typeof(NonProxiableType<IStorageManager>), while the reverse
                // map is keyed by typeof(IStorageManager).
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IStorageManager>);
                // This Add fills the forward direction, from canonical name to wrapper type. The
                // same string literal must be repeated exactly in the reverse entry, because that
                // string is the only link between the two maps.
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IStorageManager", proxyType);
                // This Add fills the reverse direction, from real type to canonical name. Round
                // trip: typeof(IStorageManager) gives "ElteZo,
                // Zendelor.AddIn.AddInManager.IStorageManager", and that string gives
                // typeof(NonProxiableType<IStorageManager>) in the forward map.
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IStorageManager");
                // ProxyType for "Zendelor.AddIn.AddInManager.IDeployInfo":
                type = typeof(Zendelor.AddIn.AddInManager.IDeployInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IDeployInfo>);
                // Every canonical name has the form "ElteZo, " followed by the full
                // namespace-qualified type name. For example,
                // Zendelor.AddIn.AddInManager.IDeployInfo becomes "ElteZo,
                // Zendelor.AddIn.AddInManager.IDeployInfo". New entries should keep this form so
                // names stay unique per type.
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IDeployInfo", proxyType);
                // Keep keys unique when adding entries. Both maps are filled with Add, which for
                // keyed collections such as Dictionary rejects a key that is already present.
                // IDeployInfo here and the DeployInfo class near the end are different types with
                // different names, so both can be registered.
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IDeployInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.EAddInType":
                type = typeof(Zendelor.AddIn.AddInManager.EAddInType);
                // Enums get the same NonProxiableType<T> wrapper as interfaces and classes. The
                // generic argument is the enum type itself, so each enum has its own closed
                // wrapper type as its forward-map value.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.EAddInType>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.EAddInType", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.EAddInType");
                // ProxyType for "Zendelor.AddIn.AddInManager.IExternalFileInfo":
                type = typeof(Zendelor.AddIn.AddInManager.IExternalFileInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IExternalFileInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IExternalFileInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IExternalFileInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.StorageManagerSimple":
                type = typeof(Zendelor.AddIn.AddInManager.StorageManagerSimple);
                // StorageManagerSimple is registered as its own key next to IStorageManager at the
                // top. The interface and the class are separate entries, each with its own name
                // string.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.StorageManagerSimple>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.StorageManagerSimple", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.StorageManagerSimple");
                // ProxyType for "Zendelor.AddIn.AddInManager.AddInEntry":
                type = typeof(Zendelor.AddIn.AddInManager.AddInEntry);
                // Like every entry, this one needs three things to name the same type: the typeof,
                // the generic argument of the wrapper and the string in both Add calls.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.AddInEntry>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.AddInEntry", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.AddInEntry");
                // ProxyType for "Zendelor.AddIn.AddInManager.RoleEntry":
                type = typeof(Zendelor.AddIn.AddInManager.RoleEntry);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.RoleEntry>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.RoleEntry", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.RoleEntry");
                // ProxyType for "Zendelor.AddIn.AddInManager.EAddInLanguage":
                type = typeof(Zendelor.AddIn.AddInManager.EAddInLanguage);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.EAddInLanguage>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.EAddInLanguage", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.EAddInLanguage");
                // ProxyType for "Zendelor.AddIn.EDataHandlerType":
                type = typeof(Zendelor.AddIn.EDataHandlerType);
                // The typeof here and the wrapper's generic argument must name the same type. A
                // mismatch would pair one type's canonical name with another type's wrapper, and
                // the round trip through both maps would no longer end where it started.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.EDataHandlerType>);
                // Types from the Zendelor.AddIn namespace keep that shorter namespace in their
                // canonical name. The name always mirrors the actual namespace of the type.
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EDataHandlerType", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.EDataHandlerType");
                // ProxyType for "Zendelor.AddIn.EConstraintType":
                type = typeof(Zendelor.AddIn.EConstraintType);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.EConstraintType>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EConstraintType", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.EConstraintType");
                // ProxyType for "Zendelor.AddIn.EValidatingConstraintReturnValue":
                type = typeof(Zendelor.AddIn.EValidatingConstraintReturnValue);
                // This enum and EConstraintReturnValue further down are different types in
                // different namespaces with different canonical names, so both can be registered
                // side by side.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.EValidatingConstraintReturnValue>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EValidatingConstraintReturnValue", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.EValidatingConstraintReturnValue");
                // ProxyType for "Zendelor.AddIn.EBlankPageDetectionResult":
                type = typeof(Zendelor.AddIn.EBlankPageDetectionResult);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.EBlankPageDetectionResult>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EBlankPageDetectionResult", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.EBlankPageDetectionResult");
                // ProxyType for "Zendelor.AddIn.EGeneratingConstraintReturnValue":
                type = typeof(Zendelor.AddIn.EGeneratingConstraintReturnValue);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.EGeneratingConstraintReturnValue>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EGeneratingConstraintReturnValue", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.EGeneratingConstraintReturnValue");
                // ProxyType for "Zendelor.AddIn.EAddInStartMode":
                type = typeof(Zendelor.AddIn.EAddInStartMode);
                // Each entry uses only the type and proxyType set just before its two Add calls,
                // so an entry can be moved or inserted anywhere without affecting the others.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.EAddInStartMode>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EAddInStartMode", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.EAddInStartMode");
                // ProxyType for "Zendelor.AddIn.AddInManager.EComponentHandlerType":
                type = typeof(Zendelor.AddIn.AddInManager.EComponentHandlerType);
                // From here the entries return to the Zendelor.AddIn.AddInManager namespace, and
                // the canonical names follow that namespace again.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.EComponentHandlerType>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.EComponentHandlerType", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.EComponentHandlerType");
                // ProxyType for "Zendelor.AddIn.AddInManager.EConstraintReturnValue":
                type = typeof(Zendelor.AddIn.AddInManager.EConstraintReturnValue);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.EConstraintReturnValue>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.EConstraintReturnValue", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.EConstraintReturnValue");
                // ProxyType for "Zendelor.AddIn.AddInManager.IAddInManager":
                type = typeof(Zendelor.AddIn.AddInManager.IAddInManager);
                // The manager interface is wrapped and registered the same way as the plain data
                // types.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IAddInManager>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IAddInManager", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IAddInManager");
                // ProxyType for "Zendelor.AddIn.AddInManager.ConstraintInfoList":
                type = typeof(Zendelor.AddIn.AddInManager.ConstraintInfoList);
                // List classes and their list interfaces are registered separately:
                // ConstraintInfoList here, IConstraintInfoList next, then the element types
                // ConstraintInfo and IConstraintInfo. The FieldInfo group below follows the same
                // four-entry pattern.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.ConstraintInfoList>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfoList", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfoList");
                // ProxyType for "Zendelor.AddIn.AddInManager.IConstraintInfoList":
                type = typeof(Zendelor.AddIn.AddInManager.IConstraintInfoList);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IConstraintInfoList>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfoList", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfoList");
                // ProxyType for "Zendelor.AddIn.AddInManager.ConstraintInfo":
                type = typeof(Zendelor.AddIn.AddInManager.ConstraintInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.ConstraintInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.IConstraintInfo":
                type = typeof(Zendelor.AddIn.AddInManager.IConstraintInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IConstraintInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.FieldInfoList":
                type = typeof(Zendelor.AddIn.AddInManager.FieldInfoList);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.FieldInfoList>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.FieldInfoList", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.FieldInfoList");
                // ProxyType for "Zendelor.AddIn.AddInManager.IFieldInfoList":
                type = typeof(Zendelor.AddIn.AddInManager.IFieldInfoList);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IFieldInfoList>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IFieldInfoList", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IFieldInfoList");
                // ProxyType for "Zendelor.AddIn.AddInManager.FieldInfo":
                type = typeof(Zendelor.AddIn.AddInManager.FieldInfo);
                // The fully qualified typeof ties this entry to the Zendelor.AddIn.AddInManager
                // type named in the string, both in the reverse-map key and in the wrapper's
                // generic argument.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.FieldInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.FieldInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.FieldInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.IFieldInfo":
                type = typeof(Zendelor.AddIn.AddInManager.IFieldInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IFieldInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IFieldInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IFieldInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.IAddInManagerEvents":
                type = typeof(Zendelor.AddIn.AddInManager.IAddInManagerEvents);
                // The events interface is registered as a NonProxiableType like every other entry;
                // no type in this method gets a different wrapper.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IAddInManagerEvents>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IAddInManagerEvents", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IAddInManagerEvents");
                // ProxyType for "Zendelor.AddIn.AddInManager.IDocumentInfo":
                type = typeof(Zendelor.AddIn.AddInManager.IDocumentInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.IDocumentInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IDocumentInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.IDocumentInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.DocumentInfo":
                type = typeof(Zendelor.AddIn.AddInManager.DocumentInfo);
                // DocumentInfo, DeployInfo and ExternalFileInfo complete the pairs whose
                // interfaces were registered earlier. Each class gets its own name string rather
                // than reusing its interface's name.
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.DocumentInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.DocumentInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.DocumentInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.DeployInfo":
                type = typeof(Zendelor.AddIn.AddInManager.DeployInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.DeployInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.DeployInfo", proxyType);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.DeployInfo");
                // ProxyType for "Zendelor.AddIn.AddInManager.ExternalFileInfo":
                type = typeof(Zendelor.AddIn.AddInManager.ExternalFileInfo);
                proxyType = typeof(NonProxiableType<Zendelor.AddIn.AddInManager.ExternalFileInfo>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.ExternalFileInfo", proxyType);
                // This is the last registration. After it each map holds thirty entries, one per
                // type, and this method adds nothing more to them.
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type, "ElteZo, Zendelor.AddIn.AddInManager.ExternalFileInfo");
            }

            // The manager is returned on every call, including calls after the first, without
            // checking the maps' contents. Anything a caller adds to these maps is seen by every
            // later caller, because all of them share this one instance.
            return m_TypeInfrastructureManager;
        }
    }
}
