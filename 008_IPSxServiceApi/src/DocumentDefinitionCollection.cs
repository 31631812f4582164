/*
 * Holds a project's document definitions as one hierarchical node. The node has a localized name,
 * and it shows a warning icon when in error. It reads and writes the definitions as XML and
 * mirrors membership changes into the shared IndexingTypeCollection.DocumentTypes list. GetDefault
 * picks the definition used when none is chosen, and Read makes sure a non-empty collection has
 * one flagged as default.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Xml;

using IPSxCore;
using IPSxCore.Expression;

using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
	public class DocumentDefinitionCollection : HierarchicalDataCollection<DocumentDefinition>
	{
        private string displayName;
		public override string DisplayName
        {
			// Until a name is assigned, the localized "Documents" string is shown; assigning null
			// restores that fallback.
			get { return displayName ?? Babl.GetString("Documents"); }
			set
            {
				displayName = value;
				OnPropertyChanged("DisplayName");
			}
		}

        public override ImageSource Icon { get { return Application.Current.TryFindResource("TypesImage") as ImageSource; } }
        public override ImageSource WarningOverlay
        {
            get
            {
                return HasError ? Application.Current.TryFindResource("WarningOverlayImage") as ImageSource : null;
            }
        }

		/// <summary>
		/// Chooses in three tiers: the first definition flagged IsDefault, else the first whose
		/// Condition is null or prints as empty, else the first item. It returns null only for an
		/// empty collection.
		/// </summary>
		public DocumentDefinition GetDefault()
		{
			var definition = this.FirstOrDefault(d => d.IsDefault);
			if (definition != null)
				return definition;

			foreach (var failsBackDefinition in this)
				if (null == failsBackDefinition.Condition ||
						String.IsNullOrEmpty(failsBackDefinition.Condition.ToString()))
        {
					definition = failsBackDefinition;
                    break;
        }

			return (definition == null && this.Any()) ? this[0] : definition;
		}

        public DocumentDefinitionCollection(IHierarchicalData parent)
            : this(null, parent)
        {
        }

        public DocumentDefinitionCollection(XmlReader xml, IHierarchicalData parent)
        {
            Parent = parent;
            if (xml != null)
                Read(xml);
        }

      /// <summary>
      /// Keeps IndexingTypeCollection.DocumentTypes in step: removed items drop their indexing type
      /// and added items add theirs, so a Replace swaps old for new. When that shared list is null,
      /// the method returns before Update runs.
      /// </summary>
      protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
      {
        base.OnCollectionChanged(e);

        var types = IndexingTypeCollection.DocumentTypes;
        if (types == null)
          return;

        if ((e.Action == NotifyCollectionChangedAction.Remove) || (e.Action == NotifyCollectionChangedAction.Replace))
        {
          foreach (DocumentDefinition d in e.OldItems)
            types.Remove(d.IndexingType);
        }

        if (e.Action == NotifyCollectionChangedAction.Add || e.Action == NotifyCollectionChangedAction.Replace)
        {
          foreach (DocumentDefinition d in e.NewItems)
            types.Add(d.IndexingType);
        }

        Update();
      }

      /// <summary>
      /// Walks from the reader's current node until depth falls back to the starting depth.
      /// DocumentDefinition, DocumentType and Document elements are matched alike, ignoring case.
      /// </summary>
      public void Read(XmlReader xml)
      {
        Children.Clear();
        var startDepth = xml.Depth;
        do
        {
          if (xml.NodeType == XmlNodeType.Element)
          {
            if (xml.Name.Equals("DocumentDefinition", StringComparison.InvariantCultureIgnoreCase) ||
                xml.Name.Equals("DocumentType", StringComparison.InvariantCultureIgnoreCase) ||
                xml.Name.Equals("Document", StringComparison.InvariantCultureIgnoreCase))
            {
              // With ShowDocuments off, a definition is constructed only while the collection is
              // still empty.
              if (SystemVariables.ShowDocuments || Count < 1)
                new DocumentDefinition(xml, this);
            }
          }
        } while (xml.Read() && xml.Depth > startDepth);
        // If none of the loaded items is flagged, the first becomes the default.
        if (Count > 0)
        {
          if (!this.Any(d => d.IsDefault))
            this[0].IsDefault = true;
        }
      }

    public void Write(XmlWriter xml, bool isLimited = false)
		{
			xml.WriteStartElement("DocumentDefinitions"); 
			foreach (var def in this) 
				def.Write(xml, isLimited); 
			xml.WriteEndElement();
		}
    }
}
