using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Tools;

namespace TorroVan.Services.API
{
	/// <summary>
	/// Static wrapper over the thumbnail settings resource, with the same routes and calls as
	/// RenditionSettings.
	/// </summary>
	public class
	ThumbnailSettings
	{
		#region -=-=-=-=-=-=-=-=-=- Interface -=-=-=-=-=-=-=-=-=-
		private ThumbnailSettings() {}

		public static MCode
		Create(MThumbnailSettingsCreateData thumbnail_ //!< [in] information needed to create a new thumbnailSettings
		, Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendPost<MCode>(
				"/database/code({database})/thumbnailsettings",
				new string[]{},
				new IMessage[]{},
				thumbnail_);
		}

		public static MInteger
		Count(
			MThumbnailSettingsSearchCriteria searchCriteria_ //!< [in] search criteria parameters
			, Connection connection_ //!< [in] connection data
		)
		{
			// The criteria go under the query name "searchCriteria" here, whereas
			// RenditionSettings uses "criteria"; the name must match what this route expects.
			return connection_.SendGet<MInteger>(
				"/database/code({database})/thumbnailsettings",
				new string[]{},
				new IMessage[]{},
				new string[]{"format", "searchCriteria"},
				new IMessage[]{new MCode("count"), searchCriteria_});
		}

		public static IList<MThumbnailSettingsInfo>
		Search(MThumbnailSettingsSearchCriteria searchCriteria_ //!< [in] search criteria parameters
			, Connection connection_ //!< [in] connection data
		)
		{
			// Same query as Count, but format "info" returns the full records.
			return connection_.SendGet<IList<MThumbnailSettingsInfo>>(
				"/database/code({database})/thumbnailsettings",
				new string[]{},
				new IMessage[]{},
				new string[]{"format", "searchCriteria"},
				new IMessage[]{new MCode("info"), searchCriteria_});
		}

		public static MThumbnailSettingsInfo
		Load(
			MCode thumbnailsettings_ //!< [in] unique code of the thumbnailSettings
			, Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MThumbnailSettingsInfo>(
				"/database/code({database})/thumbnailsettings/code({thumbnailsettings})",
				new string[]{"thumbnailsettings"},
				new IMessage[]{thumbnailsettings_},
				new string[]{},
				new IMessage[]{});
		}

		public static void
		Update(
			MCode thumbnailsettings_, //!< [in] unique code of the thumbnailSettings
			MThumbnailSettingsData thumbnail_, //!< [in] information needed to update the thumbnailSettings
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/thumbnailsettings/code({thumbnailsettings})",
				new string[]{"thumbnailsettings"},
				new IMessage[]{thumbnailsettings_},
				thumbnail_);
		}

		public static void
		Desactivate(
			MCode thumbnailsettings_, //!< [in] unique code of the thumbnailSettings
			Connection connection_ //!< [in] connection data
		)
		{
			// Posts with no body; the "/desactivate" segment alone selects the action.
			connection_.SendPost<object>(
				"/database/code({database})/thumbnailsettings/code({thumbnailsettings})/desactivate",
				new string[]{"thumbnailsettings"},
				new IMessage[]{thumbnailsettings_},null);
		}

		public static void
		Reactivate(
			MCode thumbnailsettings_ //!< [in] unique code of the thumbnailSettings
			, Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/thumbnailsettings/code({thumbnailsettings})/reactivate",
				new string[]{"thumbnailsettings"},
				new IMessage[]{thumbnailsettings_},null);
		}

		public static void
		Delete(
			MCode thumbnailsettings_, //!< [in] unique code of the thumbnailSettings
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendDelete<object>(
				"/database/code({database})/thumbnailsettings/code({thumbnailsettings})",
				new string[]{"thumbnailsettings"},
				new IMessage[]{thumbnailsettings_});
		}

		#endregion
	}
}
