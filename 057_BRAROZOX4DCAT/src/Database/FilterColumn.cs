namespace BRAROZO.X4D.CAT.Database
{
	/// <summary>
	/// Inhalt und Kodierung einer Spalte zur Filterung von Lookup-Ergebnissen
	/// </summary>
	public class FilterColumn
	{
		/// <summary>
		/// String of the name of the column which shall be filtered.
		/// </summary>
		public string Column { get; set; }
		
		/// <summary>
		/// String of the value pattern to look for.
		/// </summary>
		public string Entry { get; set; }
		
		/// <summary>
		/// If <c>true</c> case insensitive matching is performed.
		/// </summary>
		public bool IgnoreCase { get; set; }
		
		/// <summary>
		/// Determines whether hte string in Entry is be interpreted as regular expressions.
		/// </summary>
		public bool IsRegexp { get; set; }
		
		/// <summary>
		/// Determines whether the occurrence of a match succeeds or fails in the filter process. <c>true</c> leads to refuse and vice versa.
		/// </summary>
		public bool Excluding { get; set; }
	}
}
