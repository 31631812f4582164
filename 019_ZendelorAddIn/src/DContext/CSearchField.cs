/*
 * Wraps an engine search-field object for add-in code. Every property reads and writes straight
 * through to the held engine object, so the wrapper keeps no settings of its own. Enum properties
 * convert by numeric value between the add-in's enums and the engine's. Match-parameter properties
 * wrap or unwrap the engine's objects on each access. The ValueFormatEvent bridge subscribes to
 * the engine's event only while at least one add-in handler is attached, and it hands the
 * handlers' formatted string back to the engine.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Tools.Applications.Runtime;

namespace Zendelor.AddIn.DContext
{
	[ComVisible(false)]
	[CLSCompliant(true)]
	public class CSearchField
	{
		/// <summary>
		/// Engine object behind every member. Only the constructor sets it. Context reads it
		/// directly when a search field is passed back to the engine.
		/// </summary>
		internal DContextEngine.CSearchField m_InternalCOMObject;

		[System.CLSCompliant(false)]
		public CSearchField(DContextEngine.CSearchField value)
		{			
			this.m_InternalCOMObject = value;
		}

		#region automated embedded class event wrapper

		private event ValueFormatEventHandler m_ValueFormatEvent;
		public event ValueFormatEventHandler ValueFormatEvent
		{
			add
			{
				m_ValueFormatEvent += value;
				// The flag limits the engine subscription to the first add. Later adds only extend
				// the local delegate chain.
				if (!m_ValueFormatEvent_Registered)
				{
					m_InternalCOMObject.ValueFormatEvent += new DContextEngine.ValueFormatEventHandler(Context_ValueFormatEvent);
					m_ValueFormatEvent_Registered = true;
				}
			}
			remove
			{
				m_ValueFormatEvent -= value;
				// Once the last handler is removed the delegate is null, so the engine
				// subscription is dropped. A fresh delegate to the same method and target compares
				// equal, so it removes the earlier one.
				if (m_ValueFormatEvent == null || m_ValueFormatEvent.GetInvocationList().Length == 0 )
				{
					m_InternalCOMObject.ValueFormatEvent -= new DContextEngine.ValueFormatEventHandler(Context_ValueFormatEvent);
					m_ValueFormatEvent_Registered = false;
				}
			}
		}
		private bool m_ValueFormatEvent_Registered = false;
		private void Context_ValueFormatEvent(object sender, DContextEngine.ValueFormatArgs e)
		{
			ValueFormatArgs newargs = new ValueFormatArgs(e);
			OnValueFormatEvent(newargs);
			// Puts the handlers' result onto the engine's argument object, which is what the
			// engine reads once the event returns.
			e.FormatedString = newargs.FormatedString;
		}
		protected virtual void OnValueFormatEvent(ValueFormatArgs e)
		{
			ValueFormatEventHandler handler = m_ValueFormatEvent;
			if (handler != null)
			{
				handler(this, e);
			}
		}
		#endregion

		#region automated embedded class properties

		public string TargetField
		{
			get { return m_InternalCOMObject.TargetField; }
			set { m_InternalCOMObject.TargetField = value; }
		}
		
		public CSearchField.EDocSearchMode DocSearchMode
		{
			// The cast works purely by number, so the two enums must keep matching values, e.g.
			// Last = 1 here lands on whatever the engine names 1.
			get { return (CSearchField.EDocSearchMode)m_InternalCOMObject.DocSearchMode; }
			set { m_InternalCOMObject.DocSearchMode = (DContextEngine.CSearchField.EDocSearchMode)value; }
		}
		
		public double VerticalSearchAreaStart
		{
			get { return m_InternalCOMObject.VerticalSearchAreaStart; }
			set { m_InternalCOMObject.VerticalSearchAreaStart = value; }
		}
		
		public double VerticalSearchAreaEnd
		{
			get { return m_InternalCOMObject.VerticalSearchAreaEnd; }
			set { m_InternalCOMObject.VerticalSearchAreaEnd = value; }
		}
		
		public int VerticalSearchDist
		{
			get { return m_InternalCOMObject.VerticalSearchDist; }
			set { m_InternalCOMObject.VerticalSearchDist = value; }
		}
		
		public bool bKeySearchOnly
		{
			get { return m_InternalCOMObject.bKeySearchOnly; }
			set { m_InternalCOMObject.bKeySearchOnly = value; }
		}
		
		public CSearchField.EKeySearchMode KeySearchMode
		{
			get { return (CSearchField.EKeySearchMode)m_InternalCOMObject.KeySearchMode; }
			set { m_InternalCOMObject.KeySearchMode = (DContextEngine.CSearchField.EKeySearchMode)value; }
		}
		
		public Context.EPositionSearchMode PositionSearchMode
		{
			// Enum.ToObject accepts any int, so an engine value with no named member, say 7, comes
			// back as (EPositionSearchMode)7 instead of throwing.
			get { return (Context.EPositionSearchMode)Enum.ToObject(typeof(Context.EPositionSearchMode), m_InternalCOMObject.PositionSearchMode); }
			set { m_InternalCOMObject.PositionSearchMode = (int)value; }
		}
		
		public CMatchParams KeyMatchParams
		{
			// Each read builds a new wrapper, so two reads give different instances over the same
			// engine object. An engine null yields null, and assigning null clears the engine
			// side.
			get { if (m_InternalCOMObject.KeyMatchParams == null) return null; return new CMatchParams( m_InternalCOMObject.KeyMatchParams ); }
			set { if (value == null) m_InternalCOMObject.KeyMatchParams = null; else m_InternalCOMObject.KeyMatchParams = value.m_InternalCOMObject; }
		}
		
		public CMatchParams ValueMatchParams
		{
			get { if (m_InternalCOMObject.ValueMatchParams == null) return null; return new CMatchParams( m_InternalCOMObject.ValueMatchParams ); }
			set { if (value == null) m_InternalCOMObject.ValueMatchParams = null; else m_InternalCOMObject.ValueMatchParams = value.m_InternalCOMObject; }
		}
		
		public string ValueFormatExp
		{
			get { return m_InternalCOMObject.ValueFormatExp; }
			set { m_InternalCOMObject.ValueFormatExp = value; }
		}
		
		public bool bValueFormatNoCase
		{
			get { return m_InternalCOMObject.bValueFormatNoCase; }
			set { m_InternalCOMObject.bValueFormatNoCase = value; }
		}
		

		public string DefaultValue
		{
			get { return m_InternalCOMObject.DefaultValue; }
			set { m_InternalCOMObject.DefaultValue = value; }
		}
		#endregion

		#region automated embedded class method wrapper

		public CSearchField Clone()
		{
			DContextEngine.CSearchField clone = this.m_InternalCOMObject.Clone();
			// A null clone from the engine gives null rather than a wrapper around null.
			if (clone == null) return null;
			return new CSearchField(clone);
		}
		#endregion

		[ComVisible(false)]
		public enum EDocSearchMode
		{
			First = 0,
			Last = 1,
			All = 2,
			AllFirstToLast = 3
		}
		
		[ComVisible(false)]
		public enum EKeySearchMode
		{
			Best = 0,
			First = 1,
			ByRowId = 2,
			Unique = 3,
			UniqueDefault = 4,
			All = 5
		}
	}
}
