namespace IPSxText.Resources {
    using System;
    
    
    internal partial class ResTexts {

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Click on this icon to align the right side of your zone to another zone&apos;s one.
        /// </summary>
        internal static string AlignRightTip {
            get {
                return ResourceManager.GetString("AlignRightTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Click on this icon to align the bottom side of your zone to another zone&apos;s one.
        /// </summary>
        internal static string AlignTip {
            get {
                return ResourceManager.GetString("AlignTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Align top.
        /// </summary>
        internal static string AlignTop {
            get {
                return ResourceManager.GetString("AlignTop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Click on this icon to align the top side of your zone to another zone&apos;s one.
        /// </summary>
        internal static string AlignTopTip {
            get {
                return ResourceManager.GetString("AlignTopTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All.
        /// </summary>
        internal static string All {
            get {
                return ResourceManager.GetString("All", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All batches.
        /// </summary>
        internal static string AllBatches {
            get {
                return ResourceManager.GetString("AllBatches", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All documents.
        /// </summary>
        internal static string AllDocuments {
            get {
                return ResourceManager.GetString("AllDocuments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All Fem.
        /// </summary>
        internal static string AllFem {
            get {
                return ResourceManager.GetString("AllFem", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All files.
        /// </summary>
        internal static string AllFiles {
            get {
                return ResourceManager.GetString("AllFiles", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All.
        /// </summary>
        internal static string AllForms {
            get {
                return ResourceManager.GetString("AllForms", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All image files (*.bmp, *.gif, *.jpg, *.jpeg, *.pdf, *.png, *.tif, *.tiff).
        /// </summary>
        internal static string AllImageFiles {
            get {
                return ResourceManager.GetString("AllImageFiles", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All image files|*.bmp;*.gif;*.jpg;*.jpeg;*.pdf;*.png;*.tif;*.tiff.
        /// </summary>
        internal static string AllImageFilesFilter {
            get {
                return ResourceManager.GetString("AllImageFilesFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All image files|*.bmp;*.crw;*.cr2;*.dng;*.gif;*.jpg;*.jpeg;*.pdf;*.png;*.tif;*.tiff.
        /// </summary>
        internal static string AllImageFilesFilter1 {
            get {
                return ResourceManager.GetString("AllImageFilesFilter1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All pages will be deleted.
        /// </summary>
        internal static string AllPagesWillBeDeleted {
            get {
                return ResourceManager.GetString("AllPagesWillBeDeleted", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Tip: All plugins tab, all categories are displayed..
        /// </summary>
        internal static string AllPluginsCategoryTip {
            get {
                return ResourceManager.GetString("AllPluginsCategoryTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All users.
        /// </summary>
        internal static string allUsersTexts {
            get {
                return ResourceManager.GetString("allUsersTexts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à a considerably long time.
        /// </summary>
        internal static string ALongTime {
            get {
                return ResourceManager.GetString("ALongTime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Analyze.
        /// </summary>
        internal static string Analyze {
            get {
                return ResourceManager.GetString("Analyze", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Click on &quot;Analyze zones&quot; to calculate the position of anchor points in template image, matching zones and parsing rules will be dimmed while analysing..
        /// </summary>
        internal static string AnalyzeTip {
            get {
                return ResourceManager.GetString("AnalyzeTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Anchor.
        /// </summary>
        internal static string Anchor {
            get {
                return ResourceManager.GetString("Anchor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Anchor points detection.
        /// </summary>
        internal static string AnchorPointDetection {
            get {
                return ResourceManager.GetString("AnchorPointDetection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Anchor points will automatically be located on template image when selecting &quot;Automatically detect anchor points&quot;. Anchor points will be generated from each horizontal and vertical lines..
        /// </summary>
        internal static string AnchorPointDetectionTip {
            get {
                return ResourceManager.GetString("AnchorPointDetectionTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Anchor points.
        /// </summary>
        internal static string AnchorPoints {
            get {
                return ResourceManager.GetString("AnchorPoints", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Anchor point shape.
        /// </summary>
        internal static string AnchorPointShape {
            get {
                return ResourceManager.GetString("AnchorPointShape", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Anchor point text.
        /// </summary>
        internal static string AnchorPointText {
            get {
                return ResourceManager.GetString("AnchorPointText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Anchor shape.
        /// </summary>
        internal static string AnchorShape {
            get {
                return ResourceManager.GetString("AnchorShape", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à And.
        /// </summary>
        internal static string And {
            get {
                return ResourceManager.GetString("And", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à and.
        /// </summary>
        internal static string AndExpr {
            get {
                return ResourceManager.GetString("AndExpr", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à And.
        /// </summary>
        internal static string AndGroup {
            get {
                return ResourceManager.GetString("AndGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Angle.
        /// </summary>
        internal static string Angle {
            get {
                return ResourceManager.GetString("Angle", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Circle.
        /// </summary>
        internal static string AnnotateImageCircle {
            get {
                return ResourceManager.GetString("AnnotateImageCircle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Ellipse.
        /// </summary>
        internal static string AnnotateImageEllipse {
            get {
                return ResourceManager.GetString("AnnotateImageEllipse", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Rectangle.
        /// </summary>
        internal static string AnnotateImageRect {
            get {
                return ResourceManager.GetString("AnnotateImageRect", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Checking files with antivirus....
        /// </summary>
        internal static string AntivirusCheckingFiles {
            get {
                return ResourceManager.GetString("AntivirusCheckingFiles", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Any.
        /// </summary>
        internal static string Any {
            get {
                return ResourceManager.GetString("Any", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to any.
        /// </summary>
        internal static string AnyDirection {
            get {
                return ResourceManager.GetString("AnyDirection", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Any time.
        /// </summary>
        internal static string Anytime {
            get {
                return ResourceManager.GetString("Anytime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Anywhere.
        /// </summary>
        internal static string Anywhere {
            get {
                return ResourceManager.GetString("Anywhere", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Append.
        /// </summary>
        internal static string Append {
            get {
                return ResourceManager.GetString("Append", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Append pages to existing file.
        /// </summary>
        internal static string AppendExistingFile {
            get {
                return ResourceManager.GetString("AppendExistingFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Append.
        /// </summary>
        internal static string AppendSimple {
            get {
                return ResourceManager.GetString("AppendSimple", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Application.
        /// </summary>
        internal static string Application {
            get {
                return ResourceManager.GetString("Application", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Application busy or currently in an unlogged session..
        /// </summary>
        internal static string ApplicationBusy {
            get {
                return ResourceManager.GetString("ApplicationBusy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Application is disconnected..
        /// </summary>
        internal static string ApplicationDisconnected {
            get {
                return ResourceManager.GetString("ApplicationDisconnected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Application logger.
        /// </summary>
        internal static string ApplicationLogging {
            get {
                return ResourceManager.GetString("ApplicationLogging", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Application name.
        /// </summary>
        internal static string ApplicationName {
            get {
                return ResourceManager.GetString("ApplicationName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Custom.
        /// </summary>
        internal static string ApplicationShortcuts {
            get {
                return ResourceManager.GetString("ApplicationShortcuts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Apply.
        /// </summary>
        internal static string Apply {
            get {
                return ResourceManager.GetString("Apply", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Click this button to apply the chosen data field to the selected zone.
        /// </summary>
        internal static string ApplyTip {
            get {
                return ResourceManager.GetString("ApplyTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Apply to all scanner selections.
        /// </summary>
        internal static string ApplyToAllCheckmarks {
            get {
                return ResourceManager.GetString("ApplyToAllCheckmarks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Arrange.
        /// </summary>
        internal static string Arrange {
            get {
                return ResourceManager.GetString("Arrange", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Arrangement.
        /// </summary>
        internal static string Arrangement {
            get {
                return ResourceManager.GetString("Arrangement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Uses a grid arrangement for all zones. All zones will be inserted according to their orientation.
        /// </summary>
        internal static string ArrangeTip {
            get {
                return ResourceManager.GetString("ArrangeTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Array capacity error.
        /// </summary>
        internal static string ArrayCapacityError {
            get {
                return ResourceManager.GetString("ArrayCapacityError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à as.
        /// </summary>
        internal static string As {
            get {
                return ResourceManager.GetString("As", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Ascending.
        /// </summary>
        internal static string Ascending {
            get {
                return ResourceManager.GetString("Ascending", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Remember the export folder of documents.
        /// </summary>
        internal static string AskExportFolder {
            get {
                return ResourceManager.GetString("AskExportFolder", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Remember the export folder of documents.
        /// </summary>
        internal static string AskExportFolderDocType {
            get {
                return ResourceManager.GetString("AskExportFolderDocType", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Assign field.
        /// </summary>
        internal static string AssignField {
            get {
                return ResourceManager.GetString("AssignField", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Select a data field to apply to the selected zone.
        /// </summary>
        internal static string AssignFieldTip {
            get {
                return ResourceManager.GetString("AssignFieldTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Assign to scanner.
        /// </summary>
        internal static string AssignScannerButton {
            get {
                return ResourceManager.GetString("AssignScannerButton", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Assign to scanner.
        /// </summary>
        internal static string AssignToScannerButton {
            get {
                return ResourceManager.GetString("AssignToScannerButton", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Assign value.
        /// </summary>
        internal static string AssignValue {
            get {
                return ResourceManager.GetString("AssignValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Select a data value to assign to the selected zone.
        /// </summary>
        internal static string AssignValueTip {
            get {
                return ResourceManager.GetString("AssignValueTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Assign zone.
        /// </summary>
        internal static string AssignZone {
            get {
                return ResourceManager.GetString("AssignZone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Attach.
        /// </summary>
        internal static string Attach {
            get {
                return ResourceManager.GetString("Attach", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Attach all pages.
        /// </summary>
        internal static string AttachAllPages {
            get {
                return ResourceManager.GetString("AttachAllPages", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Attached file(s) exceeds the maximum email attachments size..
        /// </summary>
        internal static string AttachmentsTooLarge {
            get {
                return ResourceManager.GetString("AttachmentsTooLarge", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Attach page.
        /// </summary>
        internal static string AttachPageMenu {
            get {
                return ResourceManager.GetString("AttachPageMenu", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: In &quot;{2}&quot; zone sorting, attach the next page to the last page.
        /// </summary>
        internal static string AttachTip {
            get {
                return ResourceManager.GetString("AttachTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Attach viewer.
        /// </summary>
        internal static string AttachViewer {
            get {
                return ResourceManager.GetString("AttachViewer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Attention !.
        /// </summary>
        internal static string Attention {
            get {
                return ResourceManager.GetString("Attention", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Authentication.
        /// </summary>
        internal static string Authentication {
            get {
                return ResourceManager.GetString("Authentication", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Author.
        /// </summary>
        internal static string Author {
            get {
                return ResourceManager.GetString("Author", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Authorized group.
        /// </summary>
        internal static string AuthorizedGroup {
            get {
                return ResourceManager.GetString("AuthorizedGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Authorized groups.
        /// </summary>
        internal static string AuthorizedGroups {
            get {
                return ResourceManager.GetString("AuthorizedGroups", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Author.
        /// </summary>
        internal static string AuthorSimple {
            get {
                return ResourceManager.GetString("AuthorSimple", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto.
        /// </summary>
        internal static string Auto {
            get {
                return ResourceManager.GetString("Auto", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto activation.
        /// </summary>
        internal static string AutoActivation {
            get {
                return ResourceManager.GetString("AutoActivation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatic check out.
        /// </summary>
        internal static string AutoCheckout {
            get {
                return ResourceManager.GetString("AutoCheckout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto-deskew.
        /// </summary>
        internal static string AutoDeskew {
            get {
                return ResourceManager.GetString("AutoDeskew", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Automatically corrects the image skew when the image is acquired..
        /// </summary>
        internal static string AutoDeskewTip {
            get {
                return ResourceManager.GetString("AutoDeskewTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Detect file extension.
        /// </summary>
        internal static string AutoDetect {
            get {
                return ResourceManager.GetString("AutoDetect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto-detect size.
        /// </summary>
        internal static string AutoDetectSize {
            get {
                return ResourceManager.GetString("AutoDetectSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatic exposure.
        /// </summary>
        internal static string AutoExposure {
            get {
                return ResourceManager.GetString("AutoExposure", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto-exposure.
        /// </summary>
        internal static string AutoExposureShort {
            get {
                return ResourceManager.GetString("AutoExposureShort", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automate.
        /// </summary>
        internal static string Automate {
            get {
                return ResourceManager.GetString("Automate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatic.
        /// </summary>
        internal static string Automatic {
            get {
                return ResourceManager.GetString("Automatic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatically open batches.
        /// </summary>
        internal static string AutomaticallyOpenDocuments {
            get {
                return ResourceManager.GetString("AutomaticallyOpenDocuments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatic resolution.
        /// </summary>
        internal static string AutomaticResolution {
            get {
                return ResourceManager.GetString("AutomaticResolution", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto-orient.
        /// </summary>
        internal static string AutoOrient {
            get {
                return ResourceManager.GetString("AutoOrient", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatic page orientation.
        /// </summary>
        internal static string AutoOrientation {
            get {
                return ResourceManager.GetString("AutoOrientation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto-rotate.
        /// </summary>
        internal static string AutoRotate {
            get {
                return ResourceManager.GetString("AutoRotate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Automatically rotates the image according to the text inside the &quot;{2}&quot; zone, if it exists..
        /// </summary>
        internal static string AutoRotateTip {
            get {
                return ResourceManager.GetString("AutoRotateTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatic threshold.
        /// </summary>
        internal static string AutoThreshold {
            get {
                return ResourceManager.GetString("AutoThreshold", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto-threshold.
        /// </summary>
        internal static string AutoThresholdShort {
            get {
                return ResourceManager.GetString("AutoThresholdShort", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto-zoom.
        /// </summary>
        internal static string AutoZoom {
            get {
                return ResourceManager.GetString("AutoZoom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: If checked, image will always fit its container when inserting new pages..
        /// </summary>
        internal static string AutoZoomTip {
            get {
                return ResourceManager.GetString("AutoZoomTip", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Available actions.
        /// </summary>
        internal static string AvailableActions {
            get {
                return ResourceManager.GetString("AvailableActions", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Tip: {6}.
        /// </summary>
        internal static string availableBodyTextTexts {
            get {
                return ResourceManager.GetString("availableBodyTextTexts", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Available updates.
        /// </summary>
        internal static string AvailableUpdates {
            get {
                return ResourceManager.GetString("AvailableUpdates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Available version.
        /// </summary>
        internal static string AvailableVersion {
            get {
                return ResourceManager.GetString("AvailableVersion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Average images per minute.
        /// </summary>
        internal static string AverageImagesPerMinute {
            get {
                return ResourceManager.GetString("AverageImagesPerMinute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Average images per minute indicator is always centered on current import speed..
        /// </summary>
        internal static string AverageImagesPerMinuteTip {
            get {
                return ResourceManager.GetString("AverageImagesPerMinuteTip", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Back.
        /// </summary>
        internal static string Back {
            get {
                return ResourceManager.GetString("Back", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Background.
        /// </summary>
        internal static string Background {
            get {
                return ResourceManager.GetString("Background", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Background exportation.
        /// </summary>
        internal static string BackgroundExportation {
            get {
                return ResourceManager.GetString("BackgroundExportation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Back source.
        /// </summary>
        internal static string BackSource {
            get {
                return ResourceManager.GetString("BackSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Backup.
        /// </summary>
        internal static string Backup {
            get {
                return ResourceManager.GetString("Backup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Backup files.
        /// </summary>
        internal static string BackupFiles {
            get {
                return ResourceManager.GetString("BackupFiles", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Bank.
        /// </summary>
        internal static string Bank {
            get {
                return ResourceManager.GetString("Bank", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Bank account.
        /// </summary>
        internal static string BankAccount {
            get {
                return ResourceManager.GetString("BankAccount", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Bank country.
        /// </summary>
        internal static string BankCountry {
            get {
                return ResourceManager.GetString("BankCountry", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Bank Sort Code.
        /// </summary>
        internal static string BankSortCode {
            get {
                return ResourceManager.GetString("BankSortCode", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Banner.
        /// </summary>
        internal static string bannerTexts {
            get {
                return ResourceManager.GetString("bannerTexts", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Tip: Select &quot;{5}&quot; zone with &quot;{6}&quot; delimiter..
        /// </summary>
        internal static string bannerTextTexts {
            get {
                return ResourceManager.GetString("bannerTextTexts", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Barcode.
        /// </summary>
        internal static string Barcode {
            get {
                return ResourceManager.GetString("Barcode", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Han Xin Code.
        /// </summary>
        internal static string Barcode0 {
            get {
                return ResourceManager.GetString("Barcode0", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Aztec Code.
        /// </summary>
        internal static string Barcode1 {
            get {
                return ResourceManager.GetString("Barcode1", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Data Matrix.
        /// </summary>
        internal static string Barcode10 {
            get {
                return ResourceManager.GetString("Barcode10", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Micro QR Code.
        /// </summary>
        internal static string Barcode11 {
            get {
                return ResourceManager.GetString("Barcode11", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to MaxiCode.
        /// </summary>
        internal static string Barcode12 {
            get {
                return ResourceManager.GetString("Barcode12", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to PDF417 (Portable Data File).
        /// </summary>
        internal static string Barcode13 {
            get {
                return ResourceManager.GetString("Barcode13", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to QR Code.
        /// </summary>
        internal static string Barcode14 {
            get {
                return ResourceManager.GetString("Barcode14", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Rectangular Micro QR Code.
        /// </summary>
        internal static string Barcode15 {
            get {
                return ResourceManager.GetString("Barcode15", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Coupon.
        /// </summary>
        internal static string Barcode16 {
            get {
                return ResourceManager.GetString("Barcode16", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Expanded.
        /// </summary>
        internal static string Barcode17 {
            get {
                return ResourceManager.GetString("Barcode17", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Expanded Stacked.
        /// </summary>
        internal static string Barcode18 {
            get {
                return ResourceManager.GetString("Barcode18", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Limited.
        /// </summary>
        internal static string Barcode19 {
            get {
                return ResourceManager.GetString("Barcode19", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Australia Post 4 State.
        /// </summary>
        internal static string Barcode2 {
            get {
                return ResourceManager.GetString("Barcode2", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Omnidirectional.
        /// </summary>
        internal static string Barcode20 {
            get {
                return ResourceManager.GetString("Barcode20", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Stacked.
        /// </summary>
        internal static string Barcode21 {
            get {
                return ResourceManager.GetString("Barcode21", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Stacked Omnidirectional.
        /// </summary>
        internal static string Barcode22 {
            get {
                return ResourceManager.GetString("Barcode22", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to GS1 DataBar Truncated.
        /// </summary>
        internal static string Barcode23 {
            get {
                return ResourceManager.GetString("Barcode23", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to UPC-A.
        /// </summary>
        internal static string Barcode24 {
            get {
                return ResourceManager.GetString("Barcode24", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to UPC-E.
        /// </summary>
        internal static string Barcode25 {
            get {
                return ResourceManager.GetString("Barcode25", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to EAN-13.
        /// </summary>
        internal static string Barcode26 {
            get {
                return ResourceManager.GetString("Barcode26", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to EAN-8.
        /// </summary>
        internal static string Barcode27 {
            get {
                return ResourceManager.GetString("Barcode27", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Dutch Kix.
        /// </summary>
        internal static string Barcode28 {
            get {
                return ResourceManager.GetString("Barcode28", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Postnet.
        /// </summary>
        internal static string Barcode29 {
            get {
                return ResourceManager.GetString("Barcode29", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to HIBC DataMatrix.
        /// </summary>
        internal static string Barcode3 {
            get {
                return ResourceManager.GetString("Barcode3", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to HIBC QRCode.
        /// </summary>
        internal static string Barcode30 {
            get {
                return ResourceManager.GetString("Barcode30", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Royal Canadian Mail Code.
        /// </summary>
        internal static string Barcode31 {
            get {
                return ResourceManager.GetString("Barcode31", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Hibc Azteccode.
        /// </summary>
        internal static string Barcode4 {
            get {
                return ResourceManager.GetString("Barcode4", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Hibc PDF417.
        /// </summary>
        internal static string Barcode5 {
            get {
                return ResourceManager.GetString("Barcode5", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Japan Post 4 State (Customer).
        /// </summary>
        internal static string Barcode6 {
            get {
                return ResourceManager.GetString("Barcode6", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Japan Post 4 State (Reply).
        /// </summary>
        internal static string Barcode7 {
            get {
                return ResourceManager.GetString("Barcode7", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to UPU Intelligent Mail.
        /// </summary>
        internal static string Barcode8 {
            get {
                return ResourceManager.GetString("Barcode8", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to UPU Standard Marking.
        /// </summary>
        internal static string Barcode9 {
            get {
                return ResourceManager.GetString("Barcode9", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Barcode extraction error.
        /// </summary>
        internal static string BarcodeExtractionError {
            get {
                return ResourceManager.GetString("BarcodeExtractionError", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Barcode not found.
        /// </summary>
        internal static string BarcodeNotFound {
            get {
                return ResourceManager.GetString("BarcodeNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on barcode.
        /// </summary>
        internal static string BasedOnBarcode {
            get {
                return ResourceManager.GetString("BasedOnBarcode", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on blank pages.
        /// </summary>
        internal static string BasedOnBlankPages {
            get {
                return ResourceManager.GetString("BasedOnBlankPages", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to ... based on blank pages.
        /// </summary>
        internal static string BasedOnBlankPagesMasc {
            get {
                return ResourceManager.GetString("BasedOnBlankPagesMasc", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to ... based on document count.
        /// </summary>
        internal static string BasedOnDocumentCount {
            get {
                return ResourceManager.GetString("BasedOnDocumentCount", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to ... based on document count.
        /// </summary>
        internal static string BasedOnDocumentCountMasc {
            get {
                return ResourceManager.GetString("BasedOnDocumentCountMasc", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to ... based on extract data.
        /// </summary>
        internal static string BasedOnExtractData {
            get {
                return ResourceManager.GetString("BasedOnExtractData", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to ... based on extract data.
        /// </summary>
        internal static string BasedOnExtractDataMasc {
            get {
                return ResourceManager.GetString("BasedOnExtractDataMasc", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to ... based on fingerprint.
        /// </summary>
        internal static string BasedOnFingerPrint {
            get {
                return ResourceManager.GetString("BasedOnFingerPrint", resourceCulture);
            }
        }

        
        /// <summary>
        /// Looks up a localized string similar to ... based on page count.
        /// </summary>
        internal static string BasedOnPageCount {
            get {
                return ResourceManager.GetString("BasedOnPageCount", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on page count.
        /// </summary>
        internal static string BasedOnPageCountMasc {
            get {
                return ResourceManager.GetString("BasedOnPageCountMasc", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on page index.
        /// </summary>
        internal static string BasedOnPageIndex {
            get {
                return ResourceManager.GetString("BasedOnPageIndex", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on page type.
        /// </summary>
        internal static string BasedOnPageType {
            get {
                return ResourceManager.GetString("BasedOnPageType", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on page type.
        /// </summary>
        internal static string BasedOnPageTypeMasc {
            get {
                return ResourceManager.GetString("BasedOnPageTypeMasc", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on Patchcode.
        /// </summary>
        internal static string BasedOnPatchcode {
            get {
                return ResourceManager.GetString("BasedOnPatchcode", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to ... based on text.
        /// </summary>
        internal static string BasedOnText {
            get {
                return ResourceManager.GetString("BasedOnText", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Base filename.
        /// </summary>
        internal static string BaseFilename {
            get {
                return ResourceManager.GetString("BaseFilename", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Base name.
        /// </summary>
        internal static string BaseName {
            get {
                return ResourceManager.GetString("BaseName", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Batch.
        /// </summary>
        internal static string Batch {
            get {
                return ResourceManager.GetString("Batch", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch list is null.
        /// </summary>
        internal static string BatchCollectionNullError {
            get {
                return ResourceManager.GetString("BatchCollectionNullError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Created on.
        /// </summary>
        internal static string BatchCreatedOn {
            get {
                return ResourceManager.GetString("BatchCreatedOn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch creation error.
        /// </summary>
        internal static string BatchCreationError {
            get {
                return ResourceManager.GetString("BatchCreationError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch definition type error.
        /// </summary>
        internal static string BatchDefinitionTypeError {
            get {
                return ResourceManager.GetString("BatchDefinitionTypeError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch deletion.
        /// </summary>
        internal static string BatchDelete {
            get {
                return ResourceManager.GetString("BatchDelete", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch deletion error..
        /// </summary>
        internal static string BatchDeletionError {
            get {
                return ResourceManager.GetString("BatchDeletionError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch{1}.
        /// </summary>
        internal static string BatchDocTitle {
            get {
                return ResourceManager.GetString("BatchDocTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à An error occurred while downloading batch &apos;{0}&apos;..
        /// </summary>
        internal static string BatchDownloadError {
            get {
                return ResourceManager.GetString("BatchDownloadError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch is empty! Remove it from the list..
        /// </summary>
        internal static string BatchEmptyError {
            get {
                return ResourceManager.GetString("BatchEmptyError", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch is empty!.
        /// </summary>
        internal static string BatchEmptyError0 {
            get {
                return ResourceManager.GetString("BatchEmptyError0", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Batches.
        /// </summary>
        internal static string Batches {
            get {
                return ResourceManager.GetString("Batches", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error batches.
        /// </summary>
        internal static string BatchesErrorTip {
            get {
                return ResourceManager.GetString("BatchesErrorTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batches per day.
        /// </summary>
        internal static string BatchesPerDay {
            get {
                return ResourceManager.GetString("BatchesPerDay", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Average batches per day indicator is always centered on current import speed..
        /// </summary>
        internal static string BatchesPerDayTip {
            get {
                return ResourceManager.GetString("BatchesPerDayTip", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Batches ready.
        /// </summary>
        internal static string BatchesReadyTip {
            get {
                return ResourceManager.GetString("BatchesReadyTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch identification.
        /// </summary>
        internal static string BatchIdentification {
            get {
                return ResourceManager.GetString("BatchIdentification", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch indexes.
        /// </summary>
        internal static string BatchIndexes {
            get {
                return ResourceManager.GetString("BatchIndexes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à This batch is being processed in another application.
        /// </summary>
        internal static string BatchLockOtherApp {
            get {
                return ResourceManager.GetString("BatchLockOtherApp", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch matching error.
        /// </summary>
        internal static string BatchMatchingError {
            get {
                return ResourceManager.GetString("BatchMatchingError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch is not exported.
        /// </summary>
        internal static string BatchNotExported {
            get {
                return ResourceManager.GetString("BatchNotExported", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch is not ready. Check Batch properties and  state.
        /// </summary>
        internal static string BatchNotReady {
            get {
                return ResourceManager.GetString("BatchNotReady", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch selection error.
        /// </summary>
        internal static string BatchSelectionError {
            get {
                return ResourceManager.GetString("BatchSelectionError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch service.
        /// </summary>
        internal static string BatchService {
            get {
                return ResourceManager.GetString("BatchService", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch (Title: &quot;{0}&quot;, Documents: {1}, Date of creation: {2}).
        /// </summary>
        internal static string BatchShortInfo {
            get {
                return ResourceManager.GetString("BatchShortInfo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch type counter.
        /// </summary>
        internal static string BatchTypeCounter {
            get {
                return ResourceManager.GetString("BatchTypeCounter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Batch Validation Failure.
        /// </summary>
        internal static string BatchValidationFailure {
            get {
                return ResourceManager.GetString("BatchValidationFailure", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Begin.
        /// </summary>
        internal static string Begin {
            get {
                return ResourceManager.GetString("Begin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Belgian IBAN.
        /// </summary>
        internal static string BelgianIBAN {
            get {
                return ResourceManager.GetString("BelgianIBAN", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Belgian License Plates.
        /// </summary>
        internal static string BelgianLicensePlate {
            get {
                return ResourceManager.GetString("BelgianLicensePlate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Below and aligned left with keyword.
        /// </summary>
        internal static string BelowAndAlignedLeftWithKeyword {
            get {
                return ResourceManager.GetString("BelowAndAlignedLeftWithKeyword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Below and aligned right with keyword.
        /// </summary>
        internal static string BelowAndAlignedRightWithKeyword {
            get {
                return ResourceManager.GetString("BelowAndAlignedRightWithKeyword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Below and left to a keyword.
        /// </summary>
        internal static string BelowAndLeftToKeyword {
            get {
                return ResourceManager.GetString("BelowAndLeftToKeyword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Below and right to a keyword.
        /// </summary>
        internal static string BelowAndRightToKeyword {
            get {
                return ResourceManager.GetString("BelowAndRightToKeyword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Contained below a keyword.
        /// </summary>
        internal static string BelowKeyword {
            get {
                return ResourceManager.GetString("BelowKeyword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Best quality.
        /// </summary>
        internal static string BestQuality {
            get {
                return ResourceManager.GetString("BestQuality", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Between.
        /// </summary>
        internal static string Between {
            get {
                return ResourceManager.GetString("Between", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Manual threshold.
        /// </summary>
        internal static string BinarizationManual {
            get {
                return ResourceManager.GetString("BinarizationManual", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Smoothing.
        /// </summary>
        internal static string BinarizationSmoothing {
            get {
                return ResourceManager.GetString("BinarizationSmoothing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Binarization threhold.
        /// </summary>
        internal static string BinarizationThreshold {
            get {
                return ResourceManager.GetString("BinarizationThreshold", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Binarize.
        /// </summary>
        internal static string Binarize {
            get {
                return ResourceManager.GetString("Binarize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bitonal.
        /// </summary>
        internal static string Bitonal {
            get {
                return ResourceManager.GetString("Bitonal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bits per pixel.
        /// </summary>
        internal static string BitsPerPixel {
            get {
                return ResourceManager.GetString("BitsPerPixel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Black and White.
        /// </summary>
        internal static string BlackAndWhite {
            get {
                return ResourceManager.GetString("BlackAndWhite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Black &amp; White.
        /// </summary>
        internal static string BlackAndWhiteCompression {
            get {
                return ResourceManager.GetString("BlackAndWhiteCompression", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Black border removal.
        /// </summary>
        internal static string BlackBorderRemoval {
            get {
                return ResourceManager.GetString("BlackBorderRemoval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Blank image.
        /// </summary>
        internal static string BlankImage {
            get {
                return ResourceManager.GetString("BlankImage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Blank page deletion.
        /// </summary>
        internal static string BlankPageDeletion {
            get {
                return ResourceManager.GetString("BlankPageDeletion", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to Tip: Select a blank page deletion profile to apply to this auto-expose plugin..
        /// </summary>
        internal static string BlankPageDeletionTip {
            get {
                return ResourceManager.GetString("BlankPageDeletionTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Blank page removal.
        /// </summary>
        internal static string BlankPageRemoval {
            get {
                return ResourceManager.GetString("BlankPageRemoval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Blank pages automatically deleted.
        /// </summary>
        internal static string BlankPagesAutomaticallyDeleted {
            get {
                return ResourceManager.GetString("BlankPagesAutomaticallyDeleted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Blank page settings.
        /// </summary>
        internal static string BlankPageSettings {
            get {
                return ResourceManager.GetString("BlankPageSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Blue.
        /// </summary>
        internal static string Blue {
            get {
                return ResourceManager.GetString("Blue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à BMP file type settings.
        /// </summary>
        internal static string BMPFileTypeSettings {
            get {
                return ResourceManager.GetString("BMPFileTypeSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à BMP settings.
        /// </summary>
        internal static string BMPSettings {
            get {
                return ResourceManager.GetString("BMPSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Body dot.
        /// </summary>
        internal static string BodyDot {
            get {
                return ResourceManager.GetString("BodyDot", resourceCulture);
            }
        }
        

        /// <summary>
        /// Looks up a localized string similar to Tip: {6}.
        /// </summary>
        internal static string bodyText1Texts {
            get {
                return ResourceManager.GetString("bodyText1Texts", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bold.
        /// </summary>
        internal static string Bold {
            get {
                return ResourceManager.GetString("Bold", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Book empty.
        /// </summary>
        internal static string BookEmpty {
            get {
                return ResourceManager.GetString("BookEmpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Book header/footer path.
        /// </summary>
        internal static string BookHeadFootPath {
            get {
                return ResourceManager.GetString("BookHeadFootPath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Book layout.
        /// </summary>
        internal static string BookLayout {
            get {
                return ResourceManager.GetString("BookLayout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Book layout.
        /// </summary>
        internal static string BookLayout0 {
            get {
                return ResourceManager.GetString("BookLayout0", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bookmark all.
        /// </summary>
        internal static string BookmarkAll {
            get {
                return ResourceManager.GetString("BookmarkAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Bookmark all indicator value is always centered to visible page count..
        /// </summary>
        internal static string BookmarkAllTip {
            get {
                return ResourceManager.GetString("BookmarkAllTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bookmark mode.
        /// </summary>
        internal static string BookmarksMode {
            get {
                return ResourceManager.GetString("BookmarksMode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Border.
        /// </summary>
        internal static string Border {
            get {
                return ResourceManager.GetString("Border", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Both.
        /// </summary>
        internal static string Both {
            get {
                return ResourceManager.GetString("Both", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bottom.
        /// </summary>
        internal static string Bottom {
            get {
                return ResourceManager.GetString("Bottom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bottom left.
        /// </summary>
        internal static string BottomLeft {
            get {
                return ResourceManager.GetString("BottomLeft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bottom right.
        /// </summary>
        internal static string BottomRight {
            get {
                return ResourceManager.GetString("BottomRight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à bottoms.
        /// </summary>
        internal static string Bottoms {
            get {
                return ResourceManager.GetString("Bottoms", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Bottom to top.
        /// </summary>
        internal static string BottomToTop {
            get {
                return ResourceManager.GetString("BottomToTop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Box destination.
        /// </summary>
        internal static string BoxDestination {
            get {
                return ResourceManager.GetString("BoxDestination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Select your scanning box destination, when importing massively: the box typer will be launched with the selected zone for each page..
        /// </summary>
        internal static string BoxDestinationTip {
            get {
                return ResourceManager.GetString("BoxDestinationTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tip: Right click in picture frame to assign, barcode, label, value. If the scanning box is outside the page it will be ignored..
        /// </summary>
        internal static string BoxSettingsTip {
            get {
                return ResourceManager.GetString("BoxSettingsTip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Zone wizard.
        /// </summary>
        internal static string BoxWizardTitle {
            get {
                return ResourceManager.GetString("BoxWizardTitle", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à BPP.
        /// </summary>
        internal static string BPP {
            get {
                return ResourceManager.GetString("BPP", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looks up a localized string similar to to.
        /// </summary>
        internal static string BppTo {
            get {
                return ResourceManager.GetString("BppTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Brazilian Portuguese.
        /// </summary>
        internal static string BrazilianPortuguese {
            get {
                return ResourceManager.GetString("BrazilianPortuguese", resourceCulture);
            }
        }

        /// <summary>
        /// Looks up a localized string similar to Brightness.
        /// </summary>
        internal static string Brightness {
            get {
                return ResourceManager.GetString("Brightness", resourceCulture);
            }
        }
    }
}
