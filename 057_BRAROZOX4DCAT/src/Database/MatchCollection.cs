using System;

using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.Database
{
	/// <summary>
	/// Collection of matches for a specified text interpreted as key values.<br/>
	/// A new instance is returned by the imperative method <see cref="Column.GetMatches(BRAROZO.X4D.CAT.FreeText.FreeText,int,int,BRAROZO.X4D.CAT.Database.Options)"/>
	/// or <see cref="Column.GetMatches(string,BRAROZO.X4D.CAT.Database.Options)"/>.
	/// </summary>
	public class MatchCollection : ReadOnlyList<Match>, IDisposable
	{
		/// <summary>
		/// Holds the raw input only for collections built from a string; it is null when the
		/// collection wraps a given FreeText.
		/// </summary>
		string		_sInput;
		Options		_oOptions;
		Column		_oCol;
		Column		_oAuxCol;
		KeyMatchIt	_oKeyMatchIt;

		/// <summary>
		/// Owned FreeText built from the string input; only this one is disposed here, never the
		/// caller's FreeText.
		/// </summary>
		FreeText.FreeText	_oLocFreeText;
		FreeText.FreeText	_oFreeText;

		/// <summary>
		/// Liefert <c>true</c>, wenn ein aus der Zeichenkette gebildeter Freitext existiert.
		/// </summary>
		public bool IsFromString
		{
			get
			{
				return _oLocFreeText != null;
			}
		}

		#region Debuggen

		/// <summary>
		/// Gibt die Matches über <c>Trace.WriteLine</c> als RTF-Text aus.<br/>
		/// Farbig markiertes RTF-Format wird direkt an LogView verschickt, unmarkiertes RTF an DebugView.<br/>
		/// Diese Methode dient nur zu Testzwecken.
		/// </summary>
		public void Debug(bool bBoxes)
		{
			DataSet.PrtMatches(this, bBoxes);
		}
		/// <summary> Gibt die Matches über <c>Trace.WriteLine</c> als RTF-Text aus. </summary>
		public void Debug()
		{
			Debug(false);
		}

		/// <summary>
		/// Gibt alle Ressourcen, die von der Instanz belegt wurden, frei.
		/// </summary>
		///
		public void Dispose()
		{
			// Disposes only the FreeText this collection created itself; a FreeText passed in by
			// the caller stays with the caller.
			if (_oLocFreeText != null)
			{
				_oLocFreeText.Dispose();
				_oLocFreeText = null;
			}
		}

		#endregion
		#region Konstruktor

		/// <summary>
		/// Initialisiert die View mit einem Pseudo-FreeText
		/// </summary>
		///
		internal MatchCollection(FreeText.FreeText oFreeText, Column oCol, Options oOptions)
		{
			_oCol					= oCol;
			_oOptions				= oOptions;
			_oFreeText				= oFreeText;

			Init
			(

				GetItem,
				StartIteration,
				CanIterate,
				Next,
				StopIteration

			);
		}

		/// <summary>
		/// Initialisiert die View mit einem freien Text.
		/// </summary>
		///
		internal MatchCollection(string sInput, Column oCol, Options oOptions)
		{
			_oCol					= oCol;
			_oOptions				= oOptions;
			_sInput					= sInput;

			// A null input is turned into an empty string, so InitString still builds a FreeText
			// and the iteration can start.
			if (_sInput == null)
				_sInput	= "";

			Init
			(

				GetItem,
				StartIteration,
				CanIterate,
				Next,
				StopIteration

			);
		}

		#endregion
		#region Interna

		/// <summary>
		/// Erzeugt falls erforderlich einen Freitext aus der Zeichenkette.
		/// </summary>
		///
		void InitString()
		{
			// Null only in the FreeText constructor path, where _oFreeText is already set by the
			// caller.
			if (_sInput == null)
				return;

			_oLocFreeText			= new FreeText.FreeText();
			_oLocFreeText.InitWithString(_sInput);
			_oFreeText				= _oLocFreeText;
		}
		/// <summary>
		/// Gibt einen aus der Zeichenkette gebildeten Freitext wieder frei.
		/// </summary>
		///
		void ReleaseString()
		{
			if (_oLocFreeText == null)
				return;

			// _oLocFreeText keeps pointing at the disposed instance, so IsFromString stays true
			// after a release.
			_oLocFreeText.Dispose();
			_oFreeText				= null;
		}

		#endregion
		#region Iterator-Interface

		/// <summary>
		/// Startet den eigentlichen Such-Iterator und sorgt dafür,
		/// daß ein im Input-Objekt enthaltener UTF-16-String in einen FreeText umgewandelt wird.
		/// </summary>
		///
		void StartIteration()
		{
			// Ends any running iterator and releases the string FreeText first, so a restart never
			// leaks the previous KeyMatchIt.
			StopIteration();
			InitString();

			_oKeyMatchIt			= new KeyMatchIt();
			_oDataSet.InitKeyMatch(_oKeyMatchIt, _oCol, _oFreeText, _oOptions);
			
			// A column name starting with a carriage return marks an auxiliary column, and from
			// then on key ids are resolved against that column.
			string sColumn			= _oKeyMatchIt.ColumnName();

			if (sColumn != null && sColumn.StartsWith("\r"))
				_oAuxCol			= _oCol.Table.AllColumns[sColumn];
		}
		/// <summary>
		/// Gibt alle von der KeyMatchIt belegten Ressourcen wieder frei.
		/// Bei wiederholtem Aufruf, ohne daß der Iterator zwischenzeitlich mit intialisiert wurde, passiert nichts.
		/// </summary>
		///
		void StopIteration()
		{
			ReleaseString();

			if (_oKeyMatchIt != null)
				_oKeyMatchIt.Dispose();

			_oKeyMatchIt			= null;
		}
		/// <summary>
		/// Falls noch ein Matching-Iterator existiert, wird dies zurückgegeben.
		/// </summary>
		///
		bool CanIterate()
		{
			return _oKeyMatchIt != null && !_oKeyMatchIt.Disposed;
		}
		/// <summary>
		/// Berechnet den nächstn Treffer und gibt seine Key-Id zurück. Falls nichts gefunden wurde, wird eine negative Zahl zurückgegeben.
		/// </summary>
		///
		long Next()
		{
			if (!CanIterate())
				return -1;

			if (!_oKeyMatchIt.Next())
				return -1;

			return _oKeyMatchIt.LastKey();
		}
		/// <summary>
		/// Wandelt eine Key-Id in ein Value-Objekt um.
		/// </summary>
		///
		Value GetKey(int iKey)
		{
			if (_oAuxCol == null)
				return _oCol.GetKey(iKey);
			else
				return _oAuxCol.GetKey(iKey);
		}
		/// <summary>
		/// Baut das aktuelle Match ab.
		/// </summary>
		///
		Match GetItem(int iKey)
		{
			using (MatchInfoArr oArr = new MatchInfoArr())
			{
				if (iKey >= 0)
				{
					if (CanIterate())
					{
						// The current key already sits in the iterator; any other key has to be
						// checked again before its match info is written.
						if (iKey == _oKeyMatchIt.LastKey() || _oKeyMatchIt.CheckMatch(iKey))
							_oKeyMatchIt.WriteMatchInfo(oArr);
					}
					else
					{
						try
						{
							// With no live iterator, a short-lived one is started just to check
							// this key, then torn down again.
							StartIteration();

							if (_oKeyMatchIt.CheckMatch(iKey))
								_oKeyMatchIt.WriteMatchInfo(oArr);
						}
						finally
						{
							StopIteration();
							// StopIteration released the string FreeText, so it is built again
							// because the new Match keeps a reference to _oFreeText.
							InitString();
						}
					}
				}

				// A negative key still yields a Match, only with empty match info.
				Match oMatch	= new Match(GetKey(iKey), _oFreeText);

				oMatch._oMatchInfo		= oArr.Get();
				return oMatch;
			}
		}

		#endregion

		internal DataSet _oDataSet
		{
			get
			{
				return _oCol._oDataSet;
			}
		}
	}
}
