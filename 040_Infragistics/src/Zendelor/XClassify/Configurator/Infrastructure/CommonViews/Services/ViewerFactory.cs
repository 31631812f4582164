/*
 * Creates document image views by adding a new DocumentImageView smart part to the given WorkItem,
 * handed back through the IDocumentImageView interface.
 */
using System.Windows.Forms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services
{
  public class ViewerFactory
  {
    /// <summary>
    /// Static and process-wide; when true, CreateDocumentImageView throws NotSupportedException
    /// instead of creating a view.
    /// </summary>
    public static bool UseNewViewer = false;

    public static IDocumentImageView CreateDocumentImageView(WorkItem workItem, string workspaceName)
    {
      IDocumentImageView abstractDocumentImageView;
      if (UseNewViewer)
        throw new System.NotSupportedException("The X4D viewer (DocumentImage2View) is not in this build.");
      else
        abstractDocumentImageView = workItem.SmartParts.AddNew<DocumentImageView>();

      return abstractDocumentImageView;
    }

    /// <summary>
    /// Ignores UseNewViewer and adds a DocumentImageView in every case.
    /// </summary>
    public static IDocumentImageView CreateDocumentImageViewLight(WorkItem workItem, string workspaceName)
    {
      //Get the instance of DocumentImageView

      DocumentImageView docImageView = workItem.SmartParts.AddNew<DocumentImageView>();

      IDocumentImageView abstractDocumentImageView = docImageView;

      return abstractDocumentImageView;
    }

  }
}
