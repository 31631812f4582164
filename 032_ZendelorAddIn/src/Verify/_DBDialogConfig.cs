using System;
using System.Collections.Generic;

using Zendelor.AddIn.Export;
using Zendelor.AddIn.Import;

namespace Zendelor.AddIn.Verify
{
	/// <summary>
	/// Settings for the database lookup dialog used during verification. GetCOMRepresentation
	/// flattens them into the fixed array layout the host reads.
	/// </summary>
	[CLSCompliant(true)]
	public class DBDialogConfig
	{
		private string m_TableName;
		private int m_SortBy;
		private int m_StartFocus;
		private int m_MaxDBReturnItems;
		private bool m_Autostart;
		private DBDialogColumnList m_Columns;

		public DBDialogConfig()
		{
			m_TableName = "";
			m_SortBy = 0;
			m_StartFocus = 0;
			m_MaxDBReturnItems = 100;
			m_Autostart = false;
			m_Columns = new DBDialogColumnList();
		}

		public string TableName
		{
			get
			{
				return m_TableName;
			}
			set
			{
				m_TableName = value;
			}
		}

		public DBDialogColumnList Columns
		{
			get
			{
				return m_Columns;
			}
		}

		/// <summary>
		/// Index of the column to sort by. Default = 0 (first column).
		/// </summary>
		public int SortBy
		{
			get
			{
				return m_SortBy;
			}
			set
			{
				m_SortBy = value;
			}
		}

		/// <summary>
		/// Gets AND sets the start focus. Default = 0 (1st column). 
		/// If last column is reached, then the focus goes back to the first column
		/// </summary>
		public int StartFocus
		{
			get
			{
				return m_StartFocus;
			}
			set
			{
				m_StartFocus = value;
			}
		}

		/// <summary>
		/// Gets AND sets the maximum number of database entries which can be shown in the verification dialog. Default = 100.
		/// </summary>
		public int MaxDBReturnItems
		{
			get
			{
				return m_MaxDBReturnItems;
			}
			set
			{
				m_MaxDBReturnItems = value;
			}
		}

		/// <summary>
		/// Gets AND sets the property to start the search at the beginning of the verification.
		/// </summary>
		public bool Autostart
		{
			get
			{
				return m_Autostart;
			}
			set
			{
				m_Autostart = value;
			}
		}

		/// <summary>
		/// This is the only way to add a column, because the DBDialogColumn constructor is
		/// internal. Columns keep the order in which they are added, which also decides the indexes
		/// that SortBy and StartFocus refer to.
		/// </summary>
		public DBDialogColumn AddNewColumn(String DBColumn, String DisplayName, String StartValue, DCAT.EDBSearchMode DBSearchMode, Boolean AsterixBeforeSearchText, Boolean AsterixAfterSearchText, Int32 ColumnWidth, Boolean ColumnVisible)
		{
			DBDialogColumn col = new DBDialogColumn();

			col.DBColumn = DBColumn;
			col.DisplayName = DisplayName;
			col.StartValue = StartValue;
			col.DBSearchMode = DBSearchMode;
			col.AsterixBeforeSearchText = AsterixBeforeSearchText;
			col.AsterixAfterSearchText = AsterixAfterSearchText;
			col.ColumnWidth = ColumnWidth;
			col.ColumnVisible = ColumnVisible;

			m_Columns.m_List.Add(col);

			return col;
		}

		public static object[] GetCOMRepresentation(DBDialogConfig conf)
		{
			// The thirteen slots are positional and must not be reordered. The slots are: 0 table
			// name; 1 to 7 per-column arrays for column name, start value, search mode, asterisk
			// before, asterisk after, sort flag and display name; 8 autostart; 9 start focus; 10
			// widths; 11 maximum items; 12 visibility. Booleans are sent as lowercase strings
			// "true" or "false".
			object[] arrLowLevelProperty = new object[13] 
			{
				conf.TableName,
				new object[conf.Columns.Count],
				new object[conf.Columns.Count],
				new object[conf.Columns.Count],
				new object[conf.Columns.Count],
				new object[conf.Columns.Count],
				new object[conf.Columns.Count],
				new object[conf.Columns.Count],
				conf.Autostart.ToString().ToLower(),
				conf.StartFocus,
				new object[conf.Columns.Count], // Spaltenbreite
				conf.MaxDBReturnItems,
				new object[conf.Columns.Count] // Spalte sichtbar
			};

