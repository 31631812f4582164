using Zendelor.DCID.Interop;
using BRAROZO.X4D.Design2.OMR;
using BRAROZO.X4D.Design2.Utilities;
using BRAROZO.X4D.PEXParameters.Relations;
using BRAROZO.X4D.Serializer;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;

namespace BRAROZO.X4D.Design2.CID_Helper
{
    public partial class CID_Helper
    {
        #region enums

        /// <summary>
        /// Values of the method type.
        /// </summary>
        public enum Methodtype
        {
            None,
            Anchorpoints,
            Textpoints
        };

        #endregion enums

        #region private/public methods

        #region CreateNewCidObjects: Document, DocumentTemplate, Page, PageType

        /// <summary>
        /// Add a page to document structure.
        /// </summary>
        /// <param name="document">Interface 'IDocument'</param>
        /// <param name="pageName">name of page</param>
        public static void AddPageToDocument(IDocument document, string pageName)
        {
            try
            {
                document.AddPage(pageName);
            }
            catch (Exception e)
            {
                safeTraceStatic("AddPageToDocument(IDocument, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// Create document and document template structure in CID with given parameters: list of page names
        /// </summary>
        /// <param name="document">Interface 'IDocument'</param>
        /// <param name="pageNameList">list of page names</param>
        public static void CreateDocumentStructureInCid(IDocument document, List<string> pageNameList)
        {
            try
            {
                int newPartsIndex;

                //part: "first page"
                foreach (object o in pageNameList)
                {
                    // The cast throws if the list holds null, and that is caught and traced; parts
                    // created before the failure stay in place.
                    string pageName = (string)o;
                    // Each new part is created at position Count - 1, so it goes in before the
                    // last existing part rather than after it.
                    newPartsIndex = document.Parts.Create(document.Parts.Count - 1);
                    // Every listed page becomes a part of its own that must occur exactly once, in
                    // the order of the list.
                    IPageLink pl = document.Parts[newPartsIndex].Add(pageName);
                    pl.MinOccurrences = 1;
                    pl.MaxOccurrences = 1;
                }
                // A last part is added whose AttachmentEnd is set to "NextDoc"; it is created
                // after all page parts.
                newPartsIndex = document.Parts.Create(document.Parts.Count - 1);
                document.Parts[newPartsIndex].AttachmentEnd = "NextDoc";
            }
            catch (Exception e)
            {
                safeTraceStatic("CreateDocumentStructureInCid(IDocument, List<string>)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// Create a new document in CID with given parameters.
        /// </summary>
        /// <param name="cid">Interface 'CID'</param>
        /// <param name="documentName">names of document and corresponting document template</param>
        /// <param name="documentTemplateName">name of document template</param>
        public static void CreateNewDocumentInCid(CID cid, string documentName, string documentTemplateName)
        {
            try
            {
                if (string.IsNullOrEmpty(documentName))
                {
                    throw new Exception("DocumentName is null or empty");
                }
                if (string.IsNullOrEmpty(documentTemplateName))
                {
                    throw new Exception("DocumentTemplateName is null or empty");
                }
                cid.Documents.Create(documentName, documentTemplateName);
            }
            catch (Exception e)
            {
                safeTraceStatic("CreateNewDocumentInCid(CID, string, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// Create a new document template in CID with given parameters.
        /// </summary>
        /// <param name="cid">Interface 'CID'</param>
        /// <param name="documentTemplateName">name of document template</param>
        public static void CreateNewDocumentTemplateInCid(CID cid, string documentTemplateName)
        {
            try
            {
                if (string.IsNullOrEmpty(documentTemplateName))
                {
                    throw new Exception("DocumentTemplateName is null or empty");
                }
                cid.DocumentTemplates.Create(documentTemplateName);
            }
            catch (Exception e)
            {
                safeTraceStatic("CreateNewDocumentTemplateInCid(CID, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// Create a new page in CID with given parameters.
        /// </summary>
        /// <param name="cid">Interface 'CID'</param>
        /// <param name="pageName">name of page</param>
        /// <param name="pageTypeName">name of corresponding page type</param>
        /// <param name="documentTemplateName">name of corresponding document template</param>
        /// <param name="documentName">name of corresponding document</param>
        public static void CreateNewPageInCid(CID cid, string pageName, string pageTypeName, string documentTemplateName, string documentName)
        {
            try
            {
                if (string.IsNullOrEmpty(pageName))
                {
                    throw new Exception("PageName is null or empty");
                }
                if (string.IsNullOrEmpty(pageTypeName))
                {
                    throw new Exception("PageTypeName is null or empty");
                }
                if (string.IsNullOrEmpty(documentTemplateName))
                {
                    throw new Exception("DocumentTemplateName is null or empty");
                }
                if (string.IsNullOrEmpty(documentName))
                {
                    throw new Exception("DocumentName is null or empty");
                }
                // An existing page is left as it is and is not added to the document a second
                // time.
                if (!cid.Pages.get_ItemExists(pageName))
                {
                    IPage newPage = cid.Pages.Create(pageName, pageTypeName, documentTemplateName);
                    // The page is added to the document by the name the engine returns, which may
                    // differ from the name that was requested.
                    cid.Documents[documentName].AddPage(newPage.Name);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("CreateNewPageInCid(CID, string, string, string, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// Create a new page type in CID with given parameters.
        /// </summary>
        /// <param name="cid">Interface 'CID'</param>
        /// <param name="pageTypeName">name of page type</param>
        public static void CreateNewPageTypeInCid(CID cid, string pageTypeName)
        {
            try
            {
                if (string.IsNullOrEmpty(pageTypeName))
                {
                    throw new Exception("PageTypeName is null or empty");
                }
                // The page type indexer is used as an existence test, and only a missing page type
                // is created.
                if (!cid.PageTypes[pageTypeName])
                {
                    cid.PageTypes.Create(pageTypeName, EFeatureType.ciFeaturesNone);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("CreateNewPageTypeInCid(CID, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// The created page name is based on the class name.
        /// E.g.: "ClassName_PageType_PageIndex"
        /// </summary>
        /// <param name="className">This is the name of the class, e.g. "Einzahlungsschein"</param>
        /// <param name="pageIndex">The variable 'pageIndex' is the index of the page starting at index 0</param>
        /// <returns>The variable 'pageName' is the page name that is created</returns>
        public static string CreatePageName(string className, int pageIndex)
        {
            string pageName;
            try
            {
                if (string.IsNullOrEmpty(className))
                {
                    throw new Exception("ClassName is null or empty");
                }
                // The page name is built the same way as the page type name, so a page and its
                // page type share one name.
                pageName = CreatePageTypeName(className, pageIndex);
            }
            catch (Exception e)
            {
                safeTraceStatic("CreatePageName(string, int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return pageName;
        }

        /// <summary>
        /// The created page type name is based on the class name.
        /// E.g.: "ClassName_PageType_PageIndex"
        /// </summary>
        /// <param name="className">This is the name of the class, e.g. "Einzahlungsschein"</param>
        /// <param name="pageIndex">The variable 'pageIndex' is the index of the page starting at index 0</param>
        /// <returns>The variable 'pageTypeName' is the page type name that is created</returns>
        public static string CreatePageTypeName(string className, int pageIndex)
        {
            string pageTypeName;
            try
            {
                if (string.IsNullOrEmpty(className))
                {
                    throw new Exception("ClassName is null or empty");
                }
                // The index is 0-based but the name carries it 1-based, e.g. ("Invoice", 0) gives
                // "Invoice_PageType_1". GetPage_PageIndex reverses this.
                pageTypeName = className + "_PageType_" + (pageIndex + 1).ToString();
            }
            catch (Exception e)
            {
                safeTraceStatic("CreatePageTypeName(string, int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return pageTypeName;
        }

        #endregion CreateNewCidObjects: Document, DocumentTemplate, Page, PageType

        #region DeleteCidObjects: Document, DocumentTemplate, Page, PageType, Regions, Region

        #region deletes region CustomNode keys in page

        public static void DeleteAdditionalDesignPageInCid(IPage page, int classID, int documentID, int imageIndex)
        {
        }

        public static void DeleteReferenceDesignPageInCid(IPage page, int classID, int documentID, int imageIndex)
        {
        }

        #endregion deletes region CustomNode keys in page

        #region delete document

        /// <summary>
        /// This method deletes the given document defined by the parameter 'documentName'.
        /// </summary>
        /// <param name="cid">The variabel 'cid' is the interface CID.</param>
        /// <param name="documentName">The variable 'documentName' is the name of the document that should be deleted.</param>
        public static void DeleteDocumentInCid(CID cid, string documentName)
        {
            try
            {
                if (string.IsNullOrEmpty(documentName))
                {
                    throw new Exception("DocumentName is null or empty");
                }
                IDocuments documents = cid.Documents;
                if (documents.get_ItemExists(documentName))
                {
                    documents.Remove(documentName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteDocumentInCid(CID, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete document

        #region delete document template

        /// <summary>
        /// This method deletes the given document template defined by the parameter 'documentTemplateName'.
        /// </summary>
        /// <param name="cid">The variabel 'cid' is the interface CID.</param>
        /// <param name="documentTemplateName">The variable 'documentTemplateName' is the name of the document template that should be deleted.</param>
        public static void DeleteDocumentTemplateInCid(CID cid, string documentTemplateName)
        {
            try
            {
                if (string.IsNullOrEmpty(documentTemplateName))
                {
                    throw new Exception("DocumentTemplateName is null or empty");
                }
                IDocumentTemplates documentTemplates = cid.DocumentTemplates;
                if (documentTemplates.get_ItemExists(documentTemplateName))
                {
                    documentTemplates.Remove(documentTemplateName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteDocumentTemplateInCid(CID, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete document template

        #region delete group zone

        /// <summary>
        /// This methods delete the whole group zone defined by given group zone 'groupZone', the single zone are deleted as well.
        /// </summary>
        /// <param name="cid">The variabel 'cid' is the interface CID.</param>
        /// <param name="pageName">The variable 'pageName' is the name of the page the group zone is on.</param>
        /// <param name="groupZone">The variable "groupZone" is the instance of the class 'OMR.GroupZone'.</param>
        /// <param name="projectRootPath">The variable 'projectRootPath' is the project root path, where the reference images are stored.</param>
        public static void DeleteGroupZoneInCid(CID cid, string pageName, GroupZone groupZone, string projectRootPath)
        {
            try
            {
                if (string.IsNullOrEmpty(pageName))
                {
                    throw new Exception("PageName is null or empty");
                }
                // The custom node must be read before the region is removed, because the reference
                // image paths are stored in it.
                IPage page = cid.Pages[pageName];
                IDocumentTemplate documentTemplate = page.DocumentTemplate;
                string regionName = groupZone.Name;
                // Reference images go first, then the region on the page, then the region template
                // that shares the group zone's name.
                DeleteSingleZoneReferenceImages(page.Regions[regionName], projectRootPath);
                DeleteRegionInPage(page, regionName);
                DeleteRegionTemplateInCid(cid, documentTemplate, regionName);
                // The result is thrown away, so this call has no effect on what this method does.
                IsDesignObjectOnPage(page);
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteGroupZoneInCid(CID, string, GroupZone, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete group zone

        #region delete page images

        /// <summary>
        /// This method deletes all page images belonging to the given page.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the interface IPage</param>
        /// <param name="projectRootPath">The variable 'projectRootPath' is the project root path, where the reference images are stored.</param>
        public static void DeletePageImages(IPage page, string projectRootPath)
        {
            byte[] designPageParameterListBuffer;
            DesignPageParameterList designPageParameterList = new DesignPageParameterList();
            DesignPageParameter designPageParameter;
            Zendelor.LibDGraph2.Interop.DGraph designPageParameterListCustomNode = new Zendelor.LibDGraph2.Interop.DGraph();
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                designPageParameterListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)page["DesignPageParameterList"];
                if (designPageParameterListCustomNode == null)
                {
                    return;
                }
                designPageParameterListBuffer = designPageParameterListCustomNode.SaveToBinaryBuffer();
                s.ReadFromBinaryBuffer(designPageParameterList, designPageParameterListBuffer);
                if (designPageParameterList != null && designPageParameterList.Count > 0)
                {
                    String cidImageName;
                    String imageFileTif, imageFilePng;
                    // The entry at position 0 keeps its images in the page type folders; all later
                    // entries use the image folders.
                    designPageParameter = designPageParameterList[0];
                    cidImageName = designPageParameter.CidImageName;
                    imageFileTif = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Original_Pagetypes", cidImageName });
                    imageFilePng = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Rotated_Pagetypes", cidImageName });
                    if (File.Exists(imageFileTif))
                    {
                        File.Delete(imageFileTif);
                    }
                    if (File.Exists(imageFilePng))
                    {
                        File.Delete(imageFilePng);
                    }

                    // The loop starts at 1 because entry 0 was handled above with different
                    // folders.
                    for (int i = 1; i < designPageParameterList.Count; i++)
                    {
                        designPageParameter = designPageParameterList[i];
                        cidImageName = designPageParameter.CidImageName;
                        imageFileTif = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Original_Images", cidImageName });
                        imageFilePng = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Rotated_Images", cidImageName });
                        if (File.Exists(imageFileTif))
                        {
                            File.Delete(imageFileTif);
                        }
                        if (File.Exists(imageFilePng))
                        {
                            File.Delete(imageFilePng);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeletePageImages(IPage, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// This method deletes the given page image belonging to the given page defined by the parameter 'imageIndex'.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the interface IPage.</param>
        /// <param name="projectRootPath">The variable 'projectRootPath' is the project root path, where the reference images are stored.</param>
        /// <param name="imageIndex">The variable 'imageIndex' is the image index of the image that should be deleted.</param>
        public static void DeletePageImages(IPage page, string projectRootPath, int imageIndex)
        {
            byte[] designPageParameterListBuffer;
            DesignPageParameterList designPageParameterList = new DesignPageParameterList();
            DesignPageParameter designPageParameter;
            Zendelor.LibDGraph2.Interop.DGraph designPageParameterListCustomNode = new Zendelor.LibDGraph2.Interop.DGraph();
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                designPageParameterListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)page["DesignPageParameterList"];
                if (designPageParameterListCustomNode == null)
                {
                    return;
                }
                designPageParameterListBuffer = designPageParameterListCustomNode.SaveToBinaryBuffer();
                s.ReadFromBinaryBuffer(designPageParameterList, designPageParameterListBuffer);
                if (designPageParameterList != null && designPageParameterList.Count > 0)
                {
                    designPageParameter = designPageParameterList[0];
                    String cidImageName, imageFileTif, imageFilePng;
                    // Entry 0 is checked first. If it does not match, entries from 1 onward are
                    // searched, and every one that matches has its files deleted.
                    if (designPageParameter.ImageIndex == imageIndex)
                    {
                        cidImageName = designPageParameter.CidImageName;
                        imageFileTif = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Original_Pagetypes", cidImageName });
                        imageFilePng = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Rotated_Pagetypes", cidImageName });
                        if (File.Exists(imageFileTif))
                        {
                            File.Delete(imageFileTif);
                        }
                        if (File.Exists(imageFilePng))
                        {
                            File.Delete(imageFilePng);
                        }
                    }
                    else
                    {
                        for (int i = 1; i < designPageParameterList.Count; i++)
                        {
                            designPageParameter = designPageParameterList[i];
                            if (designPageParameter.ImageIndex == imageIndex)
                            {
                                cidImageName = designPageParameter.CidImageName;
                                imageFileTif = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Original_Images", cidImageName });
                                imageFilePng = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "Rotated_Images", cidImageName });
                                if (File.Exists(imageFileTif))
                                {
                                    File.Delete(imageFileTif);
                                }
                                if (File.Exists(imageFilePng))
                                {
                                    File.Delete(imageFilePng);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeletePageImages(IPage, string, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete page images

        #region delete page

        /// <summary>
        /// This method deletes the given page defined by the parameter 'pageName'.
        /// </summary>
        /// <param name="cid">The variabel 'cid' is the interface CID.</param>
        /// <param name="document">The variable 'document' is interface IDocument, which defines the document, where the page is part of.</param>
        /// <param name="pageName">The variable 'pageName' is the name of the page that should be deleted.</param>
        public static void DeletePageInCid(CID cid, IDocument document, string pageName)
        {
            try
            {
                if (string.IsNullOrEmpty(pageName))
                {
                    throw new Exception("PageName is null or empty");
                }
                // The page is first unlinked from the document and then removed from the engine;
                // each step runs only if the page exists there.
                if (document.Pages.get_ItemExists(pageName))
                {
                    document.RemovePage(pageName);
                }
                if (cid.Pages.get_ItemExists(pageName))
                {
                    cid.Pages.Remove(pageName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeletePageInCid(CID, IDocument, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete page

        #region delete page type

        /// <summary>
        /// This method deletes the given page type defined by the parameter 'pageTypeName'.
        /// </summary>
        /// <param name="cid">The variabel 'cid' is the interface CID.</param>
        /// <param name="pageTypeName">The variable 'pageTypeName' is the name of the page type that should be deleted.</param>
        public static void DeletePageTypeInCid(CID cid, string pageTypeName)
        {
            try
            {
                if (string.IsNullOrEmpty(pageTypeName))
                {
                    throw new Exception("PageTypeName is null or empty");
                }
                if (cid.PageTypes[pageTypeName])
                {
                    cid.PageTypes.Remove(pageTypeName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeletePageTypeInCid(CID, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete page type

        #region delete region on page

        /// <summary>
        /// This method deletes a region on the page.
        /// </summary>
        /// <param name="page">The variable 'page' defines the page.</param>
        /// <param name="regionName">The variable 'regionName' is the region name that should be deleted.</param>
        public static void DeleteRegionInPage(IPage page, string regionName)
        {
            try
            {
                if (string.IsNullOrEmpty(regionName))
                {
                    throw new Exception("NegionName is null or empty");
                }
                if (page.Regions.get_ItemExists(regionName))
                {
                    page.Regions.Remove(regionName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteRegionInPage(IPage, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete region on page

        #region delete region template

        /// <summary>
        /// This method deletes the given region template defined by the parameter 'regionTemplateName'.
        /// </summary>
        /// <param name="cid">The variabel 'cid' is the interface CID.</param>
        /// <param name="documentTemplate">The variable 'documentTemplate' defines the document template.</param>
        /// <param name="regionTemplateName">The variable 'regionTemplateName' is the name of the region template that should be deleted.</param>
        public static void DeleteRegionTemplateInCid(CID cid, IDocumentTemplate documentTemplate, string regionTemplateName)
        {
            try
            {
                if (string.IsNullOrEmpty(regionTemplateName))
                {
                    throw new Exception("RegionTemplateName is null or empty");
                }
                IRegionTemplateLinks regionTemplateLinks = documentTemplate.Regions;
                // The engine's region template is removed only when the document template holds
                // the link.
                if (regionTemplateLinks.get_ItemExists(regionTemplateName))
                {
                    regionTemplateLinks.Remove(regionTemplateName);
                    cid.RegionTemplates.Remove(regionTemplateName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteRegionTemplateInCid(CID, IDocumentTemplate, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete region template

        #region delete single zone

        /// <summary>
        /// This methods deletes a single zone, which is part of a group zone.
        /// </summary>
        /// <param name="cid">The variabel 'cid' is the interface CID.</param>
        /// <param name="pageName">The variable 'pageName' defines the page, where the region is on.</param>
        /// <param name="groupZone">The variabel 'groupZone' is the instance of the class OMR.GroupZone.</param>
        /// <param name="singleZone">The variable 'singleZone' is the single zone that should be deleted.</param>
        /// <returns>True, if the single zone was removed and the number of checks was reduced.</returns>
        public static bool DeleteSingleZoneInCid(CID cid, string pageName, GroupZone groupZone, SingleZone singleZone)
        {
            bool retVal = false;
            try
            {
                if (string.IsNullOrEmpty(pageName))
                {
                    throw new Exception("PageName is null or empty");
                }
                // The reference image is deleted before any list match is found, so it is gone
                // even if the zone is not in the list.
                if (File.Exists(singleZone.ReferenceImagePath))
                {
                    File.Delete(singleZone.ReferenceImagePath);
                }
                for (int i = 0; i < groupZone.SingleZoneList.Count; i++)
                {
                    SingleZone singleZoneTemp = groupZone.SingleZoneList[i];
                    // A match needs the same name, bounding box and group zone name; only the
                    // first match is removed.
                    if (singleZone.Name == singleZoneTemp.Name && singleZone.BoundingBox == singleZoneTemp.BoundingBox && singleZone.GroupZoneName == singleZoneTemp.GroupZoneName)
                    {
                        groupZone.SingleZoneList.RemoveAt(i);
                        // NumberSingleZones is reduced by hand and is not recomputed from the
                        // list, so the two must stay in step.
                        --groupZone.NumberSingleZones;
                        // NumberOfChecks is capped at the new list size, e.g. 3 checks with 2
                        // zones left becomes 2. Only this capping makes the method return true.
                        if (groupZone.NumberOfChecks > groupZone.SingleZoneList.Count)
                        {
                            groupZone.NumberOfChecks = groupZone.SingleZoneList.Count;
                            retVal = true;
                        }
                        break;
                    }
                }
                IPage page = cid.Pages[pageName];
                string regionName = groupZone.Name;
                // The changed group zone is written back to the region even when no zone was
                // removed.
                UpdateGroupZoneInRegionCustomNode(page.Regions[regionName], groupZone);
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteSingleZoneInCid(CID, string, GroupZone, SingleZone)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return retVal;
        }

        #endregion delete single zone

        #region delete single zone reference images

        /// <summary>
        /// This method deletes all references images of the page.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the interface IPage.</param>
        /// <param name="projectRootPath">The variable 'projectRootPath' is the project root path, where the reference images are stored.</param>
        public static void DeleteSingleZoneReferenceImages(IPage page, string projectRootPath)
        {
            try
            {
                if (string.IsNullOrEmpty(projectRootPath))
                {
                    throw new Exception("ProjectRootPath is null or empty");
                }
                GroupZone groupZone;
                int imageIndex;
                SingleZone singleZone;
                SingleZoneList singleZoneList;
                string imageDirPointLevel, imageDirImageIndexLevel, imageDirPageNameLevel, imageFilePath;
                foreach (IRegion region in page.Regions)
                {
                    if (region.RegionType == ERegionType.ciCheckBoxGroup)
                    {
                        groupZone = GetGroupZoneFromRegionCustomNode(region);
                        if (groupZone != null)
                        {
                            imageIndex = groupZone.ImageIndex;
                            singleZoneList = groupZone.SingleZoneList;
                            foreach (SingleZone s in singleZoneList)
                            {
                                singleZone = s;
                                imageFilePath = singleZone.ReferenceImagePath;
                                // The folder cleanup runs only for zones whose image file exists,
                                // so empty folders stay when no file was deleted.
                                if (File.Exists(imageFilePath))
                                {
                                    File.Delete(imageFilePath);

                                    // Folders are removed from the deepest level up (group zone,
                                    // then image index, then page), and each only if it is empty,
                                    // so a parent can go once its last child is gone.
                                    imageDirPointLevel = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", page.Name, "ImageIndex_" + imageIndex.ToString(), singleZone.GroupZoneName });
                                    if (Directory.Exists(imageDirPointLevel) && Directory.GetDirectories(imageDirPointLevel).Length == 0 && Directory.GetFiles(imageDirPointLevel).Length == 0)
                                    {
                                        Directory.Delete(imageDirPointLevel);
                                    }

                                    imageDirImageIndexLevel = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", page.Name, "ImageIndex_" + imageIndex.ToString() });
                                    if (Directory.Exists(imageDirImageIndexLevel) && Directory.GetDirectories(imageDirImageIndexLevel).Length == 0 && Directory.GetFiles(imageDirImageIndexLevel).Length == 0)
                                    {
                                        Directory.Delete(imageDirImageIndexLevel);
                                    }

                                    imageDirPageNameLevel = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", page.Name });
                                    if (Directory.Exists(imageDirPageNameLevel) && Directory.GetDirectories(imageDirPageNameLevel).Length == 0 && Directory.GetFiles(imageDirPageNameLevel).Length == 0)
                                    {
                                        Directory.Delete(imageDirPageNameLevel);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteSingleZoneReferenceImages(IPage, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// This method deletes all references images of the region.
        /// </summary>
        /// <param name="region">The variable 'region' is the instance of the interface IRegion.</param>
        /// <param name="projectRootPath">The variable 'projectRootPath' is the project root path, where the reference images are stored.</param>
        public static void DeleteSingleZoneReferenceImages(IRegion region, string projectRootPath)
        {
            try
            {
                if (string.IsNullOrEmpty(projectRootPath))
                {
                    throw new Exception("ProjectRootPath is null or empty");
                }
                if (region.RegionType == ERegionType.ciCheckBoxGroup)
                {
                    GroupZone groupZone = GetGroupZoneFromRegionCustomNode(region);
                    if (groupZone != null)
                    {
                        int imageIndex = groupZone.ImageIndex;
                        SingleZone singleZone;
                        SingleZoneList singleZoneList = groupZone.SingleZoneList;
                        string imageDirPointLevel, imageDirImageIndexLevel, imageDirPageNameLevel, imageFilePath;
                        for (int i = 0; i < singleZoneList.Count; ++i)
                        {
                            singleZone = singleZoneList[i];
                            imageFilePath = singleZone.ReferenceImagePath;
                            if (File.Exists(imageFilePath))
                            {
                                File.Delete(imageFilePath);

                                imageDirPointLevel = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", region.Page.Name, "ImageIndex_" + imageIndex.ToString(), singleZone.GroupZoneName });
                                if (Directory.Exists(imageDirPointLevel) && Directory.GetDirectories(imageDirPointLevel).Length == 0 && Directory.GetFiles(imageDirPointLevel).Length == 0)
                                {
                                    Directory.Delete(imageDirPointLevel);
                                }

                                imageDirImageIndexLevel = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", region.Page.Name, "ImageIndex_" + imageIndex.ToString() });
                                if (Directory.Exists(imageDirImageIndexLevel) && Directory.GetDirectories(imageDirImageIndexLevel).Length == 0 && Directory.GetFiles(imageDirImageIndexLevel).Length == 0)
                                {
                                    Directory.Delete(imageDirImageIndexLevel);
                                }

                                imageDirPageNameLevel = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", region.Page.Name });
                                if (Directory.Exists(imageDirPageNameLevel) && Directory.GetDirectories(imageDirPageNameLevel).Length == 0 && Directory.GetFiles(imageDirPageNameLevel).Length == 0)
                                {
                                    Directory.Delete(imageDirPageNameLevel);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("DeleteSingleZoneReferenceImages(IRegion, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion delete single zone reference images

        #endregion DeleteCidObjects: Document, DocumentTemplate, Page, PageType, Regions, Region

        #region GetCidObjects: Document, DocumentTemplate, Page, PageType, CustomNodes, Design and Reference Page Parameters, Single Zones, etc.

        /// <summary>
        /// Gets the DesignPageParameterList from the custom node, which is part of the page.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the interface IPage.</param>
        /// <returns>The design page parameter list, or null if the page has none.</returns>
        public static DesignPageParameterList GetDesignPageParameterList(IPage page)
        {
            byte[] designPageParameterListBuffer;
            Zendelor.LibDGraph2.Interop.DGraph designPageParameterListCustomNode;
            DesignPageParameterList designPageParameterList = null;
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                designPageParameterListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)page["DesignPageParameterList"];
                if (designPageParameterListCustomNode != null)
                {
                    designPageParameterListBuffer = designPageParameterListCustomNode.SaveToBinaryBuffer();
                    designPageParameterList = new DesignPageParameterList();
                    s.ReadFromBinaryBuffer(designPageParameterList, designPageParameterListBuffer);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("GetDesignPageParameterList(IPage)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return designPageParameterList;
        }

        /// <summary>
        /// This method reads the group zone from the custom node of the given region.
        /// </summary>
        /// <param name="region">The variable 'region' is the instance of the interface IRegion.</param>
        /// <returns>The group zone, or null if the region holds none.</returns>
        public static GroupZone GetGroupZoneFromRegionCustomNode(IRegion region)
        {
            byte[] groupZoneBuffer;
            GroupZone groupZone = new GroupZone();
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                Zendelor.LibDGraph2.Interop.DGraph groupZoneCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)region["GroupZone"];
                // A missing node is turned into an exception so it is traced; callers only ever
                // see null.
                if (groupZoneCustomNode == null)
                {
                    throw new Exception("CustomNode contains no GroupZone");
                }
                groupZoneBuffer = groupZoneCustomNode.SaveToBinaryBuffer();
                s.ReadFromBinaryBuffer(groupZone, groupZoneBuffer);
            }
            catch (Exception e)
            {
                safeTraceStatic("GetGroupZoneFromRegionCustomNode(IRegion)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return groupZone;
        }

        /// <summary>
        /// This method collects the group zones of all check box group regions on the given page.
        /// </summary>
        /// <param name="cid">The variable 'cid' is the interface CID.</param>
        /// <param name="pageName">The variable 'pageName' is the name of the page.</param>
        /// <returns>New object 'GroupZoneList'.</returns>
        public static GroupZoneList GetGroupZoneListFromPageRegions(CID cid, string pageName)
        {
            GroupZone groupZone;
            GroupZoneList groupZoneList = new GroupZoneList();
            try
            {
                if (string.IsNullOrEmpty(pageName))
                {
                    throw new Exception("PageName is null or empty");
                }
                if (!cid.Pages.get_ItemExists(pageName))
                {
                    // A missing page returns null, not an empty list, so callers must handle both.
                    return null;
                }
                foreach (IRegion region in cid.Pages[pageName].Regions)
                {
                    string regionName = region.Name;
                    if (region.RegionType == ERegionType.ciCheckBoxGroup)
                    {
                        groupZone = GetGroupZoneFromRegionCustomNode(region);
                        if (groupZone != null)
                        {
                            groupZoneList.Add(groupZone);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("GetGroupZoneListFromPageRegions(CID, string)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return groupZoneList;
        }

        /// <summary>
        /// This method gets the image index from the page.
        /// This method is needed to design on the right page and to test the right page.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the interface IPage.</param>
        /// <param name="classID">The variable 'classID' is the class id.</param>
        /// <param name="documentID">The variable 'documentID' is the document id.</param>
        /// <returns>The variable 'imageIndex' is the image index.</returns>
        public static int GetImageIndexFromPage(IPage page, int classID, int documentID)
        {
            bool retVal = false;
            byte[] designPageParameterListBuffer;
            DesignPageParameter designPageParameter = new DesignPageParameter();
            DesignPageParameterList designPageParameterList = new DesignPageParameterList();
            Zendelor.LibDGraph2.Interop.DGraph designPageParameterListCustomNode = new Zendelor.LibDGraph2.Interop.DGraph();
            int imageIndex = -1;
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                designPageParameterListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)page["DesignPageParameterList"];
                if (designPageParameterListCustomNode == null)
                {
                    return -1;
                }
                designPageParameterListBuffer = designPageParameterListCustomNode.SaveToBinaryBuffer();
                s.ReadFromBinaryBuffer(designPageParameterList, designPageParameterListBuffer);
                if (designPageParameterList.Count == 0)
                {
                    // An empty list and a missing custom node both give -1; callers cannot tell
                    // these cases apart.
                    imageIndex = -1;
                }
                else if (designPageParameterList.Count == 1)
                {
                    designPageParameter = designPageParameterList[0];
                    if (designPageParameter.ClassID == classID && designPageParameter.DocumentID == documentID)
                    {
                        imageIndex = designPageParameter.ImageIndex;
                    }
                    else
                    {
                        // A single entry that does not match still yields 0, so callers get a
                        // usable index for a page designed for another class.
                        imageIndex = 0;
                    }
                }
                else
                {
                    retVal = false;
                    for (int i = 0; i < designPageParameterList.Count; i++)
                    {
                        designPageParameter = designPageParameterList[i];
                        if (designPageParameter.ClassID == classID && designPageParameter.DocumentID == documentID)
                        {
                            imageIndex = designPageParameter.ImageIndex;
                            retVal = true;
                            break;
                        }
                    }
                    if (!retVal)
                    {
                        // With several entries and no match, the last entry's position is
                        // returned, not an image index read from an entry.
                        imageIndex = designPageParameterList.Count - 1;
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("GetImageIndexFromPage(IPage, int, int)", "exception occurs\r\n" + e.ToString());
                return -1;
            }
            return imageIndex;
        }

        /// <summary>
        /// This method computes the page index from the page name. It is necessary, because the page name has the suffix _PageType_<PageIndex>.
        /// </summary>
        /// <param name="pageName">The variable 'pageName' is the name of the page.</param>
        /// <returns>The computed page index.</returns>
        public static int GetPage_PageIndex(string pageName)
        {
            int pageIndex;
            try
            {
                if (string.IsNullOrEmpty(pageName))
                {
                    throw new Exception("PageName is null or empty");
                }
                string[] splittedPageName = pageName.Split(new char[] { '_' });
                // The last underscore-separated token is read as a 1-based number and shifted to
                // 0-based, e.g. "Invoice_PageType_3" gives 2. A non-numeric or out-of-range suffix
                // throws and is turned into -1.
                pageIndex = Convert.ToInt16(splittedPageName[splittedPageName.Length - 1]) - 1;
            }
            catch (Exception e)
            {
                safeTraceStatic("GetPage_PageIndex(string)", "exception occurs\r\n" + e.ToString());
                return -1;
            }
            return pageIndex;
        }

        public static ScalingOffsetParameters GetScalingOffsetParametersFromImage(CID cid, string pageName)
        {
            ScalingOffsetParameters scalingOffsetParameters = new ScalingOffsetParameters();
            try
            {
                if (cid.Pages.get_ItemExists(pageName))
                {
                    return new ScalingOffsetParameters();
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("GetScalingOffsetParametersFromImage(CID, string)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return scalingOffsetParameters;
        }

        /// <summary>
        /// This method gets the single zone with the given name from the custom node of the given region.
        /// </summary>
        /// <param name="region">The variable 'region' is the instance of the interface IRegion.</param>
        /// <param name="singleZoneName">The variable 'singleZoneName' is the name of the single zone.</param>
        /// <returns>The single zone, or null if it cannot be read.</returns>
        public static SingleZone GetSingleZoneFromRegionCustomNode(IRegion region, string singleZoneName)
        {
            byte[] groupZoneListBuffer;
            Zendelor.LibDGraph2.Interop.DGraph groupZoneListCustomNode = null;
            GroupZone groupZone = new GroupZone();
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            SingleZone singleZone;
            try
            {
                groupZoneListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)region["GroupZone"];
                if (groupZoneListCustomNode == null)
                {
                    return null;
                }
                groupZoneListBuffer = groupZoneListCustomNode.SaveToBinaryBuffer();
                s.ReadFromBinaryBuffer(groupZone, groupZoneListBuffer);
                // Zones are looked up by name; what a missing name gives depends on the
                // SingleZoneList indexer.
                singleZone = groupZone.SingleZoneList[singleZoneName];
            }
            catch (Exception e)
            {
                safeTraceStatic("GetSingleZoneFromRegionCustomNode(IRegion, string)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return singleZone;
        }

        #endregion GetCidObjects: Document, DocumentTemplate, Page, PageType, CustomNodes, Design and Reference Page Parameters, Single Zones, etc.

        #region IsCidObjects: Page, Design and Reference Page Parameters, Region, etc.

        /// <summary>
        /// This method checks, if the class was desgined on a page of the active document.
        /// </summary>
        /// <param name="cid">The variable 'cid' is the interface CID.</param>
        /// <param name="className">The variable 'className' is the name of the class.</param>
        /// <param name="classID">The variable 'classID' is the class id of the class.</param>
        /// <param name="documentID">The variable 'documentID' is the document id of the class.</param>
        /// <returns>True or False.</returns>
        public static bool IsDesignOnDocument(CID cid, string className, int classID, int documentID)
        {
            bool retVal = false;
            bool breakBool = false;
            byte[] designPageParameterListBuffer;
            DesignPageParameterList designPageParameterList = new DesignPageParameterList();
            Zendelor.LibDGraph2.Interop.DGraph designPageParameterListCustomNode;
            IDocument document;
            int classIDTmp, documentIDTmp;
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                if (string.IsNullOrEmpty(className))
                {
                    throw new Exception("ClassName is null or empty");
                }
                document = cid.Documents[className];
                // The indexer result is only checked for null here; a missing document may throw
                // instead, which makes the method return false.
                if (document != null)
                {
                    foreach (IPage page in document.Pages)
                    {
                        designPageParameterListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)page["DesignPageParameterList"];
                        if (designPageParameterListCustomNode != null)
                        {
                            designPageParameterListBuffer = designPageParameterListCustomNode.SaveToBinaryBuffer();
                            // One list object is refilled for every page; whether earlier entries
                            // are cleared depends on ReadFromBinaryBuffer.
                            s.ReadFromBinaryBuffer(designPageParameterList, designPageParameterListBuffer);
                            if (designPageParameterList != null)
                            {
                                for (int i = 0; i < designPageParameterList.Count; i++)
                                {
                                    DesignPageParameter designPageParameter = designPageParameterList[i];

                                    classIDTmp = designPageParameter.ClassID;
                                    documentIDTmp = designPageParameter.DocumentID;

                                    if (classID == classIDTmp && documentID == documentIDTmp)
                                    {
                                        retVal = true;
                                        breakBool = true;
                                        break;
                                    }
                                }
                            }
                        }
                        // This carries the inner match out of the page loop, since the inner break
                        // only leaves the entry loop.
                        if (breakBool)
                        {
                            break;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("IsDesignOnDocument(CID, string, int, int)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return retVal;
        }

        /// <summary>
        /// This method checks, if the class was designed on the given page.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the interface IPage.</param>
        /// <param name="classID">The variable 'classID' is the class id of the class.</param>
        /// <param name="documentID">The variable 'documentID' is the document id of the class.</param>
        /// <returns>True or False.</returns>
        public static bool IsDesignOnPage(IPage page, int classID, int documentID)
        {
            bool retVal = false;
            byte[] designPageParameterListBuffer;
            DesignPageParameterList designPageParameterList = new DesignPageParameterList();
            Zendelor.LibDGraph2.Interop.DGraph designPageParameterListCustomNode;
            int classIDTemp, documentIDTemp;
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                designPageParameterListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)page["DesignPageParameterList"];
                if (designPageParameterListCustomNode != null)
                {
                    designPageParameterListBuffer = designPageParameterListCustomNode.SaveToBinaryBuffer();
                    s.ReadFromBinaryBuffer(designPageParameterList, designPageParameterListBuffer);
                    if (designPageParameterList != null)
                    {
                        for (int i = 0; i < designPageParameterList.Count; i++)
                        {
                            DesignPageParameter designPageParameter = designPageParameterList[i];

                            classIDTemp = designPageParameter.ClassID;
                            documentIDTemp = designPageParameter.DocumentID;

                            if (classID == classIDTemp && documentID == documentIDTemp)
                            {
                                retVal = true;
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("IsDesignOnPage(IPage, int, int)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return retVal;
        }

        /// <summary>
        /// This method checks, if a design is on the page.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the interface IPage.</param>
        /// <returns>True or False.</returns>
        public static bool IsDesignObjectOnPage(IPage page)
        {
            bool retVal = false;
            try
            {
                foreach (IRegion region in page.Regions)
                {
                    if (region.RegionType == ERegionType.ciCheckBoxGroup)
                    {
                        retVal = true;
                        break;
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("IsDesignObjectOnPage(IPage)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return retVal;
        }

        #endregion IsCidObjects: Page, Design and Reference Page Parameters, Region, etc.

        #region RenameCidObjects: Document, DocumentTemplate, Page, PageType

        /// <summary>
        /// This method renames the given document.
        /// </summary>
        /// <param name="document">The variable 'document' is the instance of the Zendelor interface IDocument.</param>
        /// <param name="newName">The variable 'newName' is the name where the document should be renamed to.</param>
        public static void RenameDocumentInCid(IDocument document, string newName)
        {
            try
            {
                if (string.IsNullOrEmpty(newName))
                {
                    throw new Exception("New name is null or empty");
                }
                if (document.Name != newName)
                {
                    document.Rename(newName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("RenameDocumentInCid(IDocument, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// This method renames the given document template defined by the parameter 'documentTemplate'.
        /// </summary>
        /// <param name="documentTemplate">The variable 'documentTemplate' is the instance of the Zendelor interface IDocumentTemplate.</param>
        /// <param name="newName">The variable 'newName' is the name where the document template should be renamed to.</param>
        public static void RenameDocumentTemplateInCid(IDocumentTemplate documentTemplate, string newName)
        {
            try
            {
                if (string.IsNullOrEmpty(newName))
                {
                    throw new Exception("New name is null or empty");
                }
                if (documentTemplate.Name != newName)
                {
                    documentTemplate.Rename(newName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("RenameDocumentTemplateInCid(IDocumentTemplate, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// This method renams the given page defined by the parameter 'page'.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the Zendelor interface IPage.</param>
        /// <param name="newName">The variable 'newName' is the name where the page should be renamed to.</param>
        public static void RenamePageInCid(IPage page, string newName)
        {
            try
            {
                if (string.IsNullOrEmpty(newName))
                {
                    throw new Exception("New name is null or empty");
                }
                if (page.Name != newName)
                {
                    page.Rename(newName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("RenamePageInCid(IPage, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// This method rename the page type given by the parameter 'pageType'.
        /// </summary>
        /// <param name="pageType">The variable 'pageType' is the instance of the Zendelor interface IPageType.</param>
        /// <param name="newName">The variable 'newName' is the name where the page type should be renamed to.</param>
        public static void RenamePageTypeInCid(IPageType pageType, string newName)
        {
            try
            {
                if (string.IsNullOrEmpty(newName))
                {
                    throw new Exception("New name is null or empty");
                }
                if (pageType.Name != newName)
                {
                    pageType.Rename(newName);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("RenamePageTypeInCid(IPageType, string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// This method renames the page type name except its suffix '_PageType_<PageIndex>'.
        /// </summary>
        /// <param name="oldName_PageType_PageIndex">The variable 'oldName_PageType_PageIndex' is the old page name.</param>
        /// <param name="newName">The variable 'newName' is the new page name.</param>
        /// <returns>The new page type name.</returns>
        public static string RenamePageTypeName(string oldName_PageType_PageIndex, string newName)
        {
            bool appendBool = false;
            List<string> strList = new List<string>();
            string stringConcatenated = "";
            try
            {
                if (string.IsNullOrEmpty(oldName_PageType_PageIndex))
                {
                    throw new Exception("Old name is null or empty");
                }
                if (string.IsNullOrEmpty(newName))
                {
                    throw new Exception("New name is null or empty");
                }
                // Everything from the first "PageType" token onward is kept and the old prefix is
                // dropped, e.g. ("Old_Name_PageType_2", "New") gives "New_PageType_2".
                string[] pageTypeSplitted = oldName_PageType_PageIndex.Split(new char[] { '_' });
                for (int i = 0; i < pageTypeSplitted.Length; i++)
                {
                    if (pageTypeSplitted[i] == "PageType")
                    {
                        appendBool = true;
                    }
                    if (appendBool)
                    {
                        strList.Add(pageTypeSplitted[i]);
                    }
                }
                // If the old name has no "PageType" token, the list holds only the new name and
                // the result is just newName.
                strList.Insert(0, newName);
                // The tokens are joined with "_" and no separator follows the last one.
                for (int i = 0; i < strList.Count - 1; i++)
                {
                    stringConcatenated = stringConcatenated + strList[i] + "_";
                }
                stringConcatenated = stringConcatenated + strList[strList.Count - 1];
            }
            catch (Exception e)
            {
                safeTraceStatic("RenamePageTypeName(string, string)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return stringConcatenated;
        }

        /// <summary>
        /// This method renames the page name and the reference images. If the page is renamed the reference images path must be renamed.
        /// </summary>
        /// <param name="page">The variable 'page' is the instance of the Zendelor interface IPage.</param>
        /// <param name="projectRootPath">The variable 'projectRootPath' is the project root path, where the reference images are stored.</param>
        /// <param name="pageName_old">The variable 'pageName_old' is the old page name.</param>
        /// <param name="pageName_new">The variable 'pageName_new' is the new page name.</param>
        public static void RenameSingleZoneReferenceImagesAndPageNameFolder(IPage page, string projectRootPath, string pageName_old, string pageName_new)
        {
            byte[] designPageListBuffer;
            Zendelor.LibDGraph2.Interop.DGraph designPageListCustomNode = null;
            GroupZone groupZone = new GroupZone();
            int imageIndex;
            BRAROZO.X4D.Serializer.Serializer s = new BRAROZO.X4D.Serializer.Serializer();
            try
            {
                if (page == null)
                {
                    throw new Exception("Page is null");
                }
                if (string.IsNullOrEmpty(projectRootPath))
                {
                    throw new Exception("ProjectRootPath is null or empty");
                }
                if (string.IsNullOrEmpty(pageName_old))
                {
                    throw new Exception("PageName_old is null or empty");
                }
                if (string.IsNullOrEmpty(pageName_new))
                {
                    throw new Exception("PageName_new is null or empty");
                }
                SingleZone singleZone;
                SingleZoneList singleZoneList;
                string pageName, pathPageNameOld, pathPageNameNew;
                pageName = pageName_old;
                pathPageNameOld = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", pageName });
                pageName = pageName_new;
                pathPageNameNew = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", pageName });
                // The folder is moved only if it exists and the path actually changes;
                // Directory.Move throws if the target already exists.
                if (Directory.Exists(pathPageNameOld) && (pathPageNameOld != pathPageNameNew))
                {
                    Directory.Move(pathPageNameOld, pathPageNameNew);
                }
                foreach (IRegion region in page.Regions)
                {
                    if (region.RegionType == ERegionType.ciCheckBoxGroup)
                    {
                        designPageListCustomNode = (Zendelor.LibDGraph2.Interop.DGraph)region["GroupZone"];
                        if (designPageListCustomNode != null)
                        {
                            designPageListBuffer = designPageListCustomNode.SaveToBinaryBuffer();
                            // One GroupZone object is reused for all regions, so each read
                            // overwrites it.
                            s.ReadFromBinaryBuffer(groupZone, designPageListBuffer);
                            singleZoneList = groupZone.SingleZoneList;
                            imageIndex = groupZone.ImageIndex;
                            string groupZoneName;
                            for (int i = 0; i < singleZoneList.Count; i++)
                            {
                                singleZone = groupZone.SingleZoneList[i];
                                groupZoneName = singleZone.GroupZoneName;
                                string pathPageNameNew_group_single;
                                // Paths are rebuilt under the new page name as ImageIndex_n/group
                                // name/zone name.tif. Only the in-memory copy changes here;
                                // it is written back to the region after the loop.
                                pathPageNameNew_group_single = FilePathHelper.CombinePaths(new string[] { projectRootPath, "Images", "ReferenceImages", pageName, "ImageIndex_" + imageIndex.ToString(), groupZoneName, singleZone.Name + ".tif" });
                                singleZone.ReferenceImagePath = pathPageNameNew_group_single;
                            }
                            UpdateGroupZoneInRegionCustomNode(region, groupZone);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("RenameSingleZoneReferenceImagesAndPageNameFolder(IPage, string, string, string)", "exception occurs\r\n" + e.ToString());
                return;
            }
            return;
        }

        /// <summary>
        /// This method sets the page type image of the page type.
        /// </summary>
        /// <param name="pageType">The variable 'pageType' is the instance of the Zendelor interface 'IPageType'.</param>
        /// <param name="imagePath">The variable 'imagePath' is the path where the image file is stored. This must be image file.</param>
        /// <param name="pageIndex">The variable 'pageIndex' is the index of the page starting at index zero. The page type image is set by the pageIndex.</param>
        public static void SetPageTypeImage(IPageType pageType, string imagePath, int pageIndex)
        {
            BRAROZO.X4D.Imaging.Image image = new BRAROZO.X4D.Imaging.Image();
            BRAROZO.X4D.Imaging.Images images = new BRAROZO.X4D.Imaging.Images();
            try
            {
                if (pageType == null)
                {
                    throw new Exception("PageType is null");
                }
                if (string.IsNullOrEmpty(imagePath))
                {
                    throw new Exception("ImagePath is null or empty");
                }
                images.ReadFromFile(imagePath);
                // pageIndex is 0-based into the pages of the image file; an index out of range
                // throws and is traced.
                image = (BRAROZO.X4D.Imaging.Image)images.Items[pageIndex];
                // The name uses the 1-based page number, e.g. "scan.tif" at index 0 gives
                // "scan_page_1.tif".
                string fileName = System.IO.Path.GetFileNameWithoutExtension(imagePath) + "_page_" + (pageIndex + 1).ToString() + ".tif";
                pageType.ImageName = fileName;
                pageType.ResolutionX = image.XResolution;
                pageType.ResolutionY = image.YResolution;
            }
            catch (Exception e)
            {
                safeTraceStatic("SetPageTypeImage(IPageType, string, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion RenameCidObjects: Document, DocumentTemplate, Page, PageType

        #region UpdateCidObjects: Document, DocumentTemplate, Page, PageType, Regions, CustomNodes, etc.

        #region update group zone in region custom node

        /// <summary>
        /// This method updates the Custom Node GroupZone, which is attached to the Zendelor attribute of the region.
        /// </summary>
        /// <param name="region">The variable 'region' is the instance of the Zendelor interface 'IRegion'.</param>
        /// <param name="groupZone">The variable 'groupZone' is the the instance of the class OMR.GroupZone.</param>
        public static bool UpdateGroupZoneInCustomNode(IRegion region, GroupZone groupZone)
        {
            try
            {
                if (region == null)
                {
                    throw new Exception("Region is null");
                }
                if (groupZone == null)
                {
                    throw new Exception("GroupZone is null");
                }
                UpdateGroupZoneInRegionCustomNode(region, groupZone);
            }
            catch (Exception e)
            {
                safeTraceStatic("UpdateGroupZoneInCustomNode(IRegion, GroupZone)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return true;
        }

        #endregion update group zone in region custom node

        #region update group zone properties

        /// <summary>
        /// This method updates the bounding box properties of the OMR.GroupZone and attaches the new OMR.GroupZone to the Zendelor interface IRegion.
        /// </summary>
        /// <param name="region">The variable 'region' is the instance of the Zendelor interfance IRegion.</param>
        /// <param name="groupZone">The variable 'groupZone' is the instance of the class OMR.GroupZone.</param>
        public static bool UpdateGroupZoneProperty_BoundingBox(IRegion region, GroupZone groupZone)
        {
            try
            {
                if (region == null)
                {
                    throw new Exception("Region is null");
                }
                if (groupZone == null)
                {
                    throw new Exception("GroupZone is null");
                }

                int left, top, right, bottom;
                int checkGripLeft, checkGripTop, checkGripRight, checkGripBottom;
                int analyzeROILeft, analyzeROITop, analyzeROIRight, analyzeROIBottom;
                left = groupZone.BoundingBox.X;
                top = groupZone.BoundingBox.Y;
                // Width and height become inclusive edge coordinates, e.g. X 10 with Width 5 gives
                // right 14.
                right = groupZone.BoundingBox.X + groupZone.BoundingBox.Width - 1;
                bottom = groupZone.BoundingBox.Y + groupZone.BoundingBox.Height - 1;
                checkGripLeft = groupZone.BoundingBoxInReferenceImage.X;
                checkGripTop = groupZone.BoundingBoxInReferenceImage.Y;
                checkGripRight = groupZone.BoundingBoxInReferenceImage.X + groupZone.BoundingBoxInReferenceImage.Width - 1;
                checkGripBottom = groupZone.BoundingBoxInReferenceImage.Y + groupZone.BoundingBoxInReferenceImage.Height - 1;

                // The analysis area is set to the group zone's box in the reference image, not to
                // its page box.
                analyzeROILeft = checkGripLeft;
                analyzeROITop = checkGripTop;
                analyzeROIRight = checkGripRight;
                analyzeROIBottom = checkGripBottom;

                ICheckBoxGroup checkBoxGroup;
                // The "as" cast gives null for a region that is not a checkbox group, and the next
                // line then throws; that is caught and the method returns false.
                checkBoxGroup = region.RegionParameter as ICheckBoxGroup;
                checkBoxGroup.BoundingBox.SetCoordinates(left, top, right, bottom);
                checkBoxGroup.AnalyzeROI.SetCoordinates(analyzeROILeft, analyzeROITop, analyzeROIRight, analyzeROIBottom);
                // The custom node and region relations are updated only after the engine
                // coordinates are set; a failure part way leaves the earlier steps applied.
                UpdateGroupZoneInRegionCustomNode(region, groupZone);
                UpdateRegionRelations_SourceBBox(region, groupZone);
            }
            catch (Exception e)
            {
                safeTraceStatic("UpdateGroupZoneProperty_BoundingBox(IRegion, GroupZone)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return true;
        }

        /// <summary>
        /// This method updates the 'Name' property of the OMR.GroupZone and attaches the new OMR.GroupZone to the Zendelor interface IRegion.
        /// As well it updated the name of the corresponding region and the region relations.
        /// </summary>
        /// <param name="region">The variable 'region' is the instance of the Zendelor interfance IRegion.</param>
        /// <param name="groupZone">The variable 'groupZone' is the instance of the class OMR.GroupZone.</param>
        public static bool UpdateGroupZoneProperty_Name(IRegion region, GroupZone groupZone)
        {
            try
            {
                if (region == null)
                {
                    throw new Exception("Region is null");
                }
                if (groupZone == null)
                {
                    throw new Exception("GroupZone is null");
                }
                string name;
                name = groupZone.Name;
                // The region and its template are renamed first, then the custom node and
                // relations follow, so all of them carry the new name.
                if (!string.Equals(region.Name, name))
                {
                    region.Rename(name);
                    region.Template.Rename(name);
                    UpdateGroupZoneInRegionCustomNode(region, groupZone);
                    UpdateRegionRelations_SourceName(region, groupZone);
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("UpdateGroupZoneProperty_Name(IRegion, GroupZone)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return true;
        }

        #endregion update group zone properties

        #endregion UpdateCidObjects: Document, DocumentTemplate, Page, PageType, Regions, CustomNodes, etc.
        #endregion private/public methods

        #region private methods

        #region safe trace

        private static void safeTraceStatic(string source, string message)
        {
            // All errors in this class are sent to Trace only and never reach callers, apart from
            // the null, false or -1 results some methods return.
            Trace.WriteLine("----- BRAROZO.X4D.Design2.CID_Helper::CID_Helper: " + source + ": " + message + Environment.NewLine);
        }

        #endregion safe trace

        #region ChangeProperty_OffsetToRegion/TextLineSearch

        #region ChangeProperty_OffsetoToRegion

        /// <summary>
        /// This method changes the propoerties of a relation object of the type 'OffsetToRegion'.
        /// </summary>
        /// <param name="relation_OffsetToRegion">The variable 'relation_OffsetToRegion' is the instance of the class OffsetToRegion</param>
        /// <param name="propertyName">The variable 'propertyName' is the name of the property to change.</param>
        /// <param name="propertyValue">The variable 'propertyValue' is the value of the property to change.</param>
        public static void ChangeProperty_OffsetToRegion(ref OffsetToRegion relation_OffsetToRegion, string propertyName, object propertyValue)
        {
            try
            {
                // A property name that is not listed is ignored without any trace; a value of the
                // wrong type throws and is traced.
                if (propertyName == "DestinationAnchor")
                {
                    relation_OffsetToRegion.DestinationAnchor = (OffsetToRegion.Anchor)propertyValue;
                }
                else if (propertyName == "DestinationName")
                {
                    relation_OffsetToRegion.DestinationName = (String)propertyValue;
                }
                else if (propertyName == "DestinationType")
                {
                    relation_OffsetToRegion.DestinationType = (IRegionRelation.Destination)propertyValue;
                }
                else if (propertyName == "RegionPositioning")
                {
                    relation_OffsetToRegion.RegionPositioning = (OffsetToRegion.Positioning)propertyValue;
                }
                else if (propertyName == "SourceAnchor")
                {
                    relation_OffsetToRegion.SourceAnchor = (OffsetToRegion.Anchor)propertyValue;
                }
                else if (propertyName == "SourceBBox")
                {
                    relation_OffsetToRegion.SourceBBox = (Int32Rect)propertyValue;
                }
                else if (propertyName == "SourceBBoxDesigner")
                {
                    relation_OffsetToRegion.SourceBBoxDesigner = (Int32Rect)propertyValue;
                }
                else if (propertyName == "SourceName")
                {
                    relation_OffsetToRegion.SourceName = (String)propertyValue;
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("ChangeProperty_OffsetToRegion(ref OffsetToRegion, string, object)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion ChangeProperty_OffsetoToRegion

        #region ChangeProperty_TextLineSearch

        /// <summary>
        /// This method changes the propoerties of a relation object of the type 'TextLineSearch'.
        /// </summary>
        /// <param name="relation_TextLineSearch">The variable 'relation_TextLineSearch' is the instance of the class TextLineSearch</param>
        /// <param name="propertyName">The variable 'propertyName' is the name of the property to change.</param>
        /// <param name="propertyValue">The variable 'propertyValue' is the value of the property to change.</param>
        public static void ChangeProperty_TextLineSearch(ref TextLineSearch relation_TextLineSearch, string propertyName, object propertyValue)
        {
            try
            {
                if (propertyName == "DestinationName")
                {
                    relation_TextLineSearch.DestinationName = (String)propertyValue;
                }
                else if (propertyName == "DestinationType")
                {
                    relation_TextLineSearch.DestinationType = (IRegionRelation.Destination)propertyValue;
                }
                else if (propertyName == "MaximumSize")
                {
                    relation_TextLineSearch.MaximumSize = (Int32Rect)propertyValue;
                }
                else if (propertyName == "MinimumSize")
                {
                    relation_TextLineSearch.MinimumSize = (Int32Rect)propertyValue;
                }
                else if (propertyName == "Resegmentation")
                {
                    relation_TextLineSearch.Resegmentation = (Boolean)propertyValue;
                }
                else if (propertyName == "SourceBBox")
                {
                    relation_TextLineSearch.SourceBBox = (Int32Rect)propertyValue;
                }
                else if (propertyName == "SourceBBoxDesigner")
                {
                    relation_TextLineSearch.SourceBBoxDesigner = (Int32Rect)propertyValue;
                }
                else if (propertyName == "SourceName")
                {
                    relation_TextLineSearch.SourceName = (String)propertyValue;
                }
                else if (propertyName == "WordCount")
                {
                    relation_TextLineSearch.WordCount = (Tuple<int, int>)propertyValue;
                }
            }
            catch (Exception e)
            {
                safeTraceStatic("ChangeProperty_TextLineSearch(ref TextLineSearch, string, object)", "exception occurs\r\n" + e.ToString());
            }
        }

        #endregion ChangeProperty_TextLineSearch

        #endregion ChangeProperty_OffsetToRegion/TextLineSearch

        #region RenameGroupZone

        /// <summary>
        /// This method creates a new name for a group zone.
        /// </summary>
        /// <param name="cid">The variable 'cid' is the instance of the Zendelor interface CID.</param>
        /// <returns>The variable 'newName' is the new group zone name.</returns>
        public static string CreateNameForNewGroupZone(CID cid)
        {
            bool nameIsValid = true;
            ERegionType regionType;
            int index = 1;
            string newName;
            try
            {
                newName = "newGroupZone";
                // Names are checked against checkbox group regions on every page; other region
                // types may share the name.
                do
                {
                    nameIsValid = true;
                    string name;
                    foreach (IPage page in cid.Pages)
                    {
                        foreach (IRegion region in page.Regions)
                        {
                            regionType = region.RegionType;
                            name = region.Name;
                            if (regionType == ERegionType.ciCheckBoxGroup)
                            {
                                if (newName == name)
                                {
                                    nameIsValid = false;
                                    // This break leaves only the region loop; the page loop keeps
                                    // going, but the result stays invalid.
                                    break;
                                }
                            }
                        }
                    }
                    if (!nameIsValid)
                    {
                        // Suffixes are tried in order, e.g. newGroupZone, then newGroupZone_1,
                        // then newGroupZone_2, until a name is free.
                        newName = "newGroupZone" + "_" + index.ToString();
                        index++;
                    }
                } while (nameIsValid == false);
            }
            catch (Exception e)
            {
                safeTraceStatic("CreateNameForNewGroupZone(CID)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return newName;
        }

        /// <summary>
        /// This method creates a new name for a group zone
        /// </summary>
        /// <param name="cid">The variable 'cid' is the instance of the Zendelor interface CID.</param>
        /// <param name="oldName">The variable 'oldName' is the old name of the group zone, which takes an effect on the new created group zone name. </param>
        /// <returns>The variable 'newName' is the new group zone name.</returns>
        public static string CreateNameForNewGroupZone(CID cid, string oldName)
        {
            bool nameIsValid = true;
            ERegionType regionType;
            int index = 1;
            string newName;
            try
            {
                if (string.IsNullOrEmpty(oldName))
                {
                    oldName = "newGroupZone";
                }
                newName = oldName;
                do
                {
                    nameIsValid = true;
                    string name;
                    foreach (IPage page in cid.Pages)
                    {
                        foreach (IRegion region in page.Regions)
                        {
                            regionType = region.RegionType;
                            name = region.Name;
                            if (regionType == ERegionType.ciCheckBoxGroup)
                            {
                                if (newName == name)
                                {
                                    nameIsValid = false;
                                    break;
                                }
                            }
                        }
                    }
                    if (!nameIsValid)
                    {
                        // The suffix goes onto oldName as given, so an old name that already ends
                        // in "_1" becomes "x_1_1".
                        newName = oldName + "_" + index.ToString();
                        index++;
                    }
                } while (nameIsValid == false);
            }
            catch (Exception e)
            {
                safeTraceStatic("CreateNameForNewGroupZone(CID, string)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return newName;
        }

        #endregion RenameGroupZone
        #endregion private methods
    }
}
