using System;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
	/// <summary>
	/// The argument of a DocVizInfo event containing the visible control.
	/// </summary>
	public class DocVizContextLifetimeEventArgs: EventArgs
	{
		public IDocVizInfo DocVizInfo;
		public DocVizContextLifetimeEventArgs(IDocVizInfo docVizInfo)
		{
			DocVizInfo = docVizInfo;
		}
	}

	/// <summary>
	/// The argument of a DocVizInfo action containing the data about the event.
	/// </summary>
	public class DocVizContextActionEventArgs: EventArgs
	{
		public IDocVizInfo DocVizInfo;
		public DocVizContextActionData Data;
	}


	/// <summary>
	/// Each Available flag states whether the fields that follow it hold data; when it is false,
	/// those fields keep their defaults and should be ignored.
	/// </summary>
	public class DocVizContextActionData
	{
		public bool LocationAvailable;
		public System.Drawing.Point Location;
		
		public bool ClassNameAvailable;
		public string ClassName;

		public bool DocumentInfoAvailable;
		public IViewableDocument Document;
		public int TotalPages;
		public int CurrentPage;
		
		public bool WordAvailable;
		public string WordText;
		public bool WordBoundingBoxAvailable;
		public System.Drawing.Rectangle WordBoundingBox;
		
		public bool XTokenAvailable;
		public string XTokenText;
		public bool XTokenBoundingBoxAvailable;
		public System.Drawing.Rectangle XTokenBoundingBox;
	}
}
