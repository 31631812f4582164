namespace Infragistics.Win.UltraWinToolbars
{
	using System;

	using System.Drawing.Printing;
	using System.ComponentModel;
	using System.Runtime.InteropServices;
	using System.Runtime.Serialization;
	using System.Windows.Forms;
	using Microsoft.Win32;
	using Infragistics.Shared.Serialization;
	using Infragistics.Shared;

	using System.Security.Permissions;

	/// <summary>
	/// Settings object holding the appearances used by ribbon tabs.
	/// </summary>
	[Serializable()]
	[ComVisible(true)]
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class RibbonTabSettings : SubObjectBase, ISerializable, IDeserializationCallback
	{
		#region enum AppearanceIds
		/// <summary>
		/// Each member's int value is the slot passed to the appearances manager. Keep the same
		/// order as AppearanceManagerPropIds, so the member at each position lines up with the
		/// property id at that position; reordering or inserting one shifts every slot after it.
		/// </summary>
		private enum AppearanceIds
		{
			Appearance,
			ClientArea,
			HotTrackSelectedTabItem,
			HotTrackTabItem,
			Selected,
			SelectedTabItem,
			TabItem,
			ActiveTabItem,
		}
		#endregion enum AppearanceIds

		#region Private Variables
		/// <summary>
		/// Expected to be a Ribbon, RibbonTab or ContextualTabGroup. Other values are stored but
		/// ignored by ToolbarsManager, Ribbon and VerifyCanBeModified.
		/// </summary>
		private object					owner;
		private AppearancesManager		appearances;
		#endregion

		#region Constructors

		internal RibbonTabSettings(object owner)
			: base()
		{
			this.Initialize(owner);
		}

		/// <summary>
		/// Constructor used for deserialization
		/// </summary>
		protected RibbonTabSettings(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			// The owner is never set here, and the appearances manager is not hooked to change
			// notifications. OnDeserialization attaches the handler, and Initialize later links
			// the manager to the owner's ToolbarsManager.
			System.Runtime.Serialization.SerializationInfoEnumerator enumerator = info.GetEnumerator();

			while (enumerator.MoveNext())
			{
				System.Runtime.Serialization.SerializationEntry entry = enumerator.Current;
				string val = entry.Name;
				// Entries with any other name are skipped without error. An absent "Appearances"
				// entry leaves the field null, and the manager is then created lazily on first
				// use.
				switch (val)
				{
					case "Appearances":
						this.appearances = (AppearancesManager)Utils.DeserializeProperty(entry, typeof(AppearancesManager), this.appearances);
						break;
					case TagSerializationName:
						this.DeserializeTag(entry);
						break;
				}
			}
		}
		#endregion constructor
		
		#region Public Properties

		#region ActiveTabItemAppearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element. Used when the ribbon element is in a active tab item state.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_ActiveTabItemAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase ActiveTabItemAppearance
		{
			// Reading an appearance goes through the lazily created manager, so even a read
			// allocates it.
			get { return this.AppearanceManager.GetAppearance( (int)AppearanceIds.ActiveTabItem); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.ActiveTabItem, value); }
		}

		/// <summary>
		/// Hidden from the designer and not serialized. It reports whether the ActiveTabItem slot
		/// has an appearance without the caller having to read the property.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasActiveTabItemAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.ActiveTabItem); }
		}

		/// <summary>
		/// Returns true if active tab item appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeActiveTabItemAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.ActiveTabItem );
		}

		/// <summary>
		/// Resets active tab item appearance to its default value.
		/// </summary>
		public void ResetActiveTabItemAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.ActiveTabItem );
		}
		#endregion ActiveTabItemAppearance

		#region Appearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase Appearance
		{
			get { return this.AppearanceManager.GetAppearance((int)AppearanceIds.Appearance); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.Appearance, value); }
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.Appearance); }
		}

		/// <summary>
		/// Returns true if appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.Appearance );
		}

		/// <summary>
		/// Resets Appearance to its default value.
		/// </summary>
		public void ResetAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.Appearance );
		}
		#endregion Appearance

		#region ClientAreaAppearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_ClientAreaAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase ClientAreaAppearance
		{
			get { return this.AppearanceManager.GetAppearance((int)AppearanceIds.ClientArea); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.ClientArea, value); }
		}

		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasClientAreaAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.ClientArea); }
		}

		/// <summary>
		/// Returns true if client area appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeClientAreaAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.ClientArea );
		}

		/// <summary>
		/// Resets client area appearance to its default value.
		/// </summary>
		public void ResetClientAreaAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.ClientArea );
		}
		#endregion ClientAreaAppearance

		#region HotTrackSelectedTabItemAppearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element. Used when the ribbon element is hot tracked and selected
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_HotTrackSelectedTabItemAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase HotTrackSelectedTabItemAppearance
		{
			get { return this.AppearanceManager.GetAppearance((int)AppearanceIds.HotTrackSelectedTabItem); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.HotTrackSelectedTabItem, value); }
		}

		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasHotTrackSelectedTabItemAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.HotTrackSelectedTabItem); }
		}

		/// <summary>
		/// Returns true if hot track selected tab item appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeHotTrackSelectedTabItemAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.HotTrackSelectedTabItem );
		}

		/// <summary>
		/// Resets hot track selected tab item appearance to its default value.
		/// </summary>
		public void ResetHotTrackSelectedTabItemAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.HotTrackSelectedTabItem );
		}
		#endregion HotTrackSelectedTabItemAppearance

		#region HotTracTabItemAppearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element. Used when the ribbon element is hot tracked
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_HotTrackTabItemAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase HotTrackTabItemAppearance
		{
			get { return this.AppearanceManager.GetAppearance((int)AppearanceIds.HotTrackTabItem); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.HotTrackTabItem, value); }
		}

		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasHotTrackTabItemAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.HotTrackTabItem); }
		}

		/// <summary>
		/// Returns true if hot track tab item appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeHotTrackTabItemAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.HotTrackTabItem );
		}

		/// <summary>
		/// Resets hot track tab item appearance to its default value.
		/// </summary>
		public void ResetHotTrackTabItemAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.HotTrackTabItem );
		}
		#endregion HotTrackTabItemAppearance

		#region SelectedAppearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element. Used when the ribbon element is in a selected state
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_SelectedAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase SelectedAppearance
		{
			get { return this.AppearanceManager.GetAppearance((int)AppearanceIds.Selected); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.Selected, value); }
		}

		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasSelectedAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.Selected); }
		}

		/// <summary>
		/// Returns true if selected appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeSelectedAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.Selected );
		}

		/// <summary>
		/// Resets SelectedAppearance to its default value.
		/// </summary>
		public void ResetSelectedAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.Selected );
		}
		#endregion SelectedAppearance
		
		#region SelectedTabItemAppearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element. Used when the ribbon element outside of the ribbon area is in a selected state
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_SelectedTabItemAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase SelectedTabItemAppearance
		{
			get { return this.AppearanceManager.GetAppearance((int)AppearanceIds.SelectedTabItem); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.SelectedTabItem, value); }
		}

		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasSelectedTabItemAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.SelectedTabItem); }
		}

		/// <summary>
		/// Returns true if selected tab item appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeSelectedTabItemAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.SelectedTabItem );
		}

		/// <summary>
		/// Resets selected tab item appearance to its default value.
		/// </summary>
		public void ResetSelectedTabItemAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.SelectedTabItem );
		}
		#endregion SelectedTabItemAppearance
		
		#region TabItemAppearance
		/// <summary>
		/// Returns or sets a <see cref="AppearanceBase"/> which is associate with a ribbon element. Used when the ribbon element is outside of the ribbon area.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_RibbonTabSettings_P_TabItemAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase TabItemAppearance
		{
			get { return this.AppearanceManager.GetAppearance((int)AppearanceIds.TabItem); }
			set { this.AppearanceManager.SetAppearance((int)AppearanceIds.TabItem, value); }
		}

		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasTabItemAppearance
		{
			get { return this.AppearanceManager.HasAppearance((int)AppearanceIds.TabItem); }
		}

		/// <summary>
		/// Returns true if tab item appearance property should be serialized. This
		/// is used by the Visual Studio code serializers.
		/// </summary>
		protected bool ShouldSerializeTabItemAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( (int)AppearanceIds.TabItem );
		}

		/// <summary>
		/// Resets tab item appearance to its default value.
		/// </summary>
		public void ResetTabItemAppearance()
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.TabItem );
		}
		#endregion TabItemAppearance

		/// <summary>
		/// Gets the ToolbarManager associated with this settings object.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UltraToolbarsManager ToolbarsManager
		{
			// Owner types are tried in this order. Any other owner, including null, yields null,
			// and callers here treat that as "no shared appearances available".
			get
			{
				if ( this.owner is Ribbon )
					return ((Ribbon)this.owner).ToolbarsManager;

				if ( this.owner is RibbonTab )
					return ((RibbonTab)this.owner).ToolbarsManager;

				if (this.owner is ContextualTabGroup)
					return ((ContextualTabGroup)this.owner).ToolbarsManager;

				return null;
			}
		}
		
		#endregion

		#region Private Properties
		private AppearancesManager AppearanceManager
		{
			get
			{
				if (this.appearances == null)
					this.CreateAppearancesManager();

				return this.appearances;
			}
		}

		/// <summary>
		/// This array must stay in step with the AppearanceIds enum: same length and same order. A
		/// new array is built on every read, so callers may not rely on getting the same instance
		/// twice.
		/// </summary>
		private static Enum[] AppearanceManagerPropIds
		{
			get
			{
				return new Enum[] { 
					PropertyIds.Appearance, 
					PropertyIds.ClientAreaAppearance,
					PropertyIds.HotTrackSelectedTabItemAppearance,
					PropertyIds.HotTrackTabItemAppearance,
					PropertyIds.SelectedAppearance,
					PropertyIds.SelectedTabItemAppearance,
					PropertyIds.TabItemAppearance,
					PropertyIds.ActiveTabItemAppearance,
				};
			}
		}
		#endregion

		#region Internal Properties
		internal object Owner
		{
			get { return this.owner; }
		}
		
		/// <summary>
		/// Same owner rules as ToolbarsManager: a Ribbon owner is returned itself, and a tab or
		/// contextual group gives its Ribbon. Anything else yields null.
		/// </summary>
		internal Ribbon Ribbon
		{
			get 
			{
				if (this.owner is Ribbon)
					return (Ribbon)this.owner;

				if (this.owner is RibbonTab)
					return ((RibbonTab)this.owner).Ribbon;

				if (this.owner is ContextualTabGroup)
					return ((ContextualTabGroup)this.owner).Ribbon;

				return null;
			}
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// The change handler is attached before the shared appearances collection is assigned.
		/// With no ToolbarsManager yet (no owner, or an owner that is not a Ribbon, RibbonTab or
		/// ContextualTabGroup), the manager starts unlinked. Initialize links it once an owner is
		/// known.
		/// </summary>
		private void CreateAppearancesManager()
		{
			Enum[] appearanceManagerPropIds = RibbonTabSettings.AppearanceManagerPropIds;
			this.appearances = new AppearancesManager( appearanceManagerPropIds );
			this.appearances.SubObjectPropChanged += this.SubObjectPropChangeHandler;

			if ( this.ToolbarsManager != null )
			{
				this.appearances.Appearances = this.ToolbarsManager.Appearances;
			}
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Restores this object to its default state.
		/// </summary>
		public void Reset()
		{
			// Only the tag and an existing manager are reset; no manager is created just to be
			// reset.
			this.ResetTag();
			
			if ( this.appearances != null )
				this.appearances.Reset();
		}

		/// <summary>
		/// Returns true if any property of this object is set to a non-default value. This
		/// is used by the Visual Studio code serializer.
		/// </summary>
		public bool ShouldSerialize()
		{
			// The field is checked instead of the property, so asking this question never creates
			// a manager.
			return this.ShouldSerializeTag() ||				
				(this.appearances != null && this.appearances.ShouldSerialize() );
		}

		#endregion

		#region ISerializable/IDeserializationCallback implmentation

		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		void System.Runtime.Serialization.ISerializable.GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			// The "Appearances" entry is written only when something differs from the default. The
			// deserialization constructor treats a missing entry as "no manager".
			if (this.appearances != null && this.appearances.ShouldSerialize())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearances", this.appearances);

			// The tag is written after the appearances. Derived classes add their own data last
			// through the virtual GetObjectData.
			this.SerializeTag(info);

			this.GetObjectData(info, context);
		}

		/// <summary>
		/// Empty hook for derived classes, called at the end of ISerializable.GetObjectData.
		/// </summary>
		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		protected virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
		}

		/// <summary>
		/// The manager read in the deserialization constructor bypasses CreateAppearancesManager,
		/// so its change handler is attached here. Without it, appearance changes would not reach
		/// the owner. When nothing was stored, the field stays null and nothing is hooked.
		/// </summary>
		void System.Runtime.Serialization.IDeserializationCallback.OnDeserialization(Object sender)
		{
			if (this.appearances != null)
			{

				this.appearances.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				// It is given the same property id list as a newly created manager, so the slot
				// mapping matches AppearanceIds.
				this.appearances.Initialize(null, RibbonTabSettings.AppearanceManagerPropIds);
			}

			this.OnDeserialization(sender);
		}

		/// <summary>
		/// Invoked when deserialization has been completed.
		/// </summary>
		protected virtual void OnDeserialization(Object sender)
		{
		}
		#endregion
		
		#region Base Class Overrides


		#region OnDispose

		/// <summary>
		/// Invoked when the object is being disposed.
		/// </summary>
		protected override void OnDispose()
		{
			// Disposes the manager only if one was ever created.
			if ( this.appearances != null )
				this.appearances.Dispose();

			base.OnDispose();
		}

		#endregion 

		#region OnSubObjectPropChanged
		
		/// <summary>
		/// Invoked when a notification of a change is being broadcast to listeners.
		/// </summary>
		/// <param name="propChange">PropChangeInfo object that describes the change</param>
		/// <remarks>
		/// <p class="body">The <b>SubObjectPropChanged</b> method is invoked when a sub-object notifies the main 
		/// object that one of its properties has been modified. Typically, the object's owner will implement this 
		/// method to listen for changes to sub objects.</p>
		/// </remarks>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			// Changes raised by the appearances manager are reported again as this object's own
			// change, with the same PropId and Trigger. The early return keeps them from also
			// reaching the base handling. Changes from any other source go to the base class.
			if ( propChange.Source == this.appearances )
			{
				this.NotifyPropChange( propChange.PropId, propChange.Trigger );
				return;
			}

			base.OnSubObjectPropChanged(propChange);
		}

		#endregion OnSubObjectPropChanged

		#region ToString

		/// <summary>
		/// Returns the string representation of the object.
		/// </summary>
		/// <returns>A string representing the object.</returns>
		public override string ToString()
		{
			// Returns an empty string, so any display of this object as text shows no summary.
			return String.Empty;
		}

		#endregion 

		#endregion

		#region Internal Methods

		/// <summary>
		/// The clone gets its owner before anything is copied, so any manager it creates during the
		/// copy links to the new owner's appearances.
		/// </summary>
		internal RibbonTabSettings Clone(object newOwner)
		{
			RibbonTabSettings clone = new RibbonTabSettings(newOwner);
			clone.InitializeFrom(this);
			return clone;
		}

		/// <summary>
		/// This can be called again to move the settings to another owner. It relinks an existing
		/// manager to that owner's ToolbarsManager appearances. If no manager exists yet, there is
		/// nothing to link, and CreateAppearancesManager handles linking later.
		/// </summary>
		internal void Initialize(object owner)
		{
			this.owner = owner;

			if ( this.ToolbarsManager != null && this.appearances != null )
			{
				this.appearances.Appearances = this.ToolbarsManager.Appearances;
			}
		}

		/// <summary>
		/// Only values whose ShouldSerialize* returns true are copied, so slots left at their
		/// default stay default on this object rather than being overwritten. The source's Tag is
		/// copied under the same rule.
		/// </summary>
		internal void InitializeFrom(RibbonTabSettings settings)
		{
			if (settings.ShouldSerializeActiveTabItemAppearance())
				this.ActiveTabItemAppearance = settings.ActiveTabItemAppearance;

			if ( settings.ShouldSerializeAppearance() )
				this.Appearance = settings.Appearance;
			
			if (settings.ShouldSerializeClientAreaAppearance())
				this.ClientAreaAppearance = settings.ClientAreaAppearance;
			
			if (settings.ShouldSerializeHotTrackSelectedTabItemAppearance())
				this.HotTrackSelectedTabItemAppearance = settings.HotTrackSelectedTabItemAppearance;
			
			if (settings.ShouldSerializeHotTrackTabItemAppearance())
				this.HotTrackTabItemAppearance = settings.HotTrackTabItemAppearance;
				
			if (settings.ShouldSerializeSelectedAppearance())
				this.SelectedAppearance = settings.SelectedAppearance;
			
			if (settings.ShouldSerializeSelectedTabItemAppearance())
				this.SelectedTabItemAppearance = settings.SelectedTabItemAppearance;
			
			if (settings.ShouldSerializeTabItemAppearance())
				this.TabItemAppearance = settings.TabItemAppearance;
				
			if (settings.ShouldSerializeTag())
				this.Tag = settings.Tag;
		}

		/// <summary>
		/// This delegates only for RibbonTab and ContextualTabGroup owners. For a Ribbon owner or
		/// any other owner, it returns without checking anything.
		/// </summary>
		internal void VerifyCanBeModified()
		{
			if (this.owner is RibbonTab)
				((RibbonTab)this.owner).VerifyCanBeModified();

			if (this.owner is ContextualTabGroup)
				((ContextualTabGroup)this.owner).VerifyCanBeModified();
			
		}

		#endregion
	}
}
