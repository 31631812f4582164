using System;
using System.Collections.Generic;
using System.ComponentModel;

using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.DContext
{

    /// <summary>
    /// Klasse für das Suchen von Tabellendaten.
    /// </summary>
    public class TableFinder
    {

        #region Private c'tor / Internal c'tor ...
        private BRAROZO.X4D.ScriptingSupport.Context.TableFinder _TableFinder;

        /// <summary>
        /// Internal, so scripts obtain instances through the framework rather than constructing
        /// them.
        /// </summary>
        internal TableFinder(String TableName, Zendelor.AddIn.DCore.SuperDoc SuperDoc, Zendelor.AddIn.DRID.RID Result)
        {
            // Null document or result wrappers are passed on as null instead of throwing here; how
            // the finder handles them is up to the scripting support class.
            _TableFinder = new BRAROZO.X4D.ScriptingSupport.Context.TableFinder(TableName,
                SuperDoc == null ? null : SuperDoc.m_InternalCOMObject,
                Result == null ? null : Result.m_InternalDerivedCOMObject);
        }
        #endregion

        #region Properties ...
        /// <summary>
        /// Gibt die Regionsnamen zurück, in denen sich Zeilen nach gueltigen Zeilen befinden duerfen.
        /// </summary>
        public HashSet<string> AboveRegions
        {
            // Returns the live set of the inner finder, so adding or removing names changes its
            // search behaviour directly.
            get { return _TableFinder.AboveRegions; }
        }

        /// <summary>
        /// Gibt die Regionsnamen für den Bereich unterhalb der Tabelle zurück.
        /// </summary>
        public HashSet<string> BelowRegions
        {
            // Live set; changes affect the next search.
            get { return _TableFinder.BelowRegions; }
        }

        /// <summary>
        /// Erzwingt eine Prüfung aller Tabellenfelder auf Vollständigkeit.
        /// </summary>
        public bool ForceCompleteCheck
        {
            get { return _TableFinder.ForceCompleteCheck; }
            set { _TableFinder.ForceCompleteCheck = value; }
        }

        /// <summary>
        /// Gibt die Regionsnamen mit zugehoeriger Boolscher Information zurück, um 'fuzzy' pruefen zu duerfen.
        /// </summary>
        public Dictionary<string, bool> FuzzyGeometrics
        {
            // Live dictionary; entries set here are read by the inner finder.
            get { return _TableFinder.FuzzyGeometrics; }
        }

        /// <summary>
        /// Gibt an, ob eine Tabelle gefunden wurde.
        /// </summary>
        public bool HasTable
        {
            get { return _TableFinder.HasTable; }
        }

        /// <summary>
        /// Gibt an, ob die Tabelle leer ist.
        /// </summary>
        public bool IsEmpty
        {
            get { return _TableFinder.IsEmpty; }
        }


        /// <summary>
        /// Schaltet bei Tableneumrechnung die Standardberechnungsart aus.
        /// </summary>
        public bool ReplaceDefault
        {
            get { return _TableFinder.ReplaceDefault; }
            set { _TableFinder.ReplaceDefault = value; }
        }


        /// <summary>
        /// Gibt Felder ohne Bezug auf Pflichtfelder mit zugehoeriger Boolscher Information zurück.
        /// </summary>
        public Dictionary<string, bool> Required
        {
            // Live dictionary; entries set here are read by the inner finder.
            get { return _TableFinder.Required; }
        }


        /// <summary>
        /// Erhält bzw. setzt die Suchkonfiguration.
        /// </summary>
        public string SearchConfiguration
        {
            get { return _TableFinder.SearchConfiguration; }
            set { _TableFinder.SearchConfiguration = value; }
        }
        #endregion

        #region Methods ...
        /// <summary>
        /// Fügt der Tabelle Zeilen hinzu.
        /// </summary>
        /// <remarks>
        /// Während des Prozesses in RIS erzeugt dieser Vorgang eine zusätzliche Tabellenzeile vor der finalen Tabelle, wenn zutreffend. 
        /// Ist der Suchvorgang beendet, ist diese Extrazeile der Tabelle letztendlich hinzugefügt. 
        /// Ein zweimaliges Ausführen der Funktion ist bei diesem Aufruf nicht möglich. 
        /// Auch wird die hinzugefügte Zeile bei diesem Aufruf nicht für den Suchvorgang asynchroner Suchfelder berücksichtigt.
        /// </remarks>
        public void AddRowsToTarget()
        {
            _TableFinder.AddRowsToTarget();
        }

        /// <summary>
        /// Fügt der Tabelle Zeilen hinzu.
        /// </summary>
        /// <param name="Mode">Wenn Mode = 0, dann wird das Flag 'doAdd' gesetzt, bei Mode == 1 wird 'doAdd' zurückgesetzt.</param>
        /// <remarks>
        /// Im Unterschied zu dem Aufruf, bei der kein Modus angegeben ist, hat dieser Aufruf folgende Eigenschaften:
        /// <para>Während des Prozesses in RIS erzeugt dieser Vorgang keine zusätzliche Tabellenzeile vor der finalen Tabelle. 
        /// Ist der Suchvorgang beendet, ist die Extrazeile der Tabelle letztendlich nicht hinzugefügt. 
        /// Ein zweimaliges Ausführen wird ebenfalls nicht verhindert. 
        /// Bei diesem Aufruf ist die jeweilige hinzugefügte Zeile für den Suchvorgang asynchroner Suchfelder berücksichtigt. 
        /// Deshalb können auch asynchrone Felder in der Zusatzzeile gefunden werden.</para>
        /// </remarks>
        public void AddRowsToTarget(int Mode)
        {
            _TableFinder.AddRowsToTarget(Mode);
        }

        /// <summary>
        /// Entfernt die Zeilen aus einer Tabelle, die nicht gültig sind.
        /// </summary>
        /// <remarks>
        /// Das bedeutet, dass bestimmte durch die Tabellen-Performanceregeln zugelassene Felder fehlen.
        /// </remarks>
        public void RemoveInvalidLinesFromTable()
        {
            _TableFinder.RemoveInvalidLinesFromTable();
        }

        /// <summary>
        /// Entfernt die Zeilen aus einer Tabelle, die nicht gültig sind.
        /// </summary>
        /// <param name="Mode">Der Modus.</param>
        /// <remarks>
        /// Das bedeutet, dass bestimmte durch die Tabellen-Performanceregeln zugelassene Felder fehlen.
        /// <para>Wenn Mode 0 ist, wird die Tabelle nicht neu berechnet, andernfalls wird sie neu berechnet.</para>
        /// </remarks>
        public void RemoveInvalidLinesFromTable(int Mode)
        {
            _TableFinder.RemoveInvalidLinesFromTable(Mode);
        }

        /// <summary>
        /// Passt eine Tabelle im Rahmen der Performanceregeln an, wobei ein als KeyColumn-Argument übergebener Regex-String verwendet wird.
        /// </summary>
        /// <param name="KeyColumn">Eine regulärer Ausdruck.</param>
        /// <param name="RemoveInvalidLinesAfterRebuild">Angabe, ob die nicht gültigen Zeilen nach der Neuberechnung entfernt werden sollen.</param>
        public void AdjustTableWithCandidateColumns(String KeyColumn, bool RemoveInvalidLinesAfterRebuild)
        {
            _TableFinder.AdjustTableWithCandidateColumns(KeyColumn, RemoveInvalidLinesAfterRebuild);
        }

        /// <summary>
        /// Löscht den Inhalt einer Spalte aus der Tabelle.
        /// </summary>
        /// <param name="ColName">Die Spalte.</param>
        public void ClearColumn(String ColName)
        {
            _TableFinder.ClearColumn(ColName);
        }

        /// <summary>
        /// Entfernt die Zeilen aus der Tabelle.
        /// </summary>
        public void ClearRows()
        {
            _TableFinder.ClearRows();
        }

        /// <summary>
        /// Startet den Suchvorgang.
        /// </summary>
        public virtual void DoSearch()
        {
            _TableFinder.DoSearch();
        }

        /// <summary>
        /// Startet den Suchvorgang.
        /// </summary>
        /// <param name="ConfigName">Name der Konfiguration.</param>
        public void DoSearch(String ConfigName)
        {
            _TableFinder.DoSearch(ConfigName);
        }

        /// <summary>
        /// Entfernt die guten Tabellenzeilen.
        /// </summary>
        public void DoSearchGoodLines()
        {
            _TableFinder.DoSearchGoodLines();
        }

        /// <summary>
        /// Entfernt die guten Tabellenzeilen.
        /// </summary>
        /// <param name="ConfigName">Name der Konfiguration.</param>
        public void DoSearchGoodLines(String ConfigName)
        {
            _TableFinder.DoSearchGoodLines(ConfigName);
        }

        /// <summary>
        /// Die eigentliche Tabellenberechnung.
        /// </summary>
        /// <param name="KeyColumn">Die Key-Spalte.</param>
        public void ProcessTableOnlyByColumnDefinitionsAndGeometry(String KeyColumn)
        {
            _TableFinder.ProcessTableOnlyByColumnDefinitionsAndGeometry(KeyColumn);
        }

        /// <summary>
        /// Entfernt die Zeilen aus der Tabelle, die überlappen.
        /// </summary>
        public void RemoveOverlappingLinesFromTable()
        {
            // Mode 0 with an empty region is the default; subclasses overriding the two-argument
            // overload also change this call.
            RemoveOverlappingLinesFromTable(0, string.Empty);
        }

        /// <summary>
        /// Entfernt die Zeilen aus der Tabelle, die überlappen.
        /// </summary>
        /// <param name="Mode">Der Modus.</param>
        /// <param name="FilledRegion">Die Regionen.</param>
        public virtual void RemoveOverlappingLinesFromTable(int Mode, string FilledRegion)
        {
            _TableFinder.RemoveOverlappingLinesFromTable(Mode, FilledRegion);
        }

        /// <summary>
        /// Sortiere die Reihen von oben nach unten.
        /// </summary>
        public virtual void SortRows()
        {
            _TableFinder.SortRows();
        }

        /// <summary>
        /// Generiert die BoundingBoxes der Zeilen einer Tabelle.
        /// </summary>
        /// <param name="TargetTable">Die Ziel-Tabelle.</param>
        public static void SetRowBoundingBoxes(Zendelor.AddIn.DRID.Table TargetTable)
        {
            // Static: works on any table, not only on the one held by this instance.
            BRAROZO.X4D.ScriptingSupport.Context.TableFinder.SetRowBoundingBoxes(TargetTable == null ? null : TargetTable.m_InternalDerivedCOMObject);
        }

        /// <summary>
        /// Gibt den Regelnamen zurück, bei dem die Zeilenprüfung insgesamt fehlgeschlagen ist, oder einen Leerstring im anderen Fall.
        /// </summary>
        /// <param name="CurrentRow">Die Zeile.</param>
        /// <returns></returns>
        public string CheckRule(Zendelor.AddIn.DRID.Row CurrentRow)
        {
            // An empty string means every rule passed; a non-empty one names the failing rule.
            return _TableFinder.CheckRule(CurrentRow == null ? null : CurrentRow.m_InternalCOMObject);
        }

        /// <summary>
        /// Überprüft eine Tabellenzeile gegen einen bestimmten Regelnamen.
        /// </summary>
        /// <param name="RuleName">Der Name der Regel.</param>
        /// <param name="CurrentRow">Die Zeile.</param>
        /// <returns></returns>
        public bool CheckRule(string RuleName, Zendelor.AddIn.DRID.Row CurrentRow)
        {
            return _TableFinder.CheckRule(RuleName, CurrentRow == null ? null : CurrentRow.m_InternalCOMObject);
        }

        /// <summary>
        /// Verteilt Kandidaten (aus einem Suchergebnis) in einer bestimmten Tabellenspalte.
        /// </summary>
        /// <returns>Gibt die Anzahl der neu eingesetzten Kandidaten zurück.</returns>
        /// <param name="SearchResult">Das Suchergebnis</param>
        /// <param name="ColumnName">Die Spalte</param>
        public int PropagateCandidates(string ColumnName, SearchResult SearchResult)
        {
            // Converts to the search field type per call; a null result is passed on as null.
            return _TableFinder.PropagateCandidates(ColumnName, SearchResult == null ? null : SearchResult.ConvertToSF2SearchResult());
        }

        /// <summary>
        /// Verteilt Kandidaten (aus einem Suchergebnis) in einer bestimmten Tabellenspalte.
        /// </summary>
        /// <returns>Gibt die Anzahl der neu eingesetzten Kandidaten zurück.</returns>
        /// <param name="Matches">Kandidaten dargestellt als SimpleMatches</param>
        /// <param name="ColumnName">Die Spalte</param>
        public int PropagateCandidates(string ColumnName, List<SimpleMatch> Matches)
        {
            // Null stays null so the inner finder sees "no list" rather than an empty one.
            List<BRAROZO.X4D.SearchField2.Interface.SimpleMatch> convertedSimpleMatches = null;
            if (Matches != null)
            {
                // Each element is converted; null elements stay null through
                // ConvertToSF2SimpleMatch.
                Converter<SimpleMatch, BRAROZO.X4D.SearchField2.Interface.SimpleMatch> converter = ConvertToSF2SimpleMatch;
                convertedSimpleMatches = Matches.ConvertAll<BRAROZO.X4D.SearchField2.Interface.SimpleMatch>(converter);
            }
            return _TableFinder.PropagateCandidates(ColumnName, convertedSimpleMatches);
        }

        /// <summary>
        /// Wie PropagateUp, verteilt aber Kandidaten nach unten.
        /// </summary>
        /// <returns>Gibt die Anzahl der neu gesetzten Kandidaten zurück.</returns>
        /// <param name="Matches">Kandidaten dargestellt als SimpleMatches.</param>
        /// <param name="ColumnName">Die Tabellenspalte.</param>
        /// <param name="IncludeAboveRow">Einbeziehen die direkt darüber liegenden Zeile.</param>
        public int PropagateDown(string ColumnName, List<SimpleMatch> Matches, bool IncludeAboveRow)
        {
            // Same conversion as PropagateCandidates; a null list stays null.
            List<BRAROZO.X4D.SearchField2.Interface.SimpleMatch> convertedSimpleMatches = null;
            if (Matches != null)
            {
                Converter<SimpleMatch, BRAROZO.X4D.SearchField2.Interface.SimpleMatch> converter = ConvertToSF2SimpleMatch;
                convertedSimpleMatches = Matches.ConvertAll<BRAROZO.X4D.SearchField2.Interface.SimpleMatch>(converter);
            }
            return _TableFinder.PropagateDown(ColumnName, convertedSimpleMatches, IncludeAboveRow);
        }

        /// <summary>
        /// Wie PropagateUp, verteilt aber Kandidaten nach unten.
        /// </summary>
        /// <returns>Gibt die Anzahl der neu gesetzten Kandidaten zurück.</returns>
        /// <param name="SearchResult">Kandidaten dargestellt als SimpleMatches.</param>
        /// <param name="ColumnName">Die Tabellenspalte.</param>
        /// <param name="IncludeAboveRow">Einbeziehen die direkt darüber liegenden Zeile.</param>
        public int PropagateDown(string ColumnName, SearchResult SearchResult, bool IncludeAboveRow)
        {
            return _TableFinder.PropagateDown(ColumnName, SearchResult == null ? null : SearchResult.ConvertToSF2SearchResult(), IncludeAboveRow);
        }

        /// <summary>
        /// Verteilt Kandidaten (aus einem Suchergebnis) in einer bestimmten Tabellenspalte.
        /// </summary>
        /// <returns>Gibt die Anzahl der neu eingesetzten Kandidaten zurück.</returns>
        /// <param name="Matches">Die Kandidaten dargestellt als SimpleMatches</param>
        /// <param name="ColumnName">Die Spalte</param>
        public int PropagateUp(string ColumnName, List<SimpleMatch> Matches)
        {
            // Same conversion as PropagateCandidates; a null list stays null.
            List<BRAROZO.X4D.SearchField2.Interface.SimpleMatch> convertedSimpleMatches = null;
            if (Matches != null)
            {
                Converter<SimpleMatch, BRAROZO.X4D.SearchField2.Interface.SimpleMatch> converter = ConvertToSF2SimpleMatch;
                convertedSimpleMatches = Matches.ConvertAll<BRAROZO.X4D.SearchField2.Interface.SimpleMatch>(converter);
            }
            return _TableFinder.PropagateUp(ColumnName, convertedSimpleMatches);
        }

        /// <summary>
        /// Verteilt Kandidaten (aus einem Suchergebnis) in einer bestimmten Tabellenspalte.
        /// </summary>
        /// <returns>Gibt die Anzahl der neu eingesetzten Kandidaten zurück.</returns>
        /// <param name="SearchResult">Das Suchergebnis</param>
        /// <param name="ColumnName">Die Spalte</param>
        public int PropagateUp(string ColumnName, SearchResult SearchResult)
        {
            return _TableFinder.PropagateUp(ColumnName, SearchResult == null ? null : SearchResult.ConvertToSF2SearchResult());
        }
        #endregion

        #region Private ...
        /// <summary>
        /// Used as a Converter delegate in ConvertAll, which does not skip null elements, hence the
        /// explicit null check.
        /// </summary>
        private static BRAROZO.X4D.SearchField2.Interface.SimpleMatch ConvertToSF2SimpleMatch(Zendelor.AddIn.DCore.SimpleMatch match)
        {
            if(match == null)
            {
                return null;
            }
            return match.ConvertToSF2SimpleMatch();
        }
        #endregion

        #region Subklassen ...
        /// <summary>
        /// Created lazily on first access and then reused for the lifetime of this finder.
        /// </summary>
        TableFinder.VerifyOnly _ForVerifyOnly;

        /// <summary>
        /// Gibt einen Namensraum für VerifyOnly-Funktionen der Klasse TableFinder.
        /// </summary>
        public TableFinder.VerifyOnly ForVerifyOnly
        {
            get
            {
                // Not thread-safe: concurrent first reads may create two instances, which is
                // harmless because both wrap the same inner finder.
                if (_ForVerifyOnly == null)
                {
                    _ForVerifyOnly = new TableFinder.VerifyOnly(_TableFinder);
                }
                return _ForVerifyOnly;
            }
        }

        /// <summary>
        /// Namensraum für VerifyOnly-Funktionen der Klasse TableFinder.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public class VerifyOnly
        {
            private BRAROZO.X4D.ScriptingSupport.Context.TableFinder _VerifyScopeTableFinder;
            internal VerifyOnly(BRAROZO.X4D.ScriptingSupport.Context.TableFinder TableFinder)
            {
                // Shares the inner finder with the owning TableFinder, so verify calls see the
                // same table state.
                _VerifyScopeTableFinder = TableFinder;
            }
            /// <summary>
            /// Durchsucht die Tabelle.
            /// </summary>
            public bool DoSearchUsingCurrentLineAsReference()
            {
                return _VerifyScopeTableFinder.ForVerifyOnly.DoSearchUsingCurrentLineAsReference();
            }
        }
        #endregion
    }

}
