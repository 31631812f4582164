/*
 * Presents a DocumentDefinition as an indexing definition: it borrows that definition's icon and
 * display name and takes its IndexingType at construction.
 */
using System.Windows.Media;

using IPSxCore;


namespace IPSxServiceApi
{
  public class DocumentFieldsDefinition : IndexingDefinition
  {
    public DocumentDefinition Definition { get; private set; }
    
    public override ImageSource Icon { get { return Definition == null ? null : Definition.Icon; } }
    public override string DisplayName { get { return Definition == null ? null : Definition.DisplayName; } }

    public DocumentFieldsDefinition(DocumentDefinition definition)
    {
      Definition = definition;
      IndexingType = Definition.IndexingType;
    }
  }
}
