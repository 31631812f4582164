using System.ComponentModel;

using Microsoft.Practices.CompositeUI;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	/// <summary>
	/// Provides data for a ShellClosing event.
	/// </summary>
	public class ShellClosingEventArgs : CancelEventArgs
	{
	}

	/// <summary>
	/// Provides data for a progress report.
	/// </summary>
  public class ProgressReportEventArgs
	{
    private readonly string _progressBarName;
		/// <summary>
		/// To be filled in with the name of the progress bar, where the report is for
		/// </summary>
		public string ProgressBarName => _progressBarName;

    private readonly string _tooltipText;
		/// <summary>
		/// To be filled in with the Text of the tooltip
		/// </summary>
		public string TooltipText => _tooltipText;
    
    private readonly int _value;
		/// <summary>
		/// the value to show
		/// </summary>
		public int Value => _value;

    public ProgressReportEventArgs(string progressBarName, string tooltipText, int value)
		{
      _progressBarName = progressBarName;
      _tooltipText = tooltipText;
      _value = value;
    }

  }

  /// <summary>
  /// Event data naming the class now shown in a viewer, together with the active view.
  /// </summary>
  public class VisibleClassChangedEventArgs
  {
    private readonly string _className;

    /// <summary>
    /// the class which is now visible in the viewer
    /// </summary>
    public string ClassName => _className;

    private readonly string _viewName; //the name of the view, which is now active

    /// <summary>
    /// the view, which is now activated, eg "ImageView"
    /// </summary>
    public string ViewName => _viewName;

    public VisibleClassChangedEventArgs(string className, string viewName) 
    {
      _className = className;
      _viewName  = viewName;
    } 
  }

  public class VisibleDocumentChangedEventArgs
  {
    private readonly Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities.IViewableDocument _document;

    /// <summary>
    /// the document, which is visible in my views now.
    /// </summary>
    public Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities.IViewableDocument Document => _document;

    private readonly string _viewName;

    /// <summary>
    /// the name of the view, which is now active. In the case of a new document, this example will be empty.
    /// </summary>
    public string ViewName => _viewName;

    /// <summary>
    /// Unlike the other fields, this one is mutable, so a handler can change which page gets shown.
    /// </summary>
    private int _pageIndex;

    /// <summary>
    /// the index of the page which should be shown.
    /// </summary>
    public int PageIndex
    {
      get => _pageIndex;
      set => _pageIndex = value;
    }

    public VisibleDocumentChangedEventArgs(
      Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities.IViewableDocument document,
      int pageIndex,
      string viewName                                  
      )
    {
      _document = document;
      _viewName = viewName;
      _pageIndex = pageIndex;
    }

  }
}
