/*
 * Wraps a multiple-selection tree view that shows the children of a hierarchical document, and
 * supplies static drag-and-drop callbacks for it. Each Droppable...Callback property hands out a
 * predicate that decides from the SimpleDropInfo's current object whether a drop is allowed. Most
 * of them reject every drop, while a few accept specific model types. The drag start and finish
 * callbacks bracket a move with the undo manager: a move change is recorded when dragging begins
 * and withdrawn if the drag is cancelled. Setting Source rebinds the tree, and the Refactor
 * handler forwards to the current project.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for TreeDocumentViewControl.xaml
    /// </summary>
    public partial class TreeDocumentViewControl
    {
        public TreeDocumentViewControl()
        {
            // Builds the element tree from the markup, including the tree view behind Tree, so it
            // must run before any member below touches Tree.
            InitializeComponent(); 
        }

        /// <summary>
        /// Exposes the tree field created from the markup; assigning another view redirects
        /// SelectedItems, Source and every later access to it.
        /// </summary>
        public MultipleSelectionTreeView Tree
        {
            get => tree;
            set => tree = value;
        }

        /// <summary>
        /// Reads through to the current tree on each access, so it reflects the live selection
        /// rather than a snapshot.
        /// </summary>
        public IEnumerable<IHierarchicalData> SelectedItems => Tree.SelectedItems;

        /// <summary>
        /// Write-only: the tree shows the value's children, not the value itself, so the root node
        /// never appears as an item.
        /// </summary>
        public IHierarchicalData Source
        {
            set
            {
                // A null value, or one without a children collection, simply empties the tree.
                if (value == null || value.Children == null)
                {
                    Tree.ItemsSource = null;
                }
                else
                {
                    // Clearing before reassigning makes the tree drop its current items first, so
                    // assigning the same collection again still rebuilds the view.
                    Tree.ItemsSource = null;
                    Tree.ItemsSource = value.Children;
                }
            }
        }

        /// <summary>
        /// Unlike every other predicate here, this one accepts any drop whatever the dragged object
        /// is.
        /// </summary>
        public static Func<SimpleDropInfo, bool> DroppableOutputTypeCallback => CanDropOutputType;

        private static bool CanDropOutputType(SimpleDropInfo info)
        {
            return true;
        }

        /// <summary>
        /// Returns false for every input, so nothing can be dropped here; the other constant-false
        /// predicates below follow the same pattern for their own targets.
        /// </summary>
        public static Func<SimpleDropInfo, bool> DroppableScriptTypeCallback => CanDropScriptType;

        private static bool CanDropScriptType(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableDataSourceTypeCallback => CanDropDataSourceType;

        private static bool CanDropDataSourceType(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableSupplierCollectionCallback => CanDropSupplierCollection;

        private static bool CanDropSupplierCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableSupplierCallback => CanDropSupplier;

        private static bool CanDropSupplier(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableHintCallback => CanDropHint;

        private static bool CanDropHint(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableFormControlCallback => CanDropFormControl;

        private static bool CanDropFormControl(SimpleDropInfo info)
        {
            // Only a FieldDescriptor may be dropped onto a form control; a Zone, which the field
            // descriptor and zone predicates accept, is rejected here.
            return info.CurrentObject is FieldDescriptor;
        }

        public static Func<SimpleDropInfo, bool> DroppableFieldDescriptorCallback => CanDropFieldDescriptor;

        private static bool CanDropFieldDescriptor(SimpleDropInfo info)
        {
            // Accepts both field descriptors and zones, so a zone can be dropped onto a field
            // descriptor as well as another field descriptor can.
            return info.CurrentObject is FieldDescriptor || info.CurrentObject is Zone;
        }

        public static Func<SimpleDropInfo, bool> DroppableBatchDefinitionCallback => CanDropBatchDefinition;

        private static bool CanDropBatchDefinition(SimpleDropInfo info)
        {
            return info.CurrentObject is BatchDefinition;
        }

        public static Func<SimpleDropInfo, bool> DroppableDocumentDefinitionCallback =>
            CanDropDocumentDefinition;

        private static bool CanDropDocumentDefinition(SimpleDropInfo info)
        {
            return info.CurrentObject is DocumentDefinition;
        }

        public static Func<SimpleDropInfo, bool> DroppablePageDefinitionCallback => CanDropPageDefinition;

        private static bool CanDropPageDefinition(SimpleDropInfo info)
        {
            // Accepts either a single page definition or a whole page definition collection.
            return info.CurrentObject is PageDefinition || info.CurrentObject is PageDefinitionCollection;
        }

        public static Func<SimpleDropInfo, bool> DroppableZoneCallback => CanDropZone;

        private static bool CanDropZone(SimpleDropInfo info)
        {
            // The widest typed check: a zone, a zone collection or a field descriptor may land on
            // a zone.
            return info.CurrentObject is Zone || info.CurrentObject is ZoneCollection || info.CurrentObject is FieldDescriptor;
        }

        public static Func<SimpleDropInfo, bool> DroppableProjectPropertiesCallback => CanDropProjectProperties;

        private static bool CanDropProjectProperties(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableDocumentDefinitionCollectionCallback =>
            CanDropDocumentDefinitionCollection;

        private static bool CanDropDocumentDefinitionCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableOutputTypeCollectionCallback =>
            CanDropOutputTypeCollection;

        private static bool CanDropOutputTypeCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableScriptTypeCollectionCallback =>
            CanDropScriptTypeCollection;

        private static bool CanDropScriptTypeCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableDataSourceTypeCollectionCallback =>
            CanDropDataSourceTypeCollection;

        private static bool CanDropDataSourceTypeCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableBatchDefinitionCollectionCallback =>
            CanDropBatchDefinitionCollection;

        private static bool CanDropBatchDefinitionCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppablePageDefinitionCollectionCallback =>
          CanDropPageDefinitionCollection;

        private static bool CanDropPageDefinitionCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableProjectCallback => CanDropProject;

        private static bool CanDropProject(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableISettingsCollectionCallback =>
            CanDropISettingsCollection;

        private static bool CanDropISettingsCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableISettingsCallback => CanDropISettings;

        private static bool CanDropISettings(SimpleDropInfo info)
        {
            // The pattern first requires IHierarchicalData, and then the object must also be a
            // Settings instance; a null object fails both tests.
            return info.CurrentObject is IHierarchicalData data && data is Settings;
        }

        public static Func<SimpleDropInfo, bool> DroppableFieldDescriptorCollectionCallback =>
            CanDropFieldDescriptorCollection;

        private static bool CanDropFieldDescriptorCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableSampleCallback => CanDropSample;

        private static bool CanDropSample(SimpleDropInfo info)
        {
            return false;
        }

        public static Func<SimpleDropInfo, bool> DroppableSampleCollectionCallback =>
            CanDropSampleCollection;

        private static bool CanDropSampleCollection(SimpleDropInfo info)
        {
            return false;
        }

        public static Action<SimpleDropInfo> SimpleDragStartedCallback => DragStarted;

        private static void DragStarted(SimpleDropInfo info)
        {
            // Records the move in the undo manager before anything changes, so a completed drag
            // can be undone; objects that are not IHierarchicalData add no entry.
            if (info.CurrentObject is IHierarchicalData data) UndoManager.Add(new MoveHierarchicalChange(data));
        }

        public static Action<SimpleDropInfo> SimpleDragFinishedCallback => DragFinished;

        private static void DragFinished(SimpleDropInfo info)
        {
            // A cancelled drag withdraws the most recent undo entry through CancelLast; after
            // DragStarted has recorded a move, that entry is the move change, so an aborted drag
            // leaves no undo step.
            if (info.IsCanceled) UndoManager.CancelLast();
        }

        private void Refactor(object sender, RoutedEventArgs e)
        {
            // Does nothing while no project is open; otherwise it delegates to the current
            // project's Refactor.
            if (Project.Current != null) Project.Current.Refactor();
        }
    }
}
