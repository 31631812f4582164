using System;
using System.Collections.Generic;

using Zendelor.AddIn.DCatNetwork;

namespace Zendelor.AddIn.Import
{
	/// <summary>
	/// Script-facing list of batches, each given by its id, display name and state. Duplicate ids
	/// are not checked.
	/// </summary>
	[CLSCompliant(true)]
	public class BatchList
	{
		private List<BatchListItem> m_List;

		/// <summary>
		/// Returns the BatchListItem at the given index.
		/// </summary>
		public BatchListItem this[int Index]
		{
			get
			{
				return this.m_List[Index];
			}
		}

		/// <summary>
		/// Gets the number of all BatchListItems in this list.
		/// </summary>
		public int Count
		{
			get
			{
				return this.m_List.Count;
			}
		}

		public BatchList()
		{
			this.m_List = new List<BatchListItem>();
		}

		/// <summary>
		/// Adds a new BatchListItem to this list.
		/// </summary>
		/// <param name="Id">ID of the batch.</param>
		/// <param name="DisplayName">DisplayName of the batch.</param>
		/// <param name="State">State of the batch.</param>
		/// <returns>Returns the added BatchListItem.</returns>
		public BatchListItem AddNewItem(string Id, string DisplayName, EState State)
		{
			BatchListItem item = new BatchListItem(Id, DisplayName, State);
			this.m_List.Add(item);
			return item;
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
		public List<BatchListItem>.Enumerator GetEnumerator()
		{
			return this.m_List.GetEnumerator();
		}
	}

	[CLSCompliant(true)]
	public class BatchListItem
	{
		private string m_Id;
		private string m_DisplayName;
		private EState m_State;

		/// <summary>
		/// Initialize a new instance of a BatchListItem.
		/// </summary>
		/// <param name="Id">ID of the batch.</param>
		/// <param name="DisplayName">DisplayName of the batch.</param>
		/// <param name="State">State of the batch.</param>
		public BatchListItem(string Id, string DisplayName, EState State)
		{
			this.m_Id = Id;
			this.m_DisplayName = DisplayName;
			this.m_State = State;
		}

		/// <summary>
		/// Initialize a new instance of a BatchListItem.
		/// </summary>
		public BatchListItem()
		{
			this.m_Id = string.Empty;
			this.m_DisplayName = string.Empty;
			this.m_State = EState.eImpNoState;
		}

		/// <summary>
		/// Gets the string representation of this object.
		/// </summary>
		/// <param name="delimiter">Specifies the delimiter between id, name and state.</param>
		/// <returns>Returns the string representation.</returns>
		public string ToString(string delimiter)
		{
			// The state is written as its integer value, not its name. For example, id "7", name
			// "A" and delimiter ";" give "7;A;" followed by the number of the state.
			return this.m_Id + delimiter + this.m_DisplayName + delimiter + Convert.ToInt32(this.m_State);
		}

		/// <summary>
		/// Gets AND sets the Id of the batch.
		/// </summary>
		public string Id
		{
			get
			{
				return this.m_Id;
			}
			set
			{
				this.m_Id = value;
			}
		}

		/// <summary>
		/// Gets AND sets the DisplayName of the batch.
		/// </summary>
		public string DisplayName
		{
			get
			{
				return this.m_DisplayName;
			}
			set
			{
				this.m_DisplayName = value;
			}
		}

		/// <summary>
		/// Gets AND sets the State of the batch.
		/// </summary>
		public Zendelor.AddIn.Import.EState State
		{
			get
			{
				return this.m_State;
			}
			set
			{
				this.m_State = value;
			}
		}
	}
}
