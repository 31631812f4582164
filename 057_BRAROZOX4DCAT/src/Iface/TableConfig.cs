namespace BRAROZO.X4D.CAT.Iface
{
	/// <summary>
	/// Konfiguration einer Tabelle für die Suche.
	/// </summary>
	public class TableConfig
	{
		public TableConfig(string sName)
		{
			// MaxMatchNumber starts at 0.
			Table	= sName;
		}

		/// <summary> Name der Tabelle. </summary>
		public string Table { get; set; }
		/// <summary> Maximale Anzahl der Treffer. </summary>
		public int MaxMatchNumber { get; set; }
	}
}
