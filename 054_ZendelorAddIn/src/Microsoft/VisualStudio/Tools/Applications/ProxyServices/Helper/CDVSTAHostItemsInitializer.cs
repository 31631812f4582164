/*
 * Builds a type infrastructure manager once, caches it, and ties each listed host type to a
 * canonical string in two maps. Every entry is a pair: the prefix "DVSTAHostItems, " plus the full
 * type name maps to a NonProxiableType<T> wrapper, and T itself maps back to that same string. The
 * first call fills the cached instance, and later calls hand back the same object.
 * TIMUtils.GetTypeInfrastructureManager takes this instance as its base and merges a second
 * manager's entries into it, skipping keys already present, so entries registered here win on any
 * key conflict.
 */
namespace Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper
{
    using System;
    using Microsoft.VisualStudio.Tools.Applications;

    /// <summary>
    /// Holds only static state and one static method. Once a first call has finished, later calls
    /// skip the registration entirely, however many callers ask for the manager. Nothing in the
    /// document creates an instance of this class.
    /// </summary>
    public sealed class CDVSTAHostItemsInitializer
    {
        /// <summary>
        /// Cache for the built manager. It starts null, is set on the first call and is never
        /// cleared here, so it lives as long as the AppDomain. TIMUtils adds merged entries into
        /// this same object, so after TIMUtils has run the cache may hold more than the eighteen
        /// pairs registered below.
        /// </summary>
        static private TypeInfrastructureManager m_TypeInfrastructureManager;
        /// <summary>
        /// Despite its name, it creates a manager only when the cache is empty and otherwise
        /// returns the cached instance unchanged. Example: a first call builds the manager with
        /// eighteen pairs in each map and returns it. A second call sees the non-null field, skips
        /// the whole block and returns that same reference, including any entries that callers such
        /// as TIMUtils added in between.
        /// </summary>
        static public TypeInfrastructureManager CreateTypeInfrastructureManager()
        {
            // Without this test every call would replace the cached manager with a fresh one. That
            // would drop the entries TIMUtils merged into the earlier instance and give different
            // callers different objects.
            if (null == m_TypeInfrastructureManager)
            {
                // The field is assigned before any registration runs. If one of the Add calls
                // below throws, the field already holds the partly filled manager, and later calls
                // return it as is without retrying the missing entries.
                m_TypeInfrastructureManager = new TypeInfrastructureManager();

                // We will explicitly add permitted types to the type infrastructure.

                // add field mapping for VerifyApplication.DVSTAHostItems, Application, VerifyApplication.DVSTAHostItems, Zendelor.AddIn.VerifyApplication, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Application_VerifyApplication_DVSTAHostItems_Zendelor_AddIn_VerifyApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.VerifyApplication);
                // Each registration uses two Type values. The plain type T is the key on the
                // type-to-name side, and the generic NonProxiableType<T> built from it is what the
                // name-to-type side stores. Here T is Zendelor.AddIn.VerifyApplication, so a
                // lookup by name yields NonProxiableType<Zendelor.AddIn.VerifyApplication>, not
                // VerifyApplication itself.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_VerifyApplication_DVSTAHostItems_Zendelor_AddIn_VerifyApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.VerifyApplication>);
                // Canonical names follow one format: the fixed prefix "DVSTAHostItems, " followed
                // by the namespace-qualified type name, with no assembly part. The same literal
                // must appear in the matching TypeToCanonicalNameMap call below. If the two
                // strings differ, the maps stop round-tripping, because the type would map to one
                // name while the wrapper is filed under another.
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.VerifyApplication", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_VerifyApplication_DVSTAHostItems_Zendelor_AddIn_VerifyApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                // This is the reverse direction of the pair above. Together the two calls give a
                // round trip: typeof(VerifyApplication) looks up "DVSTAHostItems,
                // Zendelor.AddIn.VerifyApplication", and that string looks up
                // NonProxiableType<VerifyApplication>. The maps are not inverses of each other on
                // types, since looking up the wrapper type in TypeToCanonicalNameMap finds nothing
                // from this block.
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Application_VerifyApplication_DVSTAHostItems_Zendelor_AddIn_VerifyApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.VerifyApplication");

                // add field mapping for ExportApplication.DVSTAHostItems, Application, ExportApplication.DVSTAHostItems, Zendelor.AddIn.ExportApplication, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Application_ExportApplication_DVSTAHostItems_Zendelor_AddIn_ExportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.ExportApplication);
                // Same three steps for Zendelor.AddIn.ExportApplication. Every key in this method
                // is a distinct string and every type a distinct type, so none of the eighteen
                // blocks collides with another, and their order affects only which Add runs first.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_ExportApplication_DVSTAHostItems_Zendelor_AddIn_ExportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.ExportApplication>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.ExportApplication", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_ExportApplication_DVSTAHostItems_Zendelor_AddIn_ExportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Application_ExportApplication_DVSTAHostItems_Zendelor_AddIn_ExportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.ExportApplication");

                // add field mapping for ImportApplication.DVSTAHostItems, Application, ImportApplication.DVSTAHostItems, Zendelor.AddIn.ImportApplication, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Application_ImportApplication_DVSTAHostItems_Zendelor_AddIn_ImportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.ImportApplication);
                // This is the Import application pair. Like every other block, its canonical
                // string appears twice, once per map. Renaming the type or moving it to another
                // namespace therefore means editing both typeof expressions and both string
                // literals together.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_ImportApplication_DVSTAHostItems_Zendelor_AddIn_ImportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.ImportApplication>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.ImportApplication", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_ImportApplication_DVSTAHostItems_Zendelor_AddIn_ImportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Application_ImportApplication_DVSTAHostItems_Zendelor_AddIn_ImportApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.ImportApplication");

                // add field mapping for DataScriptApplication.DVSTAHostItems, Application, DataScriptApplication.DVSTAHostItems, Zendelor.AddIn.DataScriptApplication, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Application_DataScriptApplication_DVSTAHostItems_Zendelor_AddIn_DataScriptApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.DataScriptApplication);
                // Fourth of the application-level types. The first four registrations cover the
                // Verify, Export, Import and DataScript application classes. The blocks after them
                // register other types from Zendelor.AddIn itself and from its Import, Export,
                // Verify, XClassify and DCAT namespaces.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_DataScriptApplication_DVSTAHostItems_Zendelor_AddIn_DataScriptApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.DataScriptApplication>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.DataScriptApplication", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Application_DataScriptApplication_DVSTAHostItems_Zendelor_AddIn_DataScriptApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Application_DataScriptApplication_DVSTAHostItems_Zendelor_AddIn_DataScriptApplication_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.DataScriptApplication");

                // add field mapping for ObjectFactory.DVSTAHostItems, DVSTAHostItems.ObjectFactory, DVSTAHostItems.ObjectFactory, Zendelor.AddIn.ObjectFactory, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_ObjectFactory_DVSTAHostItems_ObjectFactory_Zendelor_AddIn_ObjectFactory_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.ObjectFactory);
                // Adding a new host type means copying one whole block: build T and
                // NonProxiableType<T>, add the name-to-wrapper pair, and add the type-to-name pair
                // with the identical string. Leaving out either Add call leaves the type
                // resolvable in only one direction.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_ObjectFactory_DVSTAHostItems_ObjectFactory_Zendelor_AddIn_ObjectFactory_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.ObjectFactory>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.ObjectFactory", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_ObjectFactory_DVSTAHostItems_ObjectFactory_Zendelor_AddIn_ObjectFactory_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_ObjectFactory_DVSTAHostItems_ObjectFactory_Zendelor_AddIn_ObjectFactory_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.ObjectFactory");

                // add field mapping for FieldDictionaryIntPtr.DVSTAHostItems, DVSTAHostItems.FieldDictionaryIntPtr, DVSTAHostItems.FieldDictionaryIntPtr, Zendelor.AddIn.FieldDictionaryIntPtr, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_FieldDictionaryIntPtr_DVSTAHostItems_FieldDictionaryIntPtr_Zendelor_AddIn_FieldDictionaryIntPtr_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.FieldDictionaryIntPtr);
                // The long local names are read only by the two Add calls directly below, so
                // renaming them changes nothing. Lookups depend only on the Type objects and the
                // string literals.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_FieldDictionaryIntPtr_DVSTAHostItems_FieldDictionaryIntPtr_Zendelor_AddIn_FieldDictionaryIntPtr_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.FieldDictionaryIntPtr>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.FieldDictionaryIntPtr", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_FieldDictionaryIntPtr_DVSTAHostItems_FieldDictionaryIntPtr_Zendelor_AddIn_FieldDictionaryIntPtr_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_FieldDictionaryIntPtr_DVSTAHostItems_FieldDictionaryIntPtr_Zendelor_AddIn_FieldDictionaryIntPtr_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.FieldDictionaryIntPtr");

                // add field mapping for EFieldEntryType.DVSTAHostItems, DVSTAHostItems.EFieldEntryType, DVSTAHostItems.EFieldEntryType, Zendelor.AddIn.EFieldEntryType, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_EFieldEntryType_DVSTAHostItems_EFieldEntryType_Zendelor_AddIn_EFieldEntryType_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.EFieldEntryType);
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_EFieldEntryType_DVSTAHostItems_EFieldEntryType_Zendelor_AddIn_EFieldEntryType_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.EFieldEntryType>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.EFieldEntryType", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_EFieldEntryType_DVSTAHostItems_EFieldEntryType_Zendelor_AddIn_EFieldEntryType_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_DVSTAHostItems_EFieldEntryType_DVSTAHostItems_EFieldEntryType_Zendelor_AddIn_EFieldEntryType_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.EFieldEntryType");

                // add field mapping for ImportApplication.DVSTAHostItems.Import.EState, DVSTAHostItems.Import.EState, DVSTAHostItems.Import.EState, Zendelor.AddIn.Import.EState, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Import_EState_DVSTAHostItems_Import_EState_Zendelor_AddIn_Import_EState_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Import.EState);
                // Types in nested namespaces keep their full path in the key. Example:
                // Zendelor.AddIn.Import.EState becomes "DVSTAHostItems,
                // Zendelor.AddIn.Import.EState", so two types with the same short name in
                // different namespaces still get different keys.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_EState_DVSTAHostItems_Import_EState_Zendelor_AddIn_Import_EState_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Import.EState>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.EState", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_EState_DVSTAHostItems_Import_EState_Zendelor_AddIn_Import_EState_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Import_EState_DVSTAHostItems_Import_EState_Zendelor_AddIn_Import_EState_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Import.EState");

                // add field mapping for ImportApplication.DVSTAHostItems.Import.EImportScriptResult, DVSTAHostItems.Import.EImportScriptResult, DVSTAHostItems.Import.EImportScriptResult, Zendelor.AddIn.Import.EImportScriptResult, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Import_EImportScriptResult_DVSTAHostItems_Import_EImportScriptResult_Zendelor_AddIn_Import_EImportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Import.EImportScriptResult);
                // This and the next two registrations also come from the Import namespace.
                // Together with EState, they give that namespace four entries, each keyed under
                // its own full name.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_EImportScriptResult_DVSTAHostItems_Import_EImportScriptResult_Zendelor_AddIn_Import_EImportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Import.EImportScriptResult>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.EImportScriptResult", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_EImportScriptResult_DVSTAHostItems_Import_EImportScriptResult_Zendelor_AddIn_Import_EImportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Import_EImportScriptResult_DVSTAHostItems_Import_EImportScriptResult_Zendelor_AddIn_Import_EImportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Import.EImportScriptResult");

                // add field mapping for ImportApplication.DVSTAHostItems.Import.BatchList, DVSTAHostItems.Import.BatchList, DVSTAHostItems.Import.BatchList, Zendelor.AddIn.Import.BatchList, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchList_DVSTAHostItems_Import_BatchList_Zendelor_AddIn_Import_BatchList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Import.BatchList);
                // Key matching is by the whole string. The Verify namespace has no BatchList
                // registration in this method, even though a later block's local names mention
                // one; only Zendelor.AddIn.Import.BatchList is registered under this name.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchList_DVSTAHostItems_Import_BatchList_Zendelor_AddIn_Import_BatchList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Import.BatchList>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.BatchList", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchList_DVSTAHostItems_Import_BatchList_Zendelor_AddIn_Import_BatchList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchList_DVSTAHostItems_Import_BatchList_Zendelor_AddIn_Import_BatchList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Import.BatchList");

                // add field mapping for ImportApplication.DVSTAHostItems.Import.BatchListItem, DVSTAHostItems.Import.BatchListItem, DVSTAHostItems.Import.BatchListItem, Zendelor.AddIn.Import.BatchListItem, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchListItem_DVSTAHostItems_Import_BatchListItem_Zendelor_AddIn_Import_BatchListItem_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Import.BatchListItem);
                // BatchListItem closes the Import group. Its key differs from BatchList's only by
                // the trailing suffix, and because keys compare as whole strings the two entries
                // stay separate.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchListItem_DVSTAHostItems_Import_BatchListItem_Zendelor_AddIn_Import_BatchListItem_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Import.BatchListItem>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.BatchListItem", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchListItem_DVSTAHostItems_Import_BatchListItem_Zendelor_AddIn_Import_BatchListItem_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Import_BatchListItem_DVSTAHostItems_Import_BatchListItem_Zendelor_AddIn_Import_BatchListItem_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Import.BatchListItem");

                // add field mapping for ExportApplication.DVSTAHostItems.Export.EExportScriptResult, DVSTAHostItems.Export.EExportScriptResult, DVSTAHostItems.Export.EExportScriptResult, Zendelor.AddIn.Export.EExportScriptResult, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Export_EExportScriptResult_DVSTAHostItems_Export_EExportScriptResult_Zendelor_AddIn_Export_EExportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Export.EExportScriptResult);
                // The Export namespace contributes two entries, this one and EFailedEvent below.
                // The exporting application class itself was registered separately near the top
                // under Zendelor.AddIn.ExportApplication.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Export_EExportScriptResult_DVSTAHostItems_Export_EExportScriptResult_Zendelor_AddIn_Export_EExportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Export.EExportScriptResult>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Export.EExportScriptResult", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Export_EExportScriptResult_DVSTAHostItems_Export_EExportScriptResult_Zendelor_AddIn_Export_EExportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Export_EExportScriptResult_DVSTAHostItems_Export_EExportScriptResult_Zendelor_AddIn_Export_EExportScriptResult_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Export.EExportScriptResult");

                // add field mapping for ExportApplication.DVSTAHostItems.Export.EFailedEvent, DVSTAHostItems.Export.EFailedEvent, DVSTAHostItems.Export.EFailedEvent, Zendelor.AddIn.Export.EFailedEvent, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Export_EFailedEvent_DVSTAHostItems_Export_EFailedEvent_Zendelor_AddIn_Export_EFailedEvent_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Export.EFailedEvent);
                // Same pattern for Zendelor.AddIn.Export.EFailedEvent. Across all blocks, the only
                // parts that vary are the generic argument, the typeof and the name after the
                // fixed prefix.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Export_EFailedEvent_DVSTAHostItems_Export_EFailedEvent_Zendelor_AddIn_Export_EFailedEvent_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Export.EFailedEvent>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Export.EFailedEvent", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Export_EFailedEvent_DVSTAHostItems_Export_EFailedEvent_Zendelor_AddIn_Export_EFailedEvent_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Export_EFailedEvent_DVSTAHostItems_Export_EFailedEvent_Zendelor_AddIn_Export_EFailedEvent_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Export.EFailedEvent");

                // add field mapping for VerifyApplication.DVSTAHostItems.Verify.DBDialogConfig, DVSTAHostItems.Verify.DBDialogConfig, DVSTAHostItems.Verify.DBDialogConfig, Zendelor.AddIn.Verify.DBDialogConfig, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogConfig_DVSTAHostItems_Verify_DBDialogConfig_Zendelor_AddIn_Verify_DBDialogConfig_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Verify.DBDialogConfig);
                // The Verify namespace types start here: DBDialogConfig, then DBDialogColumn and
                // DBDialogColumnList, with the XClassify Classifier registered between them. Their
                // order has no effect on lookups, since each Add writes a separate key.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogConfig_DVSTAHostItems_Verify_DBDialogConfig_Zendelor_AddIn_Verify_DBDialogConfig_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Verify.DBDialogConfig>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogConfig", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogConfig_DVSTAHostItems_Verify_DBDialogConfig_Zendelor_AddIn_Verify_DBDialogConfig_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogConfig_DVSTAHostItems_Verify_DBDialogConfig_Zendelor_AddIn_Verify_DBDialogConfig_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogConfig");

                // add field mapping for VerifyApplication.DVSTAHostItems.XClassify.Classifier, DVSTAHostItems.Classify.Classifier, DVSTAHostItems.XClassify.Classifier, Zendelor.AddIn.XClassify.Classifier, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_XClassify_Classifier_DVSTAHostItems_XClassify_Classifier_Zendelor_AddIn_XClassify_Classifier_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.XClassify.Classifier);
                // Both the typeof and the key use Zendelor.AddIn.XClassify.Classifier. A lookup
                // under any other spelling of that namespace finds no entry from this block.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_XClassify_Classifier_DVSTAHostItems_XClassify_Classifier_Zendelor_AddIn_XClassify_Classifier_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.XClassify.Classifier>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.XClassify.Classifier", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_XClassify_Classifier_DVSTAHostItems_XClassify_Classifier_Zendelor_AddIn_XClassify_Classifier_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_XClassify_Classifier_DVSTAHostItems_XClassify_Classifier_Zendelor_AddIn_XClassify_Classifier_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.XClassify.Classifier");

                // add field mapping for VerifyApplication.DVSTAHostItems.Verify.DBDialogColumn, DVSTAHostItems.Verify.DBDialogColumn, DVSTAHostItems.Verify.DBDialogColumn, Zendelor.AddIn.Verify.DBDialogColumn, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogColumn_DVSTAHostItems_Verify_DBDialogColumn_Zendelor_AddIn_Verify_DBDialogColumn_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Verify.DBDialogColumn);
                // Example of a lookup against this block: asking TypeToCanonicalNameMap for
                // typeof(Zendelor.AddIn.Verify.DBDialogColumn) yields "DVSTAHostItems,
                // Zendelor.AddIn.Verify.DBDialogColumn". Asking CanonicalNameToTypeMap for that
                // string then yields NonProxiableType<Zendelor.AddIn.Verify.DBDialogColumn>.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogColumn_DVSTAHostItems_Verify_DBDialogColumn_Zendelor_AddIn_Verify_DBDialogColumn_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Verify.DBDialogColumn>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumn", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogColumn_DVSTAHostItems_Verify_DBDialogColumn_Zendelor_AddIn_Verify_DBDialogColumn_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Verify_DBDialogColumn_DVSTAHostItems_Verify_DBDialogColumn_Zendelor_AddIn_Verify_DBDialogColumn_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumn");

                // add field mapping for VerifyApplication.DVSTAHostItems.Verify.DBDialogColumnList, DVSTAHostItems.Verify.BatchList, DVSTAHostItems.Verify.DBDialogColumnList, Zendelor.AddIn.Verify.DBDialogColumnList, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_Verify_BatchList_DVSTAHostItems_Verify_DBDialogColumnList_Zendelor_AddIn_Verify_DBDialogColumnList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.Verify.DBDialogColumnList);
                // Despite the Verify_BatchList segment in these local names, this block registers
                // Zendelor.AddIn.Verify.DBDialogColumnList. The wrapper, the key and the reverse
                // entry all refer to that type.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Verify_BatchList_DVSTAHostItems_Verify_DBDialogColumnList_Zendelor_AddIn_Verify_DBDialogColumnList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.Verify.DBDialogColumnList>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumnList", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_Verify_BatchList_DVSTAHostItems_Verify_DBDialogColumnList_Zendelor_AddIn_Verify_DBDialogColumnList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_Verify_BatchList_DVSTAHostItems_Verify_DBDialogColumnList_Zendelor_AddIn_Verify_DBDialogColumnList_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumnList");

                // add field mapping for VerifyApplication.DVSTAHostItems.DCAT.EDBSearchMode, DVSTAHostItems.DCAT.EDBSearchMode, DVSTAHostItems.DCAT.EDBSearchMode, Zendelor.AddIn.DCAT.EDBSearchMode, Version=1.0.0.0, Culture=neutral, PublicKeyToken=c81b644c63ed4a2f, processorArchitecture=x86
                Type type_DVSTAHostItemsApplication_DVSTAHostItems_DCAT_EDBSearchMode_DVSTAHostItems_DCAT_EDBSearchMode_Zendelor_AddIn_DCAT_EDBSearchMode_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(global::Zendelor.AddIn.DCAT.EDBSearchMode);
                // This is the last registration, and afterwards this method has added eighteen
                // entries to each of the two maps. TypeAliasMap is not touched here; TIMUtils
                // fills it from the second manager's alias map, skipping keys that already exist.
                Type proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DCAT_EDBSearchMode_DVSTAHostItems_DCAT_EDBSearchMode_Zendelor_AddIn_DCAT_EDBSearchMode_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86 = typeof(NonProxiableType<global::Zendelor.AddIn.DCAT.EDBSearchMode>);
                m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.DCAT.EDBSearchMode", proxyType_DVSTAHostItemsApplication_DVSTAHostItems_DCAT_EDBSearchMode_DVSTAHostItems_DCAT_EDBSearchMode_Zendelor_AddIn_DCAT_EDBSearchMode_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86);
                m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(type_DVSTAHostItemsApplication_DVSTAHostItems_DCAT_EDBSearchMode_DVSTAHostItems_DCAT_EDBSearchMode_Zendelor_AddIn_DCAT_EDBSearchMode_Version_1_0_0_0_Culture_neutral_PublicKeyToken_c81b644c63ed4a2f_processorArchitecture_x86, "DVSTAHostItems, Zendelor.AddIn.DCAT.EDBSearchMode");
            }

            // The cached reference is returned whether or not this call built the manager, so all
            // callers share one object. A caller that adds entries, as TIMUtils does, changes what
            // every later caller receives.
            return m_TypeInfrastructureManager;
        }
    }
}
