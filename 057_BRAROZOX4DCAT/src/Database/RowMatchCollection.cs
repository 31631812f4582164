using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.Database
{
	/// <summary>
	/// Contains the result of a row matching.<br/>
	/// I.e. a list of matching table rows for some text.<br/>
	/// Whenever <see cref="Options.MaxMatchingRows"/> is greater then zero,
	/// only that many matching rows are returned.<br/>
	/// Instances are created by calling <see cref="Database.Lookup.GetMatchingRows(BRAROZO.X4D.CAT.FreeText.FreeText)"/>
	/// or <see cref="Database.Lookup.GetMatchingRows(string)"/>.
	/// </summary>
	///
	public class RowMatchCollection : ReadOnlyList<RowMatch>
	{
		int			_iItems;

		Lookup		_oLookup;

		#region Debuggen

		/// <summary>
		/// Gibt die Trefferliste über Trace.WriteLine als RTF-Text aus.
		/// Farbig markiertes RTF-Format wird direkt an LogView verschickt, unmarkiertes RTF an DebugView.
		/// Diese Methode dient nur zu Testzwecken.
		/// </summary>
		///
		public void Debug(bool bBoxes)
		{
			DataSet.PrtMatches(this, bBoxes);
		}
		/// <summary>
		/// Gibt die Trefferliste über Trace.WriteLine als RTF-Text aus.
		/// Diese Methode dient nur zu Testzwecken.
		/// </summary>
		///
		public void Debug()
		{
			Debug(false);
		}

		#endregion
		#region Konstruktor

		internal RowMatchCollection(Lookup oLookup)
		{
			_oLookup		= oLookup;

			Init
			(

				GetItem,
				StartIteration,
				CanIterate,
				Next,
				StopIteration

			);

			// Counts the rows handed out so far; it drives the MaxMatchingRows cap and whether the
			// cursor has to advance.
			_iItems			= 0;
		}
		
		#endregion
		#region Interna

		/// <summary>
		/// Positioniert den <c>TabMatch</c> auf den Anfang.
		/// </summary>
		///
		void StartIteration()
		{
			_oTabMatch.FirstRow();
			// The first Next returns the row FirstRow has already positioned on, without calling
			// NextRow.
			_iItems			= 0;
		}
		/// <summary>
		/// Meldet, ob noch alle Instanzen der Klasse etwas sinnvolles liefern können.
		/// </summary>
		///
		bool CanIterate()
		{
			return _oLookup != null && !_oLookup.Disposed;
		}
		/// <summary>
		/// Nur für Imnterface ReadOnlyList erforderlich.
		/// </summary>
		///
		void StopIteration()
		{
		}
		/// <summary>
		/// Holt die nächste Trefferzeile.
		/// </summary>
		///
		long Next()
		{
			if (!CanIterate())
				return -1;

			// Zero or a negative value means no cap on the number of rows.
			if (_oLookup.MaxMatchingRows > 0)
			{
				if (_iItems >= _oLookup.MaxMatchingRows)
					return -1;
			}

			// The cursor advances only after the first row, because FirstRow already points at a
			// valid row.
			if (_iItems > 0 && !_oTabMatch.NextRow())
				return -1;

			_iItems++;

			return _oTabMatch.CurrRow();
		}
		/// <summary>
		/// Baut eine Zeilentreffernmeldung ab.
		/// </summary>
		///
		RowMatch GetItem(int iRow)
		{
			return new RowMatch(_oLookup, iRow);
		}

		#endregion

		internal TabMatch	_oTabMatch
		{
			get
			{
			return _oLookup._oTabMatch;
			}
		}
		internal Table _oTab
		{
			get
			{
				return _oLookup._oTab;
			}
		}
	}
}
