using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Tools;

namespace TorroVan.Services.API
{
	/// <summary>
	/// Static wrapper over the rendition settings resource. Every route is relative to the database
	/// the connection names, filled in for the {database} placeholder.
	/// </summary>
	public class
	RenditionSettings
	{
		#region #================ Interface

		/// <summary>
		/// Private constructor: the class only groups static calls and is never instantiated.
		/// </summary>
		private RenditionSettings(){}

		/// <summary>
		/// Returns the code the server assigns to the new settings; keep it for Load, Update and
		/// Delete.
		/// </summary>
		public static MCode
		Create(MRenditionSettingsCreateData renditionSettings_ //!< [in] information needed to create a new renditionSettings
			, Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendPost<MCode>(
				"/database/code({database})/renditionsettings",
				new string[]{},
				new IMessage[]{},
				renditionSettings_);
		}

		/// <summary>
		/// Same route and criteria as Count, but format "info" asks for the full records rather
		/// than a number.
		/// </summary>
		public static IList<MRenditionSettingsInfo>
		Search(MRenditionSettingsSearchCriteria criteria_ //!< [in] search criteria parameters
			, Connection connection_ //!< [in] connection data
		)
		{
			// Query names and values pair up by position, so "format" goes with "info" and
			// "criteria" with criteria_; the two arrays must keep the same length and order.
			return connection_.SendGet<IList<MRenditionSettingsInfo>>(
				"/database/code({database})/renditionsettings",
				new string[]{},
				new IMessage[]{},
				new string[]{"format", "criteria"},
				new IMessage[]{new MCode("info"), criteria_});
		}

		public static MInteger
		Count(
			MRenditionSettingsSearchCriteria criteria_ //!< [in] search criteria parameters
			, Connection connection_ //!< [in] connection data
		)
		{
			// Differs from Search only in the format value "count", which makes the server return
			// a number instead of records.
			return connection_.SendGet<MInteger>(
				"/database/code({database})/renditionsettings",
				new string[]{},
				new IMessage[]{},
				new string[]{"format", "criteria"},
				new IMessage[]{new MCode("count"), criteria_});
		}

		public static MRenditionSettingsInfo
		Load(
			MCode renditionsettings_ //!< [in] unique code of the renditionSettings
			, Connection connection_ //!< [in] connection data
		)
		{
			// Each entry in the names array fills the {name} placeholder of the same name in the
			// route, here {renditionsettings}.
			return connection_.SendGet<MRenditionSettingsInfo>(
				"/database/code({database})/renditionsettings/code({renditionsettings})",
				new string[]{"renditionsettings"},
				new IMessage[]{renditionsettings_},
				new string[]{},
				new IMessage[]{});
		}

		public static void
		Update(
			MCode renditionsettings_, //!< [in] unique code of the renditionSettings
			MRenditionSettingsData renditionSettingsData_, //!< [in] information needed to update the renditionSettings
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/renditionsettings/code({renditionsettings})",
				new string[]{"renditionsettings"},
				new IMessage[]{renditionsettings_},
				renditionSettingsData_);
		}

		/// <summary>
		/// Posts with no body; the action is carried only by the trailing route segment.
		/// </summary>
		public static void
		Desactivate(
			MCode renditionsettings_, //!< [in] unique code of the renditionSettings
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/renditionsettings/code({renditionsettings})/desactivate",
				new string[]{"renditionsettings"},
				new IMessage[]{renditionsettings_},null);
		}

		public static void
		Reactivate(
			MCode renditionsettings_ //!< [in] unique code of the renditionSettings
			, Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/renditionsettings/code({renditionsettings})/reactivate",
				new string[]{"renditionsettings"},
				new IMessage[]{renditionsettings_},null);
		}

		public static void
		Delete(
			MCode renditionsettings_, //!< [in] unique code of the renditionSettings
			Connection connection_ //!< [in] connection data
		)
		{
			// A DELETE sends no body, so this overload takes no data argument.
			connection_.SendDelete<object>(
				"/database/code({database})/renditionsettings/code({renditionsettings})",
				new string[]{"renditionsettings"},
				new IMessage[]{renditionsettings_});
		}

		#endregion
	}
}
