using System;

namespace Infragistics.Win.UltraWinTree.Design
{
	/// <summary>
	/// Event argument class passed in to the DataSourceChanged event.
	/// </summary>
	/// <seealso cref="UltraTreeDesigner.DataSourceChanged"/>
	/// <seealso cref="UltraTreeDesigner.OnDataSourceChanged"/>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class DataSourceEventArgs : EventArgs
	{
		/// <summary>
		/// Any object or null is accepted without validation.
		/// </summary>
		private object newDataSource;
		private string newDataMember;

		/// <summary>
		/// Constructor for the DataSourceEventArgs class.
		/// </summary>
		/// <param name="newDataSource">New data source returned in the DataSource event.</param>
		/// <param name="newDataMember">New data member returned in the DataSource event.</param>
		public DataSourceEventArgs( object newDataSource, string newDataMember )
		{
			this.newDataSource = newDataSource;
			// Stored as given; null is not replaced with an empty string.
			this.newDataMember = newDataMember;
		}
		
		/// <summary>
		/// Property: New data source returned in the DataSource event.
		/// </summary>
		public object NewDataSource
		{
			get { return this.newDataSource; }
		}

		/// <summary>
		/// Property: New data member returned in the DataSource event.
		/// </summary>
		public string NewDataMember
		{
			get { return this.newDataMember; }
		}
	}
}