			int i = 0;
			foreach (DBDialogColumn col in conf.Columns)
			{
				((object[])arrLowLevelProperty[1])[i] = col.DBColumn;
				((object[])arrLowLevelProperty[2])[i] = col.StartValue;
				((object[])arrLowLevelProperty[3])[i] = ((int)col.DBSearchMode).ToString();
				((object[])arrLowLevelProperty[4])[i] = col.AsterixBeforeSearchText.ToString().ToLower();
				((object[])arrLowLevelProperty[5])[i] = col.AsterixAfterSearchText.ToString().ToLower();
				// Exactly one column is marked "true", the one at index SortBy. If SortBy is
				// outside 0 to Count-1, every column is marked "false".
				if (i == conf.SortBy)
					((object[])arrLowLevelProperty[6])[i] = "true";
				else
					((object[])arrLowLevelProperty[6])[i] = "false";
				((object[])arrLowLevelProperty[7])[i] = col.DisplayName;
				((object[])arrLowLevelProperty[10])[i] = col.ColumnWidth.ToString();
				((object[])arrLowLevelProperty[12])[i] = col.ColumnVisible.ToString().ToLower();

				i++;
			}

			return arrLowLevelProperty;
		}
	}

	/// <summary>
	/// Column list for DBDialogConfig. It has no public add method, so columns come only from
	/// DBDialogConfig.AddNewColumn, which writes to the internal list directly.
	/// </summary>
	[CLSCompliant(true)]
	public class DBDialogColumnList
	{
		internal List<DBDialogColumn> m_List;

		public DBDialogColumnList()
		{
			this.m_List = new List<DBDialogColumn>();
		}

		/// <summary>
		/// Returns the DBDialogColumn at the given index.
		/// </summary>
		public DBDialogColumn this[int Index]
		{
			get
			{
				return this.m_List[Index];
			}
		}

		/// <summary>
		/// Gets the number of all DBDialogColumns in this list.
		/// </summary>
		public int Count
		{
			get
			{
				return this.m_List.Count;
			}
		}

		public void RemoveAt(int Index)
		{
			this.m_List.RemoveAt(Index);
		}

		public void Clear()
		{
			this.m_List.Clear();
		}

		/// <summary>
		/// Important for For Each enumeration.
		/// </summary>
		/// <returns>Returns an enumerator for For Each enumerations.</returns>
		public List<DBDialogColumn>.Enumerator GetEnumerator()
		{
			return this.m_List.GetEnumerator();
		}
	}

	[CLSCompliant(true)]
	public class DBDialogColumn
	{
		private string m_DBColumn;
		private string m_DisplayName;
		private string m_StartValue;
		private DCAT.EDBSearchMode m_DBSearchMode;
		private bool m_AsterixBeforeSearchText;
		private bool m_AsterixAfterSearchText;
		private int m_ColumnWidth;
		private bool m_ColumnVisible;

		/// <summary>
		/// Defaults: fuzzy search, no asterisks, width 100, visible.
		/// </summary>
		internal DBDialogColumn()
		{
			m_DBColumn = "";
			m_DisplayName = "";
			m_StartValue = "";
			m_DBSearchMode = DCAT.EDBSearchMode.Fuzzy;
			m_AsterixBeforeSearchText = false;
			m_AsterixAfterSearchText = false;
			m_ColumnWidth = 100;
			m_ColumnVisible = true;
		}

		public string DBColumn
		{
			get
			{
				return m_DBColumn;
			}
			set
			{
				m_DBColumn = value;
			}
		}

		public string DisplayName
		{
			get
			{
				return m_DisplayName;
			}
			set
			{
				m_DisplayName = value;
			}
		}

		public string StartValue
		{
			get
			{
				return m_StartValue;
			}
			set
			{
				m_StartValue = value;
			}
		}

		public DCAT.EDBSearchMode DBSearchMode
		{
			get
			{
				return m_DBSearchMode;
			}
			set
			{
				m_DBSearchMode = value;
			}
		}

		/// <summary>
		/// Gets AND sets the search option: 
		/// Only if true, an asterix before the search string will be attached. 
		/// But this depends on the search method.
		/// Only works in connection with the search method "Fuzzy"
		/// </summary>
		public bool AsterixBeforeSearchText
		{
			get
			{
				return m_AsterixBeforeSearchText;
			}
			set
			{
				m_AsterixBeforeSearchText = value;
			}
		}

		/// <summary>
		/// Gets AND sets the search option: 
		/// Only if true, an asterix after the search string will be attached.
		/// But this depends on the search method
		/// </summary>
		public bool AsterixAfterSearchText
		{
			get
			{
				return m_AsterixAfterSearchText;
			}
			set
			{
				m_AsterixAfterSearchText = value;
			}
		}

		/// <summary>
		/// The width of the column when the verification dialog is shown the first time
		/// </summary>
		public int ColumnWidth
		{
			get
			{
				return m_ColumnWidth;
			}
			set
			{
				m_ColumnWidth = value;
			}
		}

		/// <summary>
		/// Gets AND sets the visibility of the column 
		/// </summary>
		public bool ColumnVisible
		{
			get
			{
				return m_ColumnVisible;
			}
			set
			{
				m_ColumnVisible = value;
			}
		}
	}
}
