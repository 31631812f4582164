/*
 * Holds the editable settings of one search field. It keeps one search-engine Configuration per
 * search kind (regexp, column match, date, number, table lookup, barcode, key-value), and the
 * current search type picks the active one. The public constructor also builds two step objects,
 * the key step and the value step, which together make up a key-value search. ResetConfiguration
 * fills every kind with fresh defaults. LoadBaseSearchConfigFinished instead takes Configuration
 * objects that already have content, binds the first search of each to the typed properties and
 * turns nulls into empty values. Property setters edit those typed objects in place, and the
 * owning SearchField is told of some changes through RaisePropertyChangedEvent.
 */
using System;
using System.Collections.Generic;
using Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.Search;
using ScanMode = BRAROZO.X4D.CAT.Search.ScanMode;

namespace Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities
{
	/// <summary>
	/// Kept out of COM type export even if the assembly is COM-visible.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class SearchFieldConfig
	{
		/// <summary>
		/// Index 0 is the key step and index 1 the value step, the same objects the constructor
		/// puts into SearchMultiKey and SearchMultiValue; it stays null in the step objects
		/// themselves.
		/// </summary>
		private SearchFieldConfig[] _searchStepConfigs;

		/// <summary>
		/// Decides which per-kind configuration is active; searchConfig, ToString, the
		/// selection-mode methods and the Get* collectors all switch on it.
		/// </summary>
		private SearchType _searchType;
		/// <summary>
		/// Owner that receives change notifications; null in the step objects, so there
		/// GetSelectionMode returns 0 and SetSelectionMode does nothing.
		/// </summary>
		private SearchField _searchField;

		/// <summary>
		/// Used only for the two step objects, which then get only initBase: no step array, no
		/// ConfigKeyValueSearch and no owner.
		/// </summary>
		private SearchFieldConfig()
		{

		}

		/// <summary>
		/// After construction the typed searches (RegExpSearchConfig and the others) are still
		/// null; ResetConfiguration or LoadBaseSearchConfigFinished has to run before members that
		/// dereference them, such as GetSelectionMode.
		/// </summary>
		public SearchFieldConfig(SearchField searchField, SearchType searchType)
		{
			initBase(searchType);
			_searchField = searchField;
			ConfigKeyValueSearch = new Configuration();
			// Both steps start as Regexp; ModifySearchType or initKeyValueSearchStep sets their
			// real types later.
			SearchMultiKey = new SearchFieldConfig();
			SearchMultiKey.initBase(SearchType.Regexp);
			SearchMultiValue = new SearchFieldConfig();
			SearchMultiValue.initBase(SearchType.Regexp);
			_searchStepConfigs = new[] { SearchMultiKey, SearchMultiValue };
			// The starts keep their default 0.0, so both search areas span 0 to 1.
			BarcodeTypes = BarcodeTypes.Any;
			VerticalSearchAreaEnd = 1.0;
			HorizontalSearchAreaEnd = 1.0;
		}

		/// <summary>
		/// Creates an empty Configuration for every kind except key-value, which only the public
		/// constructor adds.
		/// </summary>
		private void initBase(SearchType searchType)
		{
			_searchType = searchType;
			ConfigRegExpSearch = new Configuration();
			ConfigColumnSearch = new Configuration();
			ConfigDateSearch = new Configuration();
			ConfigNumberSearch = new Configuration();
			ConfigTableSearch = new Configuration();
			ConfigBarcodeSearch = new Configuration();
		}

		/// <summary>
		/// Each typed search below is meant to be entry 0 of its Config* list, or the lookup or
		/// barcode slot, so edits made through it show up in the Configuration that is handed out.
		/// </summary>
		public RexpSearch RegExpSearchConfig { get; set; }
		public Configuration ConfigRegExpSearch { get; set; }
		public ColumnSearch ColumnSearchConfig { get; set; }
		public Configuration ConfigColumnSearch { get; set; }
		public DateSearch DateSearchConfig { get; set; }
		public Configuration ConfigDateSearch { get; set; }
		public ColumnInputValueWrapper DateSearch_RefDateConfig { get; set; }
		public string DateSearch_MonthNamesTable { get; set; }
		public NumberSearch NumberSearchConfig { get; set; }
		public Configuration ConfigNumberSearch { get; set; }
		public TableSearch TableSearchConfig { get; set; }
		public Configuration ConfigTableSearch { get; set; }
		public BarcodeSearch BarcodeSearchConfig { get; set; }
		public Configuration ConfigBarcodeSearch { get; set; }
		public BarcodeTypes BarcodeTypes { get; set; }
		public Configuration ConfigKeyValueSearch { get; set; }
		public SearchFieldConfig SearchMultiKey { get; set; }
		public SearchFieldConfig SearchMultiValue { get; set; }

		/// <summary>
		/// Example result: " DocSearchMode=WholeDocument V=[0-1] H=[0-1] regexp=\d+". DocSearchMode
		/// is read from the active configuration.
		/// </summary>
		public override string ToString()
		{
			string s = " DocSearchMode=" + (ScanMode)DocSearchMode + " V=[" + VerticalSearchAreaStart + "-" + VerticalSearchAreaEnd + "] H=[" + HorizontalSearchAreaStart + "-" + HorizontalSearchAreaEnd + "]";
			return s + toString();
		}

		/// <summary>
		/// Adds only the type-specific part. For key-value it calls the steps' private toString, so
		/// their mode and search area are not shown. For None it returns an empty string.
		/// </summary>
		private string toString()
		{
			string s = string.Empty;

			switch (_searchType)
			{
				case SearchType.Regexp:
					s += " regexp=" + RxRegExp;
					break;
				case SearchType.ColumnMatch:
					s += " table=" + CmTable + "/" + CmColumn;
					break;
				case SearchType.Date:
					s += " [*date*]";
					break;
				case SearchType.Number:
					s += " [*number*]";
					break;
				case SearchType.TableMatch:
					s += " table=" + TbTable;
					break;
				case SearchType.Barcode:
					s += " [*barcode*]";
					break;
				case SearchType.KeyValue:
					if (SearchMultiKey != null && SearchMultiValue != null)
					{
						s += " key-value[" + SearchMultiKey.toString() + ", " + SearchMultiValue.toString() + "]";
					}
					else
					{
						s += " key-value[]";
					}
					break;
			}

			return s;
		}

		/// <summary>
		/// Each typed search is created fresh and becomes the only entry of its list. The table and
		/// barcode searches go into single slots instead. ConfigBarcodeSearch is replaced by a new
		/// Configuration, while the other Config* objects are kept and cleared.
		/// </summary>
		internal void ResetConfiguration(ScanMode searchMode)
		{
			RegExpSearchConfig = new RexpSearch();
			// The pattern and ignore characters are set to empty strings so later readers get text
			// rather than null.
			RegExpSearchConfig.Pattern = string.Empty;
			RegExpSearchConfig.Options.IgnoreInputCharacters = new CharSet(string.Empty);
			RegExpSearchConfig.Options.IgnoreInputCharacters.SimpleString = string.Empty;
			initReplacements(RegExpSearchConfig.Options.Replacements, true);
			ConfigRegExpSearch.SimpleSearchList.Clear();
			ConfigRegExpSearch.SimpleSearchList.Add(RegExpSearchConfig);

			ColumnSearchConfig = new ColumnSearch();
			initColumnSearchOptions(ColumnSearchConfig.Options);
			// Umlaut expansion and word boundaries are applied only to a freshly reset column
			// search; loading does not call this, so loaded values are kept.
			initNewColumnSearchOptions(ColumnSearchConfig.Column, ColumnSearchConfig.Options);
			ConfigColumnSearch.SimpleSearchList.Clear();
			ConfigColumnSearch.SimpleSearchList.Add(ColumnSearchConfig);

			DateSearchConfig = new DateSearch();
			initReplacements(DateSearchConfig.Options.Replacements, true);
			ConfigDateSearch.SimpleSearchList.Clear();
			ConfigDateSearch.SimpleSearchList.Add(DateSearchConfig);
			DateSearch_RefDateConfig = new ColumnInputValueWrapper();
			DateSearch_MonthNamesTable = string.Empty;

			NumberSearchConfig = new NumberSearch();
			initReplacements(NumberSearchConfig.Options.Replacements, true);
			// The decimal separator comes from a default Char converted to string.
			NumberSearchConfig.DecimalSeparator = (string)new BRAROZO.X4D.CAT.Char();
			ConfigNumberSearch.SimpleSearchList.Clear();
			ConfigNumberSearch.SimpleSearchList.Add(NumberSearchConfig);

			TableSearchConfig = new TableSearch();
			if (TableSearchConfig.Table == null) TableSearchConfig.Table = string.Empty;
			ConfigTableSearch.SimpleLookup = TableSearchConfig;
			// Starts empty; TbAddColumn adds one entry for each column.
			TableColumnInputValues = new Dictionary<string, ColumnExtConfig>();

			BarcodeSearchConfig = new BarcodeSearch();
			initBarcodeCfg(BarcodeSearchConfig.Options, true);

			ConfigBarcodeSearch = new Configuration();
			ConfigBarcodeSearch.SimpleBarcodeSearch = BarcodeSearchConfig;

			// The steps are reset only when the field is currently key-value; otherwise they keep
			// their old state.
			if (_searchType == SearchType.KeyValue)
			{
				// Each step is reset with ScanMode.WholeDocument whatever searchMode is passed; only the
				// outer configurations below take searchMode.
				_searchStepConfigs[0].ResetConfiguration(ScanMode.WholeDocument);
				_searchStepConfigs[1].ResetConfiguration(ScanMode.WholeDocument);
			}

			// Every kind gets the same mode, including the barcode Configuration that was just
			// replaced and would otherwise keep its own default.
			ConfigRegExpSearch.DocSearchMode = searchMode;
			ConfigColumnSearch.DocSearchMode = searchMode;
			ConfigDateSearch.DocSearchMode = searchMode;
			ConfigNumberSearch.DocSearchMode = searchMode;
			ConfigTableSearch.DocSearchMode = searchMode;
			ConfigBarcodeSearch.DocSearchMode = searchMode;
			// ConfigKeyValueSearch is null in the step objects, hence the check.
			if (ConfigKeyValueSearch != null) ConfigKeyValueSearch.DocSearchMode = searchMode;
		}

		/// <summary>
		/// Expects the Config* objects to already hold content. For each kind it makes sure at
		/// least one search exists, binds the typed property to entry 0, and fills nulls only, so
		/// set values survive (reset=false). Any entries after the first stay in the list but are
		/// not bound.
		/// </summary>
		internal void LoadBaseSearchConfigFinished()
		{
			if (ConfigRegExpSearch.SimpleSearchList.Count == 0) ConfigRegExpSearch.SimpleSearchList.Add(new RexpSearch());
			RegExpSearchConfig = (RexpSearch)ConfigRegExpSearch.SimpleSearchList[0];
			if (RegExpSearchConfig.Options.IgnoreInputCharacters == null) RegExpSearchConfig.Options.IgnoreInputCharacters = new CharSet(string.Empty);
			if (RegExpSearchConfig.Options.IgnoreInputCharacters.SimpleString == null) RegExpSearchConfig.Options.IgnoreInputCharacters.SimpleString = string.Empty;
			initReplacements(RegExpSearchConfig.Options.Replacements, false);

			if (ConfigColumnSearch.SimpleSearchList.Count == 0) ConfigColumnSearch.SimpleSearchList.Add(new ColumnSearch());
			ColumnSearchConfig = (ColumnSearch)ConfigColumnSearch.SimpleSearchList[0];
			initColumnSearchOptions(ColumnSearchConfig.Options);

			if (ConfigDateSearch.SimpleSearchList.Count == 0) ConfigDateSearch.SimpleSearchList.Add(new DateSearch());
			DateSearchConfig = (DateSearch)ConfigDateSearch.SimpleSearchList[0];
			initReplacements(DateSearchConfig.Options.Replacements, false);
			if (DateSearch_RefDateConfig == null) DateSearch_RefDateConfig = new ColumnInputValueWrapper();
			if (DateSearch_MonthNamesTable == null) DateSearch_MonthNamesTable = string.Empty;

			if (ConfigNumberSearch.SimpleSearchList.Count == 0) ConfigNumberSearch.SimpleSearchList.Add(new NumberSearch());
			NumberSearchConfig = (NumberSearch)ConfigNumberSearch.SimpleSearchList[0];
			if (NumberSearchConfig.DecimalSeparator == null) NumberSearchConfig.DecimalSeparator = (string)new BRAROZO.X4D.CAT.Char();
			initReplacements(NumberSearchConfig.Options.Replacements, false);

			if (ConfigTableSearch.SimpleLookup == null) ConfigTableSearch.SimpleLookup = new TableSearch();
			TableSearchConfig = ConfigTableSearch.SimpleLookup;
			if (TableSearchConfig.Table == null) TableSearchConfig.Table = string.Empty;
			TableColumnInputValues = new Dictionary<string, ColumnExtConfig>();
			// Rebuilds one fresh ColumnExtConfig per column. The dictionary compares keys
			// case-sensitively, and Add throws ArgumentException if two columns share exactly the
			// same name.
			foreach (var col in TableSearchConfig.Columns)
			{
				if (col.Tag == null) col.Tag = string.Empty;
				initColumnSearchOptions(col.Options);
				TableColumnInputValues.Add(col.Column, new ColumnExtConfig());
			}

			// An empty key-value list means no key-value search is stored, and it is skipped; any
			// count other than two is rejected before the steps are touched.
			if (ConfigKeyValueSearch != null && ConfigKeyValueSearch.SimpleSearchList.Count > 0)
			{
				if (ConfigKeyValueSearch.SimpleSearchList.Count != 2) throw new Exception("Invalid configuration for key-value search");
				initKeyValueSearchStep(0);
				initKeyValueSearchStep(1);
			}

			if (ConfigBarcodeSearch.SimpleBarcodeSearch == null) ConfigBarcodeSearch.SimpleBarcodeSearch = new BarcodeSearch();
			BarcodeSearchConfig = ConfigBarcodeSearch.SimpleBarcodeSearch;
			initBarcodeCfg(BarcodeSearchConfig.Options, false);
		}

		/// <summary>
		/// With reset=true both strings become empty. With reset=false only nulls are replaced, so
		/// a UserString of "x" stays "x".
		/// </summary>
		private void initReplacements(Replacements replacements, bool reset)
		{
			if (reset || replacements.UserString == null) replacements.UserString = string.Empty;
			if (reset || replacements.UserString2 == null) replacements.UserString2 = string.Empty;
		}

		/// <summary>
		/// Same rule as initReplacements. The last line works on this object's own BarcodeTypes,
		/// not on cfg, and turns Error into Any.
		/// </summary>
		private void initBarcodeCfg(BRAROZO.X4D.CAT.Extended.BarcodeSearch cfg, bool reset)
		{
			if (reset || cfg.RecoName == null) cfg.RecoName = string.Empty;
			if (reset || cfg.Table == null) cfg.Table = string.Empty;
			if (reset || cfg.Column == null) cfg.Column = string.Empty;
			if (reset || cfg.FilterColumn == null) cfg.FilterColumn = string.Empty;
			if (reset || cfg.FilterValue == null) cfg.FilterValue = string.Empty;
			if (reset || cfg.TypeRegex == null) cfg.TypeRegex = string.Empty;
			if (reset || cfg.ValueRegex == null) cfg.ValueRegex = string.Empty;
			if (reset || BarcodeTypes == BarcodeTypes.Error) BarcodeTypes = BarcodeTypes.Any;
		}

		/// <summary>
		/// Sets the step object's type and appends the stored step to that type's list.
		/// LoadBaseSearchConfigFinished on the step then binds entry 0 of that list to its typed
		/// property. Table, barcode and key-value steps throw.
		/// </summary>
		private void initKeyValueSearchStep(int step)
		{
			SearchStep src = ConfigKeyValueSearch.SimpleSearchList[step];
			SearchFieldConfig dest = _searchStepConfigs[step];
			switch (src.Type)
			{
				case BRAROZO.X4D.CAT.Search.SearchType.Regexp:
					dest.SetSearchType(SearchType.Regexp);
					dest.ConfigRegExpSearch.SimpleSearchList.Add(src);
					break;
				case BRAROZO.X4D.CAT.Search.SearchType.Column_Match:
					dest.SetSearchType(SearchType.ColumnMatch);
					dest.ConfigColumnSearch.SimpleSearchList.Add(src);
					break;
				case BRAROZO.X4D.CAT.Search.SearchType.Date:
					dest.SetSearchType(SearchType.Date);
					dest.ConfigDateSearch.SimpleSearchList.Add(src);
					break;
				case BRAROZO.X4D.CAT.Search.SearchType.Number:
					dest.SetSearchType(SearchType.Number);
					dest.ConfigNumberSearch.SimpleSearchList.Add(src);
					break;
				default:
					throw new InvalidOperationException("Search step type " + src.Type + " could not be handled");
			}
			dest.LoadBaseSearchConfigFinished();
		}

		/// <summary>
		/// Only fills nulls with empty values and never overrides what is set.
		/// </summary>
		private void initColumnSearchOptions(BRAROZO.X4D.CAT.Database.Options Options)
		{
			if (Options.IgnoreDictionaryCharacters == null) Options.IgnoreDictionaryCharacters = new CharSet(string.Empty);
			if (Options.IgnoreDictionaryCharacters.SimpleString == null) Options.IgnoreDictionaryCharacters.SimpleString = string.Empty;
			if (Options.IgnoreInputCharacters == null) Options.IgnoreInputCharacters = new CharSet(string.Empty);
			if (Options.IgnoreInputCharacters.SimpleString == null) Options.IgnoreInputCharacters.SimpleString = string.Empty;
			if (Options.FilterRegex == null) Options.FilterRegex = string.Empty;
			if (Options.IgnoreLeadingCharacter == null) Options.IgnoreLeadingCharacter = new BRAROZO.X4D.CAT.Char();
			if (Options.TargetConfig == null) Options.TargetConfig = string.Empty;
			initReplacements(Options.Replacements, false);
		}

		/// <summary>
		/// Changes only the type flag; the contents of the configurations stay as they are.
		/// </summary>
		internal void SetSearchType(SearchType searchType)
		{
			_searchType = searchType;
		}

		/// <summary>
		/// For key-value with no stored steps yet, it resets both step objects, sets their types
		/// and stores their searches as the two list entries. If steps already exist, only the step
		/// types change. For other types only the flag changes. An invalid step type throws after
		/// _searchType has already been set.
		/// </summary>
		internal void ModifySearchType(SearchType searchType, SearchType searchTypeStep1, SearchType searchTypeStep2)
		{
			_searchType = searchType;
			if (searchType == SearchType.KeyValue)
			{
				if (ConfigKeyValueSearch.SimpleSearchList.Count == 0)
				{
					_searchStepConfigs[0].ResetConfiguration(ScanMode.WholeDocument);
					_searchStepConfigs[1].ResetConfiguration(ScanMode.WholeDocument);
				}
				SetStepSearchType(0, searchTypeStep1);
				SetStepSearchType(1, searchTypeStep2);
				// The step types must be set first, because GetConfigAsSearchStep picks the search
				// by type.
				if (ConfigKeyValueSearch.SimpleSearchList.Count == 0)
				{
					ConfigKeyValueSearch.SimpleSearchList.Add(_searchStepConfigs[0].GetConfigAsSearchStep());
					ConfigKeyValueSearch.SimpleSearchList.Add(_searchStepConfigs[1].GetConfigAsSearchStep());
				}
			}
		}

		internal SearchType GetSearchType()
		{
			return _searchType;
		}

		/// <summary>
		/// searchStep must be 0 or 1; any other index throws IndexOutOfRangeException from the
		/// array.
		/// </summary>
		internal void SetStepSearchType(int searchStep, SearchType searchType)
		{
			switch (searchType)
			{
				case SearchType.Regexp:
				case SearchType.ColumnMatch:
				case SearchType.Date:
				case SearchType.Number:
					_searchStepConfigs[searchStep].SetSearchType(searchType);
					break;
				default:
					throw new InvalidOperationException("Search type " + searchType + " is not allowed for multi-step searches");
			}
		}

		/// <summary>
		/// context is "0" or "1". A non-numeric string throws FormatException, and null converts to
		/// 0.
		/// </summary>
		internal SearchType GetSearchStepType(string context)
		{
			int step = Convert.ToInt32(context);
			return _searchStepConfigs[step].GetSearchType();
		}

		/// <summary>
		/// Returns null for None or any type not listed.
		/// </summary>
		private Configuration searchConfig
		{
			get
			{
				switch (_searchType)
				{
					case SearchType.Regexp:
						return ConfigRegExpSearch;

					case SearchType.ColumnMatch:
						return ConfigColumnSearch;

					case SearchType.Date:
						return ConfigDateSearch;

					case SearchType.Number:
						return ConfigNumberSearch;

					case SearchType.TableMatch:
						return ConfigTableSearch;

					case SearchType.KeyValue:
						return ConfigKeyValueSearch;

					case SearchType.Barcode:
						return ConfigBarcodeSearch;
				}
				return null;
			}
		}

		/// <summary>
		/// Stored on the active configuration, so each search type keeps its own mode and switching
		/// the type shows that configuration's mode.
		/// </summary>
		public int DocSearchMode
		{
			get
			{
				return (int)searchConfig.DocSearchMode;
			}
			set
			{
				searchConfig.DocSearchMode = (ScanMode)value;
			}
		}

		/// <summary>
		/// The four area bounds are only stored here and printed by ToString; nothing else in this
		/// class reads them.
		/// </summary>
		public double VerticalSearchAreaStart { get; set; }
		public double VerticalSearchAreaEnd { get; set; }

		public double HorizontalSearchAreaStart { get; set; }
		public double HorizontalSearchAreaEnd { get; set; }

		/// <summary>
		/// Only the four single-search types have a selection mode; table, barcode and key-value
		/// report 0, as do objects without an owner.
		/// </summary>
		public int GetSelectionMode()
		{
			if (_searchField == null) return 0;
			switch (_searchType)
			{
				case SearchType.Regexp:
					return (int)RegExpSearchConfig.BestSelection;

				case SearchType.ColumnMatch:
					return (int)ColumnSearchConfig.BestSelection;

				case SearchType.Date:
					return (int)DateSearchConfig.BestSelection;

				case SearchType.Number:
					return (int)NumberSearchConfig.BestSelection;
			}
			return 0;
		}

		/// <summary>
		/// The int is cast to each type's own SelectionMode enum. An unchanged value raises no
		/// event, and any real change raises "CmResultColumn" whatever the type.
		/// </summary>
		public void SetSelectionMode(int value)
		{
			if (_searchField == null) return;
			int currentSelMode = GetSelectionMode();
			if (currentSelMode == value) return;

			switch (_searchType)
			{
				case SearchType.Regexp:
					RegExpSearchConfig.BestSelection = (RexpSearch.SelectionMode)value;
					break;

				case SearchType.ColumnMatch:
					ColumnSearchConfig.BestSelection = (ColumnSearch.SelectionMode)value;
					break;

				case SearchType.Date:
					DateSearchConfig.BestSelection = (DateSearch.SelectionMode)value;
					break;

				case SearchType.Number:
					NumberSearchConfig.BestSelection = (NumberSearch.SelectionMode)value;
					break;

				default:
					return;
			}

			_searchField.RaisePropertyChangedEvent("CmResultColumn");
		}

		/// <summary>
		/// A different table compared ignoring case, or null or empty on either side, counts as a
		/// change and clears column and result column. Events are raised only for those that were
		/// not already empty. Example: table "Orders" set to "ORDERS" changes nothing, but "Items"
		/// clears both.
		/// </summary>
		public string CmTable
		{
			get
			{
				return ColumnSearchConfig == null ? null : ColumnSearchConfig.Table;
			}
			set
			{
				if (ColumnSearchConfig != null)
				{
					if (string.IsNullOrEmpty(ColumnSearchConfig.Table) || string.IsNullOrEmpty(value) || !ColumnSearchConfig.Table.Equals(value, StringComparison.OrdinalIgnoreCase))
					{
						ColumnSearchConfig.Table = value;
						if (!string.IsNullOrEmpty(CmColumn))
						{
							CmColumn = string.Empty;
							if (_searchField != null) _searchField.RaisePropertyChangedEvent("CmColumn");
						}
						if (!string.IsNullOrEmpty(CmResultColumn))
						{
							CmResultColumn = string.Empty;
							if (_searchField != null) _searchField.RaisePropertyChangedEvent("CmResultColumn");
						}
					}
				}
			}
		}

		public string CmColumn
		{
			get
			{
				return ColumnSearchConfig == null ? null : ColumnSearchConfig.Column;
			}
			set
			{
				if (ColumnSearchConfig != null) ColumnSearchConfig.Column = value;
			}
		}

		/// <summary>
		/// The result column is stored only in this object, not in the search configuration.
		/// </summary>
		private string _cmResultColumn = string.Empty;
		public string CmResultColumn
		{
			get
			{
				return _cmResultColumn;
			}
			set
			{
				_cmResultColumn = value;
			}
		}

		public string RxRegExp
		{
			get
			{
				return RegExpSearchConfig == null ? null : RegExpSearchConfig.Pattern;
			}
			set
			{
				if (RegExpSearchConfig != null) RegExpSearchConfig.Pattern = value;
			}
		}

		private string _bcResultColumn = string.Empty;
		public string BcResultColumn
		{
			get
			{
				return _bcResultColumn;
			}
			set
			{
				_bcResultColumn = value;
			}
		}

		/// <summary>
		/// Uses the same change rule as CmTable, but a change also drops every configured column
		/// and clears the result column.
		/// </summary>
		public string TbTable
		{
			get
			{
				return TableSearchConfig == null ? null : TableSearchConfig.Table;
			}
			set
			{
				if (TableSearchConfig != null)
				{
					if (string.IsNullOrEmpty(TableSearchConfig.Table) || string.IsNullOrEmpty(value) || !TableSearchConfig.Table.Equals(value, StringComparison.OrdinalIgnoreCase))
					{
						// TableColumnInputValues is cleared here too, so no entries for the removed
						// columns stay in it.
						TableSearchConfig.RemoveAllColumns();
						if (TableColumnInputValues != null) TableColumnInputValues.Clear();
						TableSearchConfig.Table = value;
						if (!string.IsNullOrEmpty(TbResultColumn))
						{
							TbResultColumn = string.Empty;
							if (_searchField != null) _searchField.RaisePropertyChangedEvent("TbResultColumn");
						}
					}
				}
			}
		}

		/// <summary>
		/// Column names joined by spaces, for example columns A and B give "A B"; empty when no
		/// table search exists.
		/// </summary>
		public string TbColumns
		{
			get
			{
				string s = string.Empty;
				if (TableSearchConfig == null) return s;
				foreach (var col in TableSearchConfig.Columns)
				{
					s = s + " " + col.Column;
				}
				return s.Trim();
			}
		}

		/// <summary>
		/// Lists the additional key columns first, then key-flagged columns not already listed.
		/// Example: additional ["Id"] with key columns Id and Name gives "Id Name".
		/// </summary>
		public string TbKeyColumns
		{
			get
			{
				string s = string.Empty;
				if (TableSearchConfig == null) return s;
				foreach (var col in TableSearchConfig.AdditionalKeyColumns)
				{
					s = s + " " + col;
				}
				foreach (var col in TableSearchConfig.Columns)
				{
					if (col.IsKeyColumn && !TableSearchConfig.AdditionalKeyColumns.Contains(col.Column))
					{
						s = s + " " + col.Column;
					}
				}
				return s.Trim();
			}
		}

		private string _tbResultColumn = string.Empty;
		public string TbResultColumn
		{
			get
			{
				return _tbResultColumn;
			}
			set
			{
				_tbResultColumn = value;
			}
		}

		/// <summary>
		/// Keys use the column name as given and compare case-sensitively, while FindTableColumn
		/// ignores case.
		/// </summary>
		public Dictionary<string, ColumnExtConfig> TableColumnInputValues { get; private set; }

		/// <summary>
		/// Returns false when there is no table search, the name is empty, or the name already
		/// exists ignoring case. A new column gets null-filled options, then umlaut and boundary
		/// defaults, and an input-value entry.
		/// </summary>
		public bool TbAddColumn(string colname)
		{
			if (TableSearchConfig == null) return false;
			if (string.IsNullOrEmpty(colname)) return false;
			ColumnConfig found = FindTableColumn(colname);
			if (found != null) return false;

			ColumnConfig column = TableSearchConfig.Add(colname);
			initColumnSearchOptions(column.Options);
			initNewColumnSearchOptions(colname, column.Options);
			TableColumnInputValues.Add(colname, new ColumnExtConfig());
			return true;
		}

		/// <summary>
		/// Turns on umlaut expansion and requires word boundaries at the start and stop of a match.
		/// </summary>
		private void initNewColumnSearchOptions(string colName, BRAROZO.X4D.CAT.Database.Options options)
		{
			options.ExpandUmlauts = true;
			options.Boundaries.Start = BRAROZO.X4D.CAT.FreeText.Boundary.Yes;
			options.Boundaries.Stop = BRAROZO.X4D.CAT.FreeText.Boundary.Yes;
		}

		/// <summary>
		/// The column is found ignoring case, but the dictionary entry is removed only under the
		/// exact spelling passed. Returns true whenever a column was removed.
		/// </summary>
		public bool TbRemoveColumn(string colname)
		{
			if (TableSearchConfig == null) return false;
			if (string.IsNullOrEmpty(colname)) return false;
			ColumnConfig found = FindTableColumn(colname);
			if (found != null)
			{
				TableSearchConfig.RemoveColumn(found);
				if (TableColumnInputValues.ContainsKey(colname))
				{
					TableColumnInputValues.Remove(colname);
				}
				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Needs TableSearchConfig to be set, and returns the first column whose name matches
		/// ignoring case.
		/// </summary>
		internal ColumnConfig FindTableColumn(string colName)
		{
			foreach (var col in TableSearchConfig.Columns)
			{
				if (col.Column.Equals(colName, StringComparison.OrdinalIgnoreCase))
				{
					return col;
				}
			}
			return null;
		}

		/// <summary>
		/// "0" gives the key step and any other number the value step, whatever the current search
		/// type.
		/// </summary>
		internal SearchFieldConfig FindKeyValueConfig(string context)
		{
			int step = Convert.ToInt32(context);
			if (step == 0) return SearchMultiKey;
			return SearchMultiValue;
		}

		/// <summary>
		/// Returns the typed search object itself, so it can be put straight into a step list.
		/// Table, barcode, key-value and None throw.
		/// </summary>
		internal SearchStep GetConfigAsSearchStep()
		{
			switch (_searchType)
			{
				case SearchType.Regexp:
					return RegExpSearchConfig;

				case SearchType.ColumnMatch:
					return ColumnSearchConfig;

				case SearchType.Date:
					return DateSearchConfig;

				case SearchType.Number:
					return NumberSearchConfig;
			}
			throw new InvalidOperationException("This call is only allowed on multi-step search");
		}

		/// <summary>
		/// Maps each Replacements object to a name suffix: empty for a single search, "_" plus the
		/// column name for table columns, and one entry per step for key-value. Barcode and None
		/// give an empty map.
		/// </summary>
		internal Dictionary<Replacements, string> GetReplacements()
		{
			Dictionary<Replacements, string> replacements = new Dictionary<Replacements, string>();
			switch (_searchType)
			{
				case SearchType.Regexp:
					replacements.Add(RegExpSearchConfig.Options.Replacements, "");
					break;
				case SearchType.ColumnMatch:
					replacements.Add(ColumnSearchConfig.Options.Replacements, "");
					break;
				case SearchType.Date:
					replacements.Add(DateSearchConfig.Options.Replacements, "");
					break;
				case SearchType.Number:
					replacements.Add(NumberSearchConfig.Options.Replacements, "");
					break;
				case SearchType.TableMatch:
					foreach (var col in TableSearchConfig.Columns)
					{
						replacements.Add(col.Options.Replacements, "_" + col.Column);
					}
					break;
				case SearchType.KeyValue:
					foreach (string ctx in new string[] { "0", "1" })
					{
						SearchType searchType = GetSearchStepType(ctx);
						switch (searchType)
						{
							case SearchType.Regexp:
								RexpSearch rexpCfg = FindBindableObject(ctx).RegExpSearchConfig;
								replacements.Add(rexpCfg.Options.Replacements, "");
								break;
							case SearchType.ColumnMatch:
								ColumnSearch colCfg = FindBindableObject(ctx).ColumnSearchConfig;
								replacements.Add(colCfg.Options.Replacements, "");
								break;
							case SearchType.Date:
								DateSearch dateCfg = FindBindableObject(ctx).DateSearchConfig;
								replacements.Add(dateCfg.Options.Replacements, "");
								break;
							case SearchType.Number:
								NumberSearch numberCfg = FindBindableObject(ctx).NumberSearchConfig;
								replacements.Add(numberCfg.Options.Replacements, "");
								break;
						}
					}
					break;
				case SearchType.None:
				case SearchType.Barcode:
					break;
				default:
					throw new InvalidOperationException("Search type " + _searchType + " was not considered here");
			}
			return replacements;
		}

		/// <summary>
		/// A date search yields itself and a key-value search yields each of its date steps; the
		/// keys compare by reference, as the class does not override Equals.
		/// </summary>
		internal Dictionary<SearchFieldConfig, string> GetDateMonthNamesTables()
		{
			Dictionary<SearchFieldConfig, string> tables = new Dictionary<SearchFieldConfig, string>();
			switch (_searchType)
			{
				case SearchType.Date:
					tables.Add(this, "");
					break;
				case SearchType.KeyValue:
					foreach (string ctx in new string[] { "0", "1" })
					{
						SearchType searchType = GetSearchStepType(ctx);
						{
							if (searchType == SearchType.Date)
							{
								SearchFieldConfig cxt = FindBindableObject(ctx);
								tables.Add(cxt, "");
							}
						}
					}
					break;
				case SearchType.None:
				case SearchType.Regexp:
				case SearchType.ColumnMatch:
				case SearchType.TableMatch:
				case SearchType.Number:
				case SearchType.Barcode:
					break;
				default:
					throw new InvalidOperationException("Search type " + _searchType + " was not considered here");
			}
			return tables;
		}

		/// <summary>
		/// Maps each recognition name, ignoring case, to text saying where it is used. Example:
		/// table columns A and B both using "R" give "R" → " [column A] [column B]". For key-value
		/// the steps are collected recursively, and only the step number is kept as the
		/// description.
		/// </summary>
		internal Dictionary<string, string> GetRecoNames()
		{
			Dictionary<string, string> reconames = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			switch (_searchType)
			{
				case SearchType.Regexp:
				case SearchType.ColumnMatch:
				case SearchType.Date:
				case SearchType.Number:
					string reco = GetConfigAsSearchStep().RecoName;
					if (!string.IsNullOrEmpty(reco)) reconames.Add(reco, "");
					break;
				case SearchType.TableMatch:
					foreach (var col in TableSearchConfig.Columns)
					{
						string reco2 = col.RecoName;
						if (!string.IsNullOrEmpty(reco2))
						{
							if (!reconames.ContainsKey(reco2)) reconames.Add(reco2, " [column " + col.Column + "]");
							else reconames[reco2] += " [column " + col.Column + "]";
						}
					}
					break;
				case SearchType.Barcode:
					string recobc = BarcodeSearchConfig.Options.RecoName;
					if (!string.IsNullOrEmpty(recobc)) reconames.Add(recobc, "");
					break;
				case SearchType.KeyValue:
					foreach (string ctx in new string[] { "0", "1" })
					{
						SearchFieldConfig o = FindBindableObject(ctx);
						Dictionary<string, string> r = o.GetRecoNames();
						foreach (KeyValuePair<string, string> entry in r)
						{
							string reco2 = entry.Key;
							if (!reconames.ContainsKey(reco2)) reconames.Add(reco2, " [key-value step " + ctx + "]");
							else reconames[reco2] += " [key-value step " + ctx + "]";
						}
					}
					break;
				case SearchType.None:
					break;
				default:
					throw new InvalidOperationException("Search type " + _searchType + " was not considered here");
			}
			return reconames;
		}

		/// <summary>
		/// Barcode returns its Configuration directly. Key-value first rebuilds its list from the
		/// current step searches so it follows later step edits. None returns null.
		/// </summary>
		public Configuration GetActiveConfiguration()
		{
			if (_searchType == SearchType.Barcode)
			{
				return ConfigBarcodeSearch;
			}

			Configuration cfg = searchConfig;
			if (_searchType == SearchType.KeyValue)
			{
				cfg.SimpleSearchList.Clear();
				cfg.SimpleSearchList.Add(_searchStepConfigs[0].GetConfigAsSearchStep());
				cfg.SimpleSearchList.Add(_searchStepConfigs[1].GetConfigAsSearchStep());
			}
			return cfg;
		}

		/// <summary>
		/// Rebuilds the key-value list whatever the current type; returns null in the step objects,
		/// which have no step array.
		/// </summary>
		public Configuration GetKeyValueConfigurationForSaving()
		{
			if (_searchStepConfigs == null) return null;
			Configuration cfg = ConfigKeyValueSearch;
			cfg.SimpleSearchList.Clear();
			cfg.SimpleSearchList.Add(_searchStepConfigs[0].GetConfigAsSearchStep());
			cfg.SimpleSearchList.Add(_searchStepConfigs[1].GetConfigAsSearchStep());
			return cfg;
		}

		/// <summary>
		/// For barcode only the barcode search itself is serialised, not its Configuration wrapper.
		/// </summary>
		public string GetActiveConfigurationXML()
		{
			if (_searchType == SearchType.Barcode)
			{
				return BarcodeSearchConfig.GetConfiguration();
			}

			Configuration cfg = searchConfig;
			if (_searchType == SearchType.KeyValue)
			{
				cfg.SimpleSearchList.Clear();
				cfg.SimpleSearchList.Add(_searchStepConfigs[0].GetConfigAsSearchStep());
				cfg.SimpleSearchList.Add(_searchStepConfigs[1].GetConfigAsSearchStep());
			}
			return cfg.GetConfiguration();
		}

		/// <summary>
		/// If the field is not key-value or no context is given, it returns this object, so
		/// single-search editors work on the field itself. Otherwise "0" gives the key step and any
		/// other number the value step.
		/// </summary>
		internal SearchFieldConfig FindBindableObject(string context)
		{
			if (_searchType != SearchType.KeyValue || String.IsNullOrEmpty(context)) return this;
			int step = Convert.ToInt32(context);
			if (step == 0) return SearchMultiKey;
			return SearchMultiValue;
		}
	}
}
