using TorroVan.LowLevel;
using TorroVan.Types;
using Newtonsoft.Json;
using System;
using System.Collections;
using System.Collections.Generic;

namespace TorroVan.Messages
{
	/// <summary>
	/// Search filter for AI processing records. It adds code, label and description substring
	/// filters to the common criteria.
	/// </summary>
	[Serializable]
	public class MAIProcessingSearchCriteria:
		MSearchCriteria
	{
		public MAIProcessingSearchCriteria()
		{
			// There are no extra defaults here. The three Containing filters start as null, which
			// leaves those filters unset.
			this.InitializeSpecificFields();
		}

		public MAIProcessingSearchCriteria(MAIProcessingSearchCriteria toCopy)
			:
			base(toCopy)
		{
			// Strings are immutable, so sharing the reference gives an independent copy.
			this.CodeContaining = toCopy.CodeContaining;
			this.LabelContaining = toCopy.LabelContaining;
			this.DescriptionContaining = toCopy.DescriptionContaining;
		}

		/// <summary>
		/// Resets the base fields and then this class's fields. Instances reused after
		/// deserialization can call this to get back to defaults.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			// The base fields are reset first and then this class's own defaults. Any defaults
			// added later in InitializeSpecificFields then win over values set by the base.
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		[JsonProperty(PropertyName = "codeContaining")]
		public string CodeContaining;

		[JsonProperty(PropertyName = "labelContaining")]
		public string LabelContaining;

		[JsonProperty(PropertyName = "descriptionContaining")]
		public string DescriptionContaining;


		public static readonly string SORTING_SORTCOLUMN_CODE = "CODE";
		public static readonly string SORTING_SORTCOLUMN_LABEL = "LABEL";
		public static readonly string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
		public static readonly string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
		public static readonly string SORTING_SORTCOLUMN_UPDATE_DATE = "UPDDATE";

		/// <summary>
		/// These are the accepted sort column codes. A new column constant must also be added to
		/// this array, or checks against the array will reject it.
		/// </summary>
		public static readonly string[] ALL_SORTING_SORTCOLUMN = { SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_LABEL, SORTING_SORTCOLUMN_DESCRIPTION, SORTING_SORTCOLUMN_CREATION_DATE, SORTING_SORTCOLUMN_UPDATE_DATE };
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Creation message for an AI processing record. It adds the Code, which the update message
	/// does not carry, on top of the uploaded binary data.
	/// </summary>
	[Serializable]
	public class MAIProcessingXSCreateData:
		MAIProcessingXSUpdateData
	{
		public MAIProcessingXSCreateData()
		{
			this.InitializeSpecificFields();
		}

		public MAIProcessingXSCreateData(MAIProcessingXSCreateData toCopy)
			:
			base(toCopy)
		{
			// Activator.CreateInstance builds the copy from the runtime type of Code, so a
			// subclass of MCode keeps its own type, provided that type has a public constructor
			// taking one instance to copy. A null Code stays null instead of throwing.
			this.Code = (toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null);
		}

		/// <summary>
		/// The base Initialize runs the update-data defaults before the creation-specific ones.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		[JsonProperty(PropertyName = "code")]
		public MCode Code;
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Read-only view of an AI processing record, with its code, state, timestamps and the name of
	/// the uploaded file.
	/// </summary>
	[Serializable]
	public class MAIProcessingXSInfo:
		MAIProcessingData
	{
		public MAIProcessingXSInfo()
		{
			this.InitializeSpecificFields();
		}

		public MAIProcessingXSInfo(MAIProcessingXSInfo toCopy)
			:
			base(toCopy)
		{
			this.Code = (toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null);
			// State is cloned through its runtime type, just like Code, and a null State stays
			// null.
			this.State = (toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null);
			// DateTime is a value type, so these assignments copy the values. A field that is
			// never set stays at DateTime.MinValue rather than null.
			this.CreationDate = toCopy.CreationDate;
			this.UpdateDate = toCopy.UpdateDate;
			this.OriginalFileName = toCopy.OriginalFileName;
		}

		public override void Initialize()
		{
			base.Initialize();
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		[JsonProperty(PropertyName = "code")]
		public MCode Code;

		[JsonProperty(PropertyName = "state")]
		public MState State;

		[JsonProperty(PropertyName = "creationDate")]
		public DateTime CreationDate;

		[JsonProperty(PropertyName = "updateDate")]
		public DateTime UpdateDate;

		[JsonProperty(PropertyName = "originalFileName")]
		public string OriginalFileName;
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Update message for an AI processing record. It carries the new binary content in addition to
	/// the shared processing data.
	/// </summary>
	[Serializable]
	public class MAIProcessingXSUpdateData:
		MAIProcessingData
	{
		public MAIProcessingXSUpdateData()
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// The base fields are copied, and BinaryData takes the source's instance.
		/// </summary>
		public MAIProcessingXSUpdateData(MAIProcessingXSUpdateData toCopy)
			:
			base(toCopy)
		{
			this.BinaryData = toCopy.BinaryData;
		}

		public override void Initialize()
		{
			base.Initialize();
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		[JsonProperty(PropertyName = "binaryData")]
		public BinaryData BinaryData = new BinaryData();
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Settings for the internal sign-in method. Everything lives in the base configuration.
	/// </summary>
	[Serializable]
	public class MAuthenticationMethodConfigurationInternal:
		MAuthenticationMethodConfigurationBase
	{
		public MAuthenticationMethodConfigurationInternal()
		{
			this.InitializeSpecificFields();
		}

		public MAuthenticationMethodConfigurationInternal(MAuthenticationMethodConfigurationInternal toCopy)
			:
			base(toCopy)
		{
			// no fields to copy
		}

		public override void Initialize()
		{
			base.Initialize();
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// no fields to initialize
		}
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Settings for an external identity-provider sign-in method, holding the connection details
	/// plus the rules for creating users and syncing groups at logon.
	/// </summary>
	[Serializable]
	public class MAuthenticationMethodConfigurationKeycloak:
		MAuthenticationMethodConfigurationBase
	{
		public MAuthenticationMethodConfigurationKeycloak()
		{
			this.InitializeSpecificFields();
		}

		public MAuthenticationMethodConfigurationKeycloak(MAuthenticationMethodConfigurationKeycloak toCopy)
			:
			base(toCopy)
		{
			this.ConnectionURL = toCopy.ConnectionURL;
			// ConnectionGrantType is expected to be one of the ALL_CONNECTIONGRANTTYPE codes. "C"
			// pairs with the client id and secret, and "U" pairs with the user name and password.
			this.ConnectionGrantType = toCopy.ConnectionGrantType;
			this.ConnectionRealm = toCopy.ConnectionRealm;
			this.ConnectionClientId = toCopy.ConnectionClientId;
			// Secrets and passwords are copied as plain strings and are serialized with the rest
			// of the message.
			this.ConnectionClientSecret = toCopy.ConnectionClientSecret;
			this.ConnectionUserName = toCopy.ConnectionUserName;
			this.ConnectionUserPassword = toCopy.ConnectionUserPassword;
			this.AllowCreationAtLogon = toCopy.AllowCreationAtLogon;
			this.SyncGroupsAtEachLogon = toCopy.SyncGroupsAtEachLogon;
		}

		public override void Initialize()
		{
			base.Initialize();
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// no fields to initialize
		}

		[JsonProperty(PropertyName = "connectionURL")]
		public string ConnectionURL;

		[JsonProperty(PropertyName = "connectionGrantType")]
		public string ConnectionGrantType;

		[JsonProperty(PropertyName = "connectionRealm")]
		public string ConnectionRealm;

		[JsonProperty(PropertyName = "connectionClientId")]
		public string ConnectionClientId;

		[JsonProperty(PropertyName = "connectionClientSecret")]
		public string ConnectionClientSecret;

		[JsonProperty(PropertyName = "connectionUserName")]
		public string ConnectionUserName;

		[JsonProperty(PropertyName = "connectionUserPassword")]
		public string ConnectionUserPassword;

		[JsonProperty(PropertyName = "allowCreationAtLogon")]
		public bool AllowCreationAtLogon;

		[JsonProperty(PropertyName = "syncGroupsAtEachLogon")]
		public bool SyncGroupsAtEachLogon;


		public static readonly string CONNECTIONGRANTTYPE_CLIENT_SECRET = "C";
		public static readonly string CONNECTIONGRANTTYPE_USER_PASSWORD = "U";

		/// <summary>
		/// These are the accepted grant type codes. Keep this array in step with the constants
		/// above it.
		/// </summary>
		public static readonly string[] ALL_CONNECTIONGRANTTYPE = { CONNECTIONGRANTTYPE_CLIENT_SECRET, CONNECTIONGRANTTYPE_USER_PASSWORD };
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Basic authentication credentials.
	/// </summary>
	/// <seealso cref="http://en.wikipedia.org/wiki/Basic_access_authentication"/>
	[Serializable]
	public class MCredentials: RestMessage, IMessage
	{
		public MCredentials()
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Field-by-field copy with no null check on toCopy, so passing null throws a
		/// NullReferenceException.
		/// </summary>
		public MCredentials(MCredentials toCopy)
		{
			this.User = toCopy.User;
			this.Password = toCopy.Password;
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// no fields to initialize
		}

		#region User

		/// <summary>
		/// User login.
		/// </summary>
		[JsonProperty(PropertyName = "user")]
		public string User;

		#endregion

		#region Password

		/// <summary>
		/// User password.
		/// </summary>
		[JsonProperty(PropertyName = "password")]
		public string Password;

		#endregion
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Dashboard options for the web client: search bar mode, the pie charts to show and the
	/// carousel panel.
	/// </summary>
	[Serializable]
	public class MDatabaseDashboardConfiguration: RestMessage, IMessage
	{
		public MDatabaseDashboardConfiguration()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseDashboardConfiguration(MDatabaseDashboardConfiguration toCopy)
		{
			this.SearchBarMode = toCopy.SearchBarMode;
			// The list is copied into a new List, so editing PieCharts on the copy leaves the
			// source unchanged. This throws if the source PieCharts is null, for example after
			// JSON sets it to null explicitly.
			this.PieCharts = new List<string>(toCopy.PieCharts);
			this.HidePieChart = toCopy.HidePieChart;
			// The carousel configuration is cloned through its runtime type, the same way Code is
			// cloned in the processing messages, so the two objects never share one nested
			// instance.
			this.CarouselPanelConfiguration = (toCopy.CarouselPanelConfiguration != null ? (MDatabaseWelcomePageCarouselConfiguration)Activator.CreateInstance(toCopy.CarouselPanelConfiguration.GetType(), toCopy.CarouselPanelConfiguration) : null);
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// "N" equals SEARCHBARMODE_NONE, so a new dashboard shows no search bar until a mode
			// is chosen.
			this.SearchBarMode = "N";
			// HidePieChart is the older switch. PieCharts starts as an empty list and is not
			// touched here.
			this.HidePieChart = false;
		}


		#region SearchBarMode

		[JsonProperty(PropertyName = "searchBarMode")]
		public string SearchBarMode;

		public static readonly string SEARCHBARMODE_QUICK = "Q";
		public static readonly string SEARCHBARMODE_FULLTEXT = "F";
		public static readonly string SEARCHBARMODE_LABEL = "L";
		public static readonly string SEARCHBARMODE_NONE = "N";

		/// <summary>
		/// These are the accepted search bar codes. "N" is the default that Initialize sets.
		/// </summary>
		public static readonly string[] ALL_SEARCHBARMODE = { SEARCHBARMODE_QUICK, SEARCHBARMODE_FULLTEXT, SEARCHBARMODE_LABEL, SEARCHBARMODE_NONE };

		#endregion

		#region PieCharts

		[JsonProperty(PropertyName = "pieCharts")]
		public IList<string> PieCharts =  new List<string>();

		#endregion

		#region HidePieChart

		/// <summary>
		/// Defines whether to show the pie chart (in the dashboard) or not.
		/// Use the <see cref="PieCharts"/> instead.
		/// <para>Default value: <see cref="false"/>.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hidePieChart")]
		public bool HidePieChart;

		#endregion

		#region CarouselPanelConfiguration

		[JsonProperty(PropertyName = "carouselPanelConfiguration")]
		public MDatabaseWelcomePageCarouselConfiguration CarouselPanelConfiguration;

		#endregion
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Contains the display options to apply when a scanlet is used in loaded in the scan applet
	/// </summary>
	[Serializable]
	public class MDatabaseScanAppletOptions: RestMessage, IMessage
	{
		/// <summary>
		/// The constructor applies the scan defaults, and so does Initialize, so a reused instance
		/// can be reset to the same values.
		/// </summary>
		public MDatabaseScanAppletOptions()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseScanAppletOptions(MDatabaseScanAppletOptions toCopy)
		{
			this.ThumbnailsViewerLocation = toCopy.ThumbnailsViewerLocation;
			this.ThumbnailsScalingMethod = toCopy.ThumbnailsScalingMethod;
			// Width and height are nullable, so a copy keeps a null that came from JSON instead of
			// turning it into 128.
			this.ThumbnailsWidth = toCopy.ThumbnailsWidth;
			this.ThumbnailsHeight = toCopy.ThumbnailsHeight;
			this.ViewerScalingMethod = toCopy.ViewerScalingMethod;
			this.MaxFileSize = toCopy.MaxFileSize;
			this.MaxNumberOfDocuments = toCopy.MaxNumberOfDocuments;
			this.MaxNumberOfPages = toCopy.MaxNumberOfPages;
			this.MaxNumberOfPagesPerDocument = toCopy.MaxNumberOfPagesPerDocument;
			this.ConfigurationStore = toCopy.ConfigurationStore;
			this.ConfigurationMode = toCopy.ConfigurationMode;
			this.ConfigurationURL = toCopy.ConfigurationURL;
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// These defaults must stay equal to the SOUTH, SPEED, local and rw constants declared
			// below. The literals are repeated here instead of referencing those constants.
			this.ThumbnailsViewerLocation = "SOUTH";
			this.ThumbnailsScalingMethod = "SPEED";
			this.ThumbnailsWidth = 128;
			this.ThumbnailsHeight = 128;
			this.ViewerScalingMethod = "SPEED";
			// -1 is the default for the three count limits. MaxFileSize gets no default and stays
			// null.
			this.MaxNumberOfDocuments = -1;
			this.MaxNumberOfPages = -1;
			this.MaxNumberOfPagesPerDocument = -1;
			this.ConfigurationStore = "local";
			this.ConfigurationMode = "rw";
		}

		#region ThumbnailsViewerLocation

		/// <summary>
		/// The thumbnails location (2D UI) ; whether the viewer should be on the South, North, East or West, relative to the Thumbnails.
		/// <para>Default value: <see cref="THUMBNAILSVIEWERLOCATION_SOUTH"/>.</para>
		/// </summary>
		[JsonProperty(PropertyName = "thumbnailsViewerLocation")]
		public string ThumbnailsViewerLocation;

		/// <summary>
		/// The Thumbnails Viewer will be set to the south of the composite thumbnails viewer.
		/// </summary>
		public static readonly string THUMBNAILSVIEWERLOCATION_SOUTH = "SOUTH";

		/// <summary>
		/// The Thumbnails Viewer will be set to the north of the composite thumbnails viewer.
		/// </summary>
		public static readonly string THUMBNAILSVIEWERLOCATION_NORTH = "NORTH";

		/// <summary>
		/// The Thumbnails Viewer will be set to the east of the composite thumbnails viewer.
		/// </summary>
		public static readonly string THUMBNAILSVIEWERLOCATION_EAST = "EAST";

		/// <summary>
		/// The Thumbnails Viewer will be set to the west of the composite thumbnails viewer.
		/// </summary>
		public static readonly string THUMBNAILSVIEWERLOCATION_WEST = "WEST";

		/// <summary>
		/// These are the accepted viewer location codes. The default "SOUTH" must stay a member of
		/// this array.
		/// </summary>
		public static readonly string[] ALL_THUMBNAILSVIEWERLOCATION = { THUMBNAILSVIEWERLOCATION_SOUTH, THUMBNAILSVIEWERLOCATION_NORTH, THUMBNAILSVIEWERLOCATION_EAST, THUMBNAILSVIEWERLOCATION_WEST };

		#endregion

		#region ThumbnailsScalingMethod

		/// <summary>
		/// The thumbnails scaling method. Allow to drastically reduce the speed of the rendering by recalculating the thumbnail with a bilinear algorithm optimized depending upon the specified characteristic.
		/// <para>Default value: <see cref="THUMBNAILSSCALINGMETHOD_SPEED"/>.</para>
		/// </summary>
		[JsonProperty(PropertyName = "thumbnailsScalingMethod")]
		public string ThumbnailsScalingMethod;

		/// <summary>
		/// Speed method of the Scanlet <i>(not recommanded for greyscale images)</i>.
		/// </summary>
		public static readonly string THUMBNAILSSCALINGMETHOD_SPEED = "SPEED";

		/// <summary>
		/// Smooth edges and color transitions.
		/// </summary>
		public static readonly string THUMBNAILSSCALINGMETHOD_QUALITY = "QUALITY";

		/// <summary>
		/// Even better than the [QUALITY] method but the rendering is slower <i>(not recommended).</i>
		/// </summary>
		public static readonly string THUMBNAILSSCALINGMETHOD_ULTRA_QUALITY = "ULTRA_QUALITY";

		/// <summary>
		/// Mix between the [SPEED] and the [QUALITY] method <i>(not recommended)</i>.
		/// </summary>
		public static readonly string THUMBNAILSSCALINGMETHOD_BALANCED = "BALANCED";

		/// <summary>
		/// The Scanlet will operate the autodetection between [SPEED] and [QUALITY] methods <i>(recommended for bitonal images)</i>.
		/// </summary>
		public static readonly string THUMBNAILSSCALINGMETHOD_AUTOMATIC = "AUTOMATIC";

		/// <summary>
		/// These are the accepted thumbnail scaling codes. They have the same values as the viewer
		/// scaling codes but are kept as a separate set.
		/// </summary>
		public static readonly string[] ALL_THUMBNAILSSCALINGMETHOD = { THUMBNAILSSCALINGMETHOD_SPEED, THUMBNAILSSCALINGMETHOD_QUALITY, THUMBNAILSSCALINGMETHOD_ULTRA_QUALITY, THUMBNAILSSCALINGMETHOD_BALANCED, THUMBNAILSSCALINGMETHOD_AUTOMATIC };

		#endregion

		#region ThumbnailsWidth

		/// <summary>
		/// The width of a thumbnail.
		/// <para>Default value: 128.</para>
		/// </summary>
		[JsonProperty(PropertyName = "thumbnailsWidth")]
		public int? ThumbnailsWidth;

		#endregion

		#region ThumbnailsHeight

		/// <summary>
		/// The height of a thumbnail.
		/// <para>Default value: 128.</para>
		/// </summary>
		[JsonProperty(PropertyName = "thumbnailsHeight")]
		public int? ThumbnailsHeight;

		#endregion

		#region ViewerScalingMethod

		/// <summary>
		/// The viewer scaling method. Allow to drastically reduce the speed of the rendering by recalculating the thumbnail with a bilinear algorithm optimized depending upon the specified characteristic.
		/// <para>Default value: <see cref="VIEWERSCALINGMETHOD_SPEED"/>.</para>
		/// </summary>
		[JsonProperty(PropertyName = "viewerScalingMethod")]
		public string ViewerScalingMethod;

		/// <summary>
		/// Speed method of the Scanlet <i>(not recommanded for greyscale images)</i>.
		/// </summary>
		public static readonly string VIEWERSCALINGMETHOD_SPEED = "SPEED";

		/// <summary>
		/// Smooth edges and color transitions.
		/// </summary>
		public static readonly string VIEWERSCALINGMETHOD_QUALITY = "QUALITY";

		/// <summary>
		/// Even better than the [QUALITY] method but the rendering is slower <i>(not recommended).</i>
		/// </summary>
		public static readonly string VIEWERSCALINGMETHOD_ULTRA_QUALITY = "ULTRA_QUALITY";

		/// <summary>
		/// Mix between the [SPEED] and the [QUALITY] method <i>(not recommended)</i>.
		/// </summary>
		public static readonly string VIEWERSCALINGMETHOD_BALANCED = "BALANCED";

		/// <summary>
		/// The Scanlet will operate the autodetection between [SPEED] and [QUALITY] methods <i>(recommended for bitonal images)</i>.
		/// </summary>
		public static readonly string VIEWERSCALINGMETHOD_AUTOMATIC = "AUTOMATIC";

		/// <summary>
		/// These are the accepted viewer scaling codes. Keep this array in step with the constants
		/// above it.
		/// </summary>
		public static readonly string[] ALL_VIEWERSCALINGMETHOD = { VIEWERSCALINGMETHOD_SPEED, VIEWERSCALINGMETHOD_QUALITY, VIEWERSCALINGMETHOD_ULTRA_QUALITY, VIEWERSCALINGMETHOD_BALANCED, VIEWERSCALINGMETHOD_AUTOMATIC };

		#endregion

		#region MaxFileSize

		/// <summary>
		/// Maximum size of a file.
		/// </summary>
		[JsonProperty(PropertyName = "maxFileSize")]
		public long? MaxFileSize;

		#endregion

		#region MaxNumberOfDocuments

		/// <summary>
		/// Maximum number of document.
		/// <para>Default value: -1</para>
		/// </summary>
		[JsonProperty(PropertyName = "maxNumberOfDocuments")]
		public int? MaxNumberOfDocuments;

		#endregion

		#region MaxNumberOfPages

		/// <summary>
		/// Maximum number of total pages.
		/// <para>Default value: -1</para>
		/// </summary>
		[JsonProperty(PropertyName = "maxNumberOfPages")]
		public int? MaxNumberOfPages;

		#endregion

		#region MaxNumberOfPagesPerDocument

		/// <summary>
		/// Maximum number of pages per document.
		/// <para>Default value: -1</para>
		/// </summary>
		[JsonProperty(PropertyName = "maxNumberOfPagesPerDocument")]
		public int? MaxNumberOfPagesPerDocument;

		#endregion

		#region ConfigurationStore

		/// <summary>
		/// The store location.
		/// <para>Default value: <see cref="CONFIGURATIONSTORE_LOCAL"/>.</para>
		/// </summary>
		[JsonProperty(PropertyName = "configurationStore")]
		public string ConfigurationStore;

		/// <summary>
		/// All parameters processing of the scanlet are located on the local file system.
		/// </summary>
		public static readonly string CONFIGURATIONSTORE_LOCAL = "local";

		/// <summary>
		/// All parameters processing of the scanlet are located on the remote file system.
		/// </summary>
		public static readonly string CONFIGURATIONSTORE_REMOTE = "remote";

		/// <summary>
		/// These are the accepted store codes. The values are lower case, unlike the other scan
		/// option codes.
		/// </summary>
		public static readonly string[] ALL_CONFIGURATIONSTORE = { CONFIGURATIONSTORE_LOCAL, CONFIGURATIONSTORE_REMOTE };

		#endregion

		#region ConfigurationMode

		/// <summary>
		/// The access mode of the scanlet configuration.
		/// <para>Default value: <see cref="CONFIGURATIONMODE_READ_WRITE"/>.</para>
		/// </summary>
		[JsonProperty(PropertyName = "configurationMode")]
		public string ConfigurationMode;

		/// <summary>
		/// The scanlet is locked and supports read only.
		/// </summary>
		public static readonly string CONFIGURATIONMODE_READ_ONLY = "ro";

		/// <summary>
		/// The scanlet supports read and write.
		/// </summary>
		public static readonly string CONFIGURATIONMODE_READ_WRITE = "rw";

		/// <summary>
		/// These are the accepted access mode codes. The default "rw" must stay a member of this
		/// array.
		/// </summary>
		public static readonly string[] ALL_CONFIGURATIONMODE = { CONFIGURATIONMODE_READ_ONLY, CONFIGURATIONMODE_READ_WRITE };

		#endregion

		#region ConfigurationURL

		[JsonProperty(PropertyName = "configurationURL")]
		public string ConfigurationURL;

		#endregion
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Signature options. They hold only the provider code, which is cloned through its runtime
	/// type when copied.
	/// </summary>
	[Serializable]
	public class MDatabaseSignatureOptions: RestMessage, IMessage
	{
		public MDatabaseSignatureOptions()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseSignatureOptions(MDatabaseSignatureOptions toCopy)
		{
			// A null Provider stays null in the copy.
			this.Provider = (toCopy.Provider != null ? (MCode)Activator.CreateInstance(toCopy.Provider.GetType(), toCopy.Provider) : null);
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// no fields to initialize
		}

		#region Provider

		[JsonProperty(PropertyName = "provider")]
		public MCode Provider;

		#endregion
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Task list options. By default, logically deleted objects are shown.
	/// </summary>
	[Serializable]
	public class MDatabaseTasksOptions: RestMessage, IMessage
	{
		public MDatabaseTasksOptions()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseTasksOptions(MDatabaseTasksOptions toCopy)
		{
			this.HideLogicallyDeletedObjects = toCopy.HideLogicallyDeletedObjects;
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			this.HideLogicallyDeletedObjects = false;
		}


		/// <summary>
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideLogicallyDeletedObjects")]
		public bool HideLogicallyDeletedObjects;
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Carousel options for the welcome page, listing the buttons to show.
	/// </summary>
	[Serializable]
	public class MDatabaseWelcomePageCarouselConfiguration: RestMessage, IMessage
	{
		public MDatabaseWelcomePageCarouselConfiguration()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseWelcomePageCarouselConfiguration(MDatabaseWelcomePageCarouselConfiguration toCopy)
		{
			// Buttons is copied into a fresh list, so the copy and the source never share it. A
			// source whose Buttons was set to null makes this constructor throw.
			this.Buttons = new List<string>(toCopy.Buttons);
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}


		#region Buttons

		[JsonProperty(PropertyName = "buttons")]
		public IList<string> Buttons =  new List<string>();

		#endregion
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Welcome page layout. Every panel is shown by default, and each nested configuration stays
	/// null until it is set.
	/// </summary>
	[Serializable]
	public class MDatabaseWelcomePageConfiguration: RestMessage, IMessage
	{
		public MDatabaseWelcomePageConfiguration()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseWelcomePageConfiguration(MDatabaseWelcomePageConfiguration toCopy)
		{
			this.FilterPanelsOnUpdateRight = toCopy.FilterPanelsOnUpdateRight;
			this.HideMainDocumentTreePanel = toCopy.HideMainDocumentTreePanel;
			this.HideSearchesPanel = toCopy.HideSearchesPanel;
			// Each nested panel configuration is copied through its runtime type. A null panel
			// configuration stays null, and callers must handle a null value as "not configured".
			this.SearchesPanelConfiguration = (toCopy.SearchesPanelConfiguration != null ? (MDatabaseWelcomePageSearchesConfiguration)Activator.CreateInstance(toCopy.SearchesPanelConfiguration.GetType(), toCopy.SearchesPanelConfiguration) : null);
			this.HideMyWorkspacePanel = toCopy.HideMyWorkspacePanel;
			this.MyWorkspacePanelConfiguration = (toCopy.MyWorkspacePanelConfiguration != null ? (MDatabaseWelcomePageMyWorkspaceConfiguration)Activator.CreateInstance(toCopy.MyWorkspacePanelConfiguration.GetType(), toCopy.MyWorkspacePanelConfiguration) : null);
			this.HideTasksPanel = toCopy.HideTasksPanel;
			this.TasksPanelConfiguration = (toCopy.TasksPanelConfiguration != null ? (MDatabaseWelcomePageTasksConfiguration)Activator.CreateInstance(toCopy.TasksPanelConfiguration.GetType(), toCopy.TasksPanelConfiguration) : null);
			this.HideConfigurationPanel = toCopy.HideConfigurationPanel;
			this.HideSecurityPanel = toCopy.HideSecurityPanel;
			this.HideMonitoringPanel = toCopy.HideMonitoringPanel;
			this.HideAccordionAdmin = toCopy.HideAccordionAdmin;
			this.HideAccordionPersonalData = toCopy.HideAccordionPersonalData;
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// Every flag starts false, which means nothing is filtered or hidden on a fresh
			// configuration.
			this.FilterPanelsOnUpdateRight = false;
			this.HideMainDocumentTreePanel = false;
			this.HideSearchesPanel = false;
			this.HideMyWorkspacePanel = false;
			this.HideTasksPanel = false;
			this.HideConfigurationPanel = false;
			this.HideSecurityPanel = false;
			this.HideMonitoringPanel = false;
			this.HideAccordionAdmin = false;
			this.HideAccordionPersonalData = false;
		}


		/// <summary>
		/// Indicates whether or not to display only classes and folders for which the user has the update privilege.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "filterPanelsOnUpdateRight")]
		public bool FilterPanelsOnUpdateRight;

		/// <summary>
		/// Defines whether to show the main document tree panel or not.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideMainDocumentTreePanel")]
		public bool HideMainDocumentTreePanel;

		/// <summary>
		/// Defines whether to show the searches panel or not.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideSearchesPanel")]
		public bool HideSearchesPanel;

		/// <summary>
		/// Defines the searches panel entries .
		/// </summary>
		[JsonProperty(PropertyName = "searchesPanelConfiguration")]
		public MDatabaseWelcomePageSearchesConfiguration SearchesPanelConfiguration;

		/// <summary>
		/// Defines whether to show the my workspace panel or not.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideMyWorkspacePanel")]
		public bool HideMyWorkspacePanel;

		/// <summary>
		/// Defines the my workspace entries.
		/// </summary>
		[JsonProperty(PropertyName = "myWorkspacePanelConfiguration")]
		public MDatabaseWelcomePageMyWorkspaceConfiguration MyWorkspacePanelConfiguration;

		/// <summary>
		/// Defines whether to show the tasks panel or not.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideTasksPanel")]
		public bool HideTasksPanel;

		/// <summary>
		/// Defines the tasks panel entries.
		/// </summary>
		[JsonProperty(PropertyName = "tasksPanelConfiguration")]
		public MDatabaseWelcomePageTasksConfiguration TasksPanelConfiguration;

		/// <summary>
		/// Defines whether to show the configuration panel or not.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideConfigurationPanel")]
		public bool HideConfigurationPanel;

		/// <summary>
		/// Defines whether to show the security panel or not.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideSecurityPanel")]
		public bool HideSecurityPanel;

		/// <summary>
		/// Defines whether to show the monitoring panel or not.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideMonitoringPanel")]
		public bool HideMonitoringPanel;

		/// <summary>
		/// Indicates whether to show the accordion admin or not.
		/// Use the hideConfigurationPanel, hideSecurityPanel and hideMonitoringPanel instead
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideAccordionAdmin")]
		public bool HideAccordionAdmin;

		/// <summary>
		/// Indicates whether to show the accordion personal data or not. 
		/// Use the hideMainDocumentTreePanel, hideSearchesPanel and hideMyWorkspacePanel instead.
		/// <para>Default value: falses.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideAccordionPersonalData")]
		public bool HideAccordionPersonalData;
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// This Json type allows to specify our intentions about how to personalize the personal data panel in the administration console.
	/// </summary>
	[Serializable]
	public class MDatabaseWelcomePageMyWorkspaceConfiguration: RestMessage, IMessage
	{
		/// <summary>
		/// The constructor sets every My Workspace entry to visible. Copying transfers all thirteen
		/// flags.
		/// </summary>
		public MDatabaseWelcomePageMyWorkspaceConfiguration()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseWelcomePageMyWorkspaceConfiguration(MDatabaseWelcomePageMyWorkspaceConfiguration toCopy)
		{
			this.HideCreatePersonalObject = toCopy.HideCreatePersonalObject;
			this.HideCreateAutoClassifiedObject = toCopy.HideCreateAutoClassifiedObject;
			this.HideMultiupload = toCopy.HideMultiupload;
			this.HideClipboard = toCopy.HideClipboard;
			this.HideReservedObject = toCopy.HideReservedObject;
			this.HideNotification = toCopy.HideNotification;
			this.HideRecentDocument = toCopy.HideRecentDocument;
			this.HideUnreadObject = toCopy.HideUnreadObject;
			this.HideHomeDirectory = toCopy.HideHomeDirectory;
			this.HideDelegation = toCopy.HideDelegation;
			this.HideFavorite = toCopy.HideFavorite;
			this.HidePreference = toCopy.HidePreference;
			this.HideWasteBin = toCopy.HideWasteBin;
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// Every flag is reset to false, so Initialize makes all workspace entries visible
			// again.
			this.HideCreatePersonalObject = false;
			this.HideCreateAutoClassifiedObject = false;
			this.HideMultiupload = false;
			this.HideClipboard = false;
			this.HideReservedObject = false;
			this.HideNotification = false;
			this.HideRecentDocument = false;
			this.HideUnreadObject = false;
			this.HideHomeDirectory = false;
			this.HideDelegation = false;
			this.HideFavorite = false;
			this.HidePreference = false;
			this.HideWasteBin = false;
		}


		/// <summary>
		/// Indicates whether to show the menu to create personal object or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideCreatePersonalObject")]
		public bool HideCreatePersonalObject;

		/// <summary>
		/// Indicates whether to show the menu to create auto classified object or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideCreateAutoClassifiedObject")]
		public bool HideCreateAutoClassifiedObject;

		/// <summary>
		/// Indicates whether to show the menu multiload or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideMultiupload")]
		public bool HideMultiupload;

		/// <summary>
		/// Indicates whether to show the clipboard or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideClipboard")]
		public bool HideClipboard;

		/// <summary>
		/// Indicates whether to show my reserved objects or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideReservedObject")]
		public bool HideReservedObject;

		/// <summary>
		/// Indicates whether to show my notification or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideNotification")]
		public bool HideNotification;

		/// <summary>
		/// Indicates whether to show my recent documents or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideRecentDocument")]
		public bool HideRecentDocument;

		/// <summary>
		/// Indicates whether to show my unread objects or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideUnreadObject")]
		public bool HideUnreadObject;

		/// <summary>
		/// Indicates whether to show home directory or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideHomeDirectory")]
		public bool HideHomeDirectory;

		/// <summary>
		/// Indicates whether to show delegation or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideDelegation")]
		public bool HideDelegation;

		/// <summary>
		/// Indicates whether to show favorite searches and classes or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideFavorite")]
		public bool HideFavorite;

		/// <summary>
		/// Indicates whether to hide preference or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hidePreference")]
		public bool HidePreference;

		/// <summary>
		/// Indicates whether to hide wastebin or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideWasteBin")]
		public bool HideWasteBin;
	}
}

namespace TorroVan.Messages
{
	/// <summary>
	/// Entries in the searches panel. Every entry is shown by default.
	/// </summary>
	[Serializable]
	public class MDatabaseWelcomePageSearchesConfiguration: RestMessage, IMessage
	{
		public MDatabaseWelcomePageSearchesConfiguration()
		{
			this.InitializeSpecificFields();
		}

		public MDatabaseWelcomePageSearchesConfiguration(MDatabaseWelcomePageSearchesConfiguration toCopy)
		{
			this.HidePersonalSearchesEntry = toCopy.HidePersonalSearchesEntry;
			this.HidePredefinedSearchesEntry = toCopy.HidePredefinedSearchesEntry;
			this.HideFullTextSearchEntry = toCopy.HideFullTextSearchEntry;
			this.HideSearchOnLabelEntry = toCopy.HideSearchOnLabelEntry;
			this.HideQuickSearchEntry = toCopy.HideQuickSearchEntry;
			this.HideBrowseEntry = toCopy.HideBrowseEntry;
		}

		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
			// Every flag is reset to false, so all search entries become visible again after
			// Initialize.
			this.HidePersonalSearchesEntry = false;
			this.HidePredefinedSearchesEntry = false;
			this.HideFullTextSearchEntry = false;
			this.HideSearchOnLabelEntry = false;
			this.HideQuickSearchEntry = false;
			this.HideBrowseEntry = false;
		}


		#region HidePersonalSearchesEntry

		/// <summary>
		/// Indicates whether to show menu personal searches or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hidePersonalSearchesEntry")]
		public bool HidePersonalSearchesEntry;

		#endregion

		#region HidePredefinedSearchesEntry

		/// <summary>
		/// Indicates whether to show menu predefined searches or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hidePredefinedSearchesEntry")]
		public bool HidePredefinedSearchesEntry;

		#endregion

		#region HideFullTextSearchEntry

		/// <summary>
		/// Indicates whether to show menu Fulltext or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideFullTextSearchEntry")]
		public bool HideFullTextSearchEntry;

		#endregion

		#region HideSearchOnLabelEntry

		/// <summary>
		/// Indicates whether to show menu search on object keyword or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideSearchOnLabelEntry")]
		public bool HideSearchOnLabelEntry;

		#endregion

		#region HideQuickSearchEntry

		/// <summary>
		/// Indicates whether to show menu quick search or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideQuickSearchEntry")]
		public bool HideQuickSearchEntry;

		#endregion

		#region HideBrowseEntry

		/// <summary>
		/// Indicates whether to show menu browse or not.
		/// <para>Default value: false.</para>
		/// </summary>
		[JsonProperty(PropertyName = "hideBrowseEntry")]
		public bool HideBrowseEntry;

		#endregion
	}
}
