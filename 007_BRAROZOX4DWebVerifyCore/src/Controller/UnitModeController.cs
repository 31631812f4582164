/*
 * Restructures the loaded job's documents and pages by deleting, restoring, splitting, merging and
 * marking pages as attachments. Each public operation runs as a delegate through Platform.Invoke,
 * saves and drops the open document before editing, and finds nodes by id through JobController.
 * It brackets its edits with StartProcessing and FinishProcessing and rebuilds the document tree
 * into the caller's Response. Level-1 nodes are treated as documents whose Children are pages.
 * MergeDocumentsUntilPage reuses SplitDocument with a null Response, so the tree is rebuilt once,
 * at the end of the merge.
 */
using System;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.WebVerify.Core.Controller {
    public class UnitModeController {
        /// <summary>
        /// Source of all shared state: the open document, tree lookup and rebuild, the platform
        /// dispatcher and the validator.
        /// </summary>
        private VerifyController _verifyController;

        internal UnitModeController(VerifyController verifyController) {
            _verifyController = verifyController;
        }

        /// <summary>
        /// Runs before each restructuring so pending edits are saved before nodes change. The tree
        /// is cleared even when no document was open, and the calling operation rebuilds it
        /// afterwards.
        /// </summary>
        private void SaveCurrentDocument() {
            if (_verifyController.CurrentDocument != null) {
                _verifyController.CurrentDocument.Save(false, true);
                _verifyController.CurrentDocument = null;
            }
            _verifyController.JobController.ClearDocumentTree("");
        }

        /// <summary>
        /// For a level-1 node, the comment is stored as the VerifyComment user property and every
        /// child page is ignored too. At any other level only the node itself is ignored and the
        /// comment is unused.
        /// </summary>
        public void DeleteSuperDoc(string docId, string verifyComment, Response currentResponse) {
            _verifyController.Platform.Invoke(() => {
                SaveCurrentDocument();
                var superDoc = _verifyController.JobController.SearchSuperDoc(docId);
                superDoc.StartProcessing();
                superDoc.State = EDocState.edsIgnore;
                if (superDoc.Level == 1) {
                    superDoc.set_UserProperty("VerifyComment", verifyComment);
                    foreach (SuperDoc page in superDoc.Children) {
                        page.State = EDocState.edsIgnore;
                    }
                }
                superDoc.FinishProcessing();
                superDoc.CommitTree();
                // Validation is re-evaluated for the changed node only after the commit, and
                // before the tree is rebuilt.
                _verifyController.Platform.DCoreController.Validator.EvaluateAscendingTree(superDoc);
                _verifyController.JobController.CreateDocumentTree(currentResponse);
            });
        }

        /// <summary>
        /// A level-1 node takes its state from its result via TranslateResultState, or becomes
        /// neutral with no error when it has no result, and then each child page is restored. Any
        /// other node is restored as a single page, its parent's processing is finished, and only
        /// the node itself is committed.
        /// </summary>
        public void RestoreSuperDoc(string docId, Response currentResponse) {
            _verifyController.Platform.Invoke(() => {
                SaveCurrentDocument();
                var superDoc = _verifyController.JobController.SearchSuperDoc(docId);
                superDoc.StartProcessing();
                if (superDoc.Level == 1) {
                    var rid = superDoc.ClassData.Result;
                    if (rid != null)
                        _verifyController.Platform.DCoreController.DocHandler.TranslateResultState(rid, superDoc);
                    else
                        _verifyController.Platform.DCoreController.Validator.PromoteDocState(superDoc, EDocState.edsNeutral, EErrorState.esNone, string.Empty);

                    //Promote page document states to result
                    foreach (SuperDoc page in superDoc.Children) {
                        restorePage(page);
                    }
                    superDoc.FinishProcessing();
                    superDoc.CommitTree();
                } else {
                    restorePage(superDoc);

                    superDoc.Parent.FinishProcessing();
                    superDoc.Commit();
                }
                _verifyController.Platform.DCoreController.Validator.EvaluateAscendingTree(superDoc);
                _verifyController.JobController.CreateDocumentTree(currentResponse);
            });
        }

        /// <summary>
        /// Page state follows the front page: neutral without a result, verify with one. Because
        /// RestoreSuperDoc walks pages in order, a page turned back into a document makes the next
        /// attachment's predecessor a document too, so [Document, Attachment, Attachment] ends as
        /// all Document.
        /// </summary>
        private void restorePage(SuperDoc superDoc) {
            var page = (Sheet) superDoc.ClassData;
            if (page.FrontPage.Result == null)
                superDoc.State = EDocState.edsNeutral;
            else
                superDoc.State = EDocState.edsVerify;

            //if the page is an attachment beginning, mark the first page as document
            if (superDoc.Kind == EDocKind.edkAttachment) {
                // The Index != 0 check keeps the first page out of this rule and avoids reading
                // Children[-1].
                if (superDoc.Index != 0 && superDoc.Parent.Children[superDoc.Index - 1].Kind == EDocKind.edkDocument)
                    superDoc.Kind = EDocKind.edkDocument;
            }
        }

        /// <summary>
        /// Sets every child to a document, with no processing bracket or commit of its own.
        /// </summary>
        private void resetAllAttachments(SuperDoc dcSuperDoc) {
            foreach (SuperDoc page in dcSuperDoc.Children)
                page.Kind = EDocKind.edkDocument;
        }

        /// <summary>
        /// Returns null when either id is not found. The result is assigned inside the delegate, so
        /// it is only set once Platform.Invoke has run it.
        /// </summary>
        public SuperDoc SplitDocument(string docId, string pageId, Response currentResponse) {
            SuperDoc newDocument = null;
            _verifyController.Platform.Invoke(() => {
                SaveCurrentDocument();
                var superDoc = _verifyController.JobController.SearchSuperDoc(docId);
                var page = _verifyController.JobController.SearchSuperDoc(pageId);
                if (superDoc != null && page != null) {
                    superDoc.StartProcessing();
                    newDocument = superDoc.Split(page.Index);
                    newDocument.StartProcessing();

                    // Only the original part's result is cleared; both parts are then promoted to
                    // neutral with no error.
                    superDoc.ClassData.Result = null;
                    _verifyController.Platform.DCoreController.Validator.PromoteDocState(superDoc, EDocState.edsNeutral, EErrorState.esNone, string.Empty);
                    _verifyController.Platform.DCoreController.Validator.PromoteDocState(newDocument, EDocState.edsNeutral, EErrorState.esNone, string.Empty);

                    // If the split-off part starts with an attachment, all of its pages become
                    // documents, not just the first.
                    if (newDocument.Children.Count > 0 && newDocument.Children[0].Kind == EDocKind.edkAttachment) {
                        for (var i = 0; i < newDocument.Children.Count; i++) {
                            newDocument.Children[i].Kind = EDocKind.edkDocument;
                        }
                    }

                    superDoc.FinishProcessing();
                    newDocument.FinishProcessing();
                    superDoc.CommitTree();
                    newDocument.CommitTree();
                    // A null Response skips the rebuild, which MergeDocumentsUntilPage relies on.
                    if (currentResponse != null)
                        _verifyController.JobController.CreateDocumentTree(currentResponse);
                }
            });
            return newDocument;
        }

        public void MergeDocumentsUntilPage(int beginDocId, int endPageId, Response currentResponse) {
            _verifyController.Platform.Invoke(() => {
                SaveCurrentDocument();
                var beginDoc = _verifyController.JobController.SearchSuperDoc(beginDocId.ToString());
                var endPage = _verifyController.JobController.SearchSuperDoc(endPageId.ToString());

                SuperDoc afterUntilDoc;
                // Finds the first document that must stay separate. If endPage is its document's
                // last page, that is the next document under the grandparent, or null when none
                // follows. Otherwise the document is split at the next page: with pages p0, p1, p2
                // and endPage p1, p2 becomes a new document and the merge stops before it.
                if (endPage.Index == endPage.Parent.Children.Count - 1) {
                    if (endPage.Parent.Index == endPage.Parent.Parent.Children.Count - 1)
                        afterUntilDoc = null;
                    else
                        afterUntilDoc = endPage.Parent.Parent.Children[endPage.Parent.Index + 1];
                    endPage = null;
                } else {
                    endPage = endPage.Parent.Children[endPage.Index + 1];
                    afterUntilDoc = SplitDocument(endPage.Parent.Id, endPage.Id, null);
                }

                var beginMerge = false;
                beginDoc.StartProcessing();
                // Siblings up to beginDoc are skipped; each later one is merged into beginDoc
                // until afterUntilDoc is reached, matched by Id.
                foreach (SuperDoc doc in beginDoc.Parent.Children) {
                    if (afterUntilDoc != null && doc.Id == afterUntilDoc.Id)
                        break;

                    if (beginMerge) {
                        beginDoc.Merge(doc);
                    } else {
                        if (doc.Id == beginDoc.Id)
                            beginMerge = true;
                    }
                }
                beginDoc.FinishProcessing();
                beginDoc.CommitTree();
                _verifyController.JobController.CreateDocumentTree(currentResponse);
            });
        }

        /// <summary>
        /// Only allowed when targetDoc's Index is sourceDoc's plus one; otherwise an error box is
        /// shown and nothing is saved or changed.
        /// </summary>
        public void MergeDocuments(string docId1, string docId2, bool asAttachment, Response currentResponse) {
            _verifyController.Platform.Invoke(() => {
                var sourceDoc = _verifyController.JobController.SearchSuperDoc(docId1);
                var targetDoc = _verifyController.JobController.SearchSuperDoc(docId2);
                if (sourceDoc != null && targetDoc != null) {

                    if (targetDoc.Index != sourceDoc.Index + 1) {
                        _verifyController.VerifyCoreInst.ShowMessageBox(Common.Strings.ApplicationErrorTitle,
                            Common.Strings.RestructureOnHiddenDocumentsErrorText,
                            new[] { Common.Strings.OK },
                            Zendelor.Verify.Interop.EMessageBoxOptions.embOK);
                        return;
                    }

                    SaveCurrentDocument();
                    sourceDoc.StartProcessing();
                    targetDoc.StartProcessing();

                    // Marks where the source's own pages end, so only pages from targetDoc become
                    // attachments. For example, a 2-page source merged with a 3-page target marks
                    // indexes 2 to 4. The source needs at least one page.
                    var previousId = sourceDoc.Children[sourceDoc.Children.Count - 1].Id;
                    if (!asAttachment) {
                        //if the user doesn't want to add the to merge document(s) as attachment(s), mark all pages of the source document as document(s)
                        foreach (SuperDoc page in sourceDoc.Children) {
                            page.Kind = EDocKind.edkDocument;
                        }
                    }

                    sourceDoc.Merge(targetDoc);
                    // Both branches leave the result cleared, since markAsAttachment clears it
                    // too.
                    if (asAttachment) {
                        //if added as attachment, mark only the newly added document(s) as attachment(s)
                        markAsAttachment(sourceDoc, previousId);
                    } else {
                        //reset the complete result to re-recognize it
                        sourceDoc.ClassData.Result = null;
                    }

                    sourceDoc.FinishProcessing();
                    sourceDoc.CommitTree();
                    _verifyController.Platform.DCoreController.Validator.PromoteDocState(sourceDoc, EDocState.edsVerify, EErrorState.esNone, string.Empty);
                    _verifyController.JobController.CreateDocumentTree(currentResponse);
                }
            });
        }

        /// <summary>
        /// Every page after pageId becomes an attachment; the page itself keeps its kind.
        /// </summary>
        public void MarkAsAttachment(string docId, string pageId, Response currentResponse) {
            _verifyController.Platform.Invoke(() => {
                SaveCurrentDocument();
                var dcDocument = _verifyController.JobController.SearchSuperDoc(docId);
                dcDocument.StartProcessing();
                markAsAttachment(dcDocument, pageId);
                dcDocument.FinishProcessing();
                _verifyController.JobController.CreateDocumentTree(currentResponse);
            });
        }

        /// <summary>
        /// pageId is looked up across the job and only its Index is used, so it must be a page of
        /// dcDocument. A page at index 1 in a 4-page document marks indexes 2 and 3.
        /// </summary>
        private void markAsAttachment(SuperDoc dcDocument, string pageId) {
            var page = _verifyController.JobController.SearchSuperDoc(pageId);
            var pageIndex = page.Index;
            for (var i = pageIndex + 1; i < dcDocument.Children.Count; i++) {
                dcDocument.Children[i].Kind = EDocKind.edkAttachment;
            }

            //reset the complete result to re-recognize it
            dcDocument.ClassData.Result = null;
        }
    }
}
