using System;

namespace TorroVan.Tools
{
	/// <summary>
	/// Common tools.
	/// </summary>
	public class CommonTools
	{
		/// <summary>
		/// Name of the TorroVan document property that is added to office Documents to identify the source document in the TorroVan database.
		/// </summary>
		public static readonly string TORROVAN_LINK_PROP = "TorroVanLink";
		/// <summary>
		/// Name of the TorroVan protocol.
		/// </summary>
		public static readonly string TORROVAN_PROTOCOL = "torrovan:";
		/// <summary>
		/// Extensions for Excel documents.
		/// </summary>
		public static readonly String[] EXCEL_EXTENSION = new String[] { "xls", "xtl", "csv", "xlw", "wk4", "wk3", "wk1", "wks", "wql", "dbf", "dif", "slk", "xla", "xlsx", "xlsm", "xlsb", "mht", "mhtml", "xltx", "xltm", "xlam" };
		/// <summary>
		/// Extensions for word documents.
		/// </summary>
		public static readonly String[] WORD_EXTENSION = new String[] { "docx", "rtd", "txt", "dot", "wps", "doc", "docm", "dotx", "dotm" };
		/// <summary>
		/// Extensions for powerpoint documents.
		/// </summary>
		public static readonly String[] POWERPOINT_EXTENSION = new String[] { "ppt", "pps", "pot", "ppa", "pptx", "pptm", "potx", "potm", "ppsm", "ppam" };
		/// <summary>
		/// Extensions for mail documents.
		/// </summary>
		public static readonly String[] OUTLOOK_EXTENSION = new String[] { "msg", "eml" };
		/// <summary>
		/// Extensions for project documents.
		/// </summary>
		public static readonly String[] PROPJECT_EXTENSION = new String[] { "mpp", "mpd", "mpt", "mpw", "mpx"};
		/// <summary>
		/// Extensions for visio documents.
		/// </summary>
		public static readonly String[] VISIO_EXTENSION = new String[] { "vsd", "vdx", "vss", "vsx", "vst", "vtx", "vsw", "vdw" };
		
		
		
		#region OLE Document Properties
		/// <summary>
		/// Ole document porperty name for application name.
		/// </summary>
		public static readonly String TYPE_APPLICATION_NAME = "Application name";
		/// <summary>
		/// Ole document property name of author.
		/// </summary>
		public static readonly String TYPE_AUTHOR = "Author";
		/// <summary>
		/// Ole document property name for category.
		/// </summary>
		public static readonly String TYPE_CATEGORY = "Category";
		/// <summary>
		/// Ole document property name for character count.
		/// </summary>
		public static readonly String TYPE_CHARACTER_COUNT = "Number of characters";
		/// <summary>
		/// Ole document property name for character count with space.
		/// </summary>
		public static readonly String TYPE_CHARACTER_COUNT_WITH_SPACE = "Number of characters (with spaces)";
		/// <summary>
		/// Ole document property name for comments.
		/// </summary>
		public static readonly String TYPE_COMMENTS = "Comments";
		/// <summary>
		/// Ole document property name for company.
		/// </summary>
		public static readonly String TYPE_COMPANY = "Company";
		/// <summary>
		/// Ole document property name for content status.
		/// </summary>
		public static readonly String TYPE_CONTENT_STATUS = "Content status";
		/// <summary>
		/// Ole document property name of creation date.
		/// </summary>
		public static readonly String TYPE_CREATION_DATE = "Creation date";
		/// <summary>
		/// Ole document porperty name for edit time.
		/// </summary>
		public static readonly String TYPE_EDIT_TIME = "Total editing time";
		/// <summary>
		/// Ole document property name for keywords.
		/// </summary>
		public static readonly String TYPE_KEYWORDS = "Keywords";
		/// <summary>
		/// Ole document property name for last author.
		/// </summary>
		public static readonly String TYPE_LAST_AUTHOR = "Last author";
		/// <summary>
		/// Ole document property name for last printeddate.
		/// </summary>
		public static readonly String TYPE_LAST_PRINTED = "Last Print date";
		/// <summary>
		/// Ole document property name for last saved time.
		/// </summary>
		public static readonly String TYPE_LAST_SAVED = "Last save time";
		/// <summary>
		/// Ole document property name for line count.
		/// </summary>
		public static readonly String TYPE_LINE_COUNT = "Number of lines";
		/// <summary>
		/// Ole document property name for manager.
		/// </summary>
		public static readonly String TYPE_MANAGER = "Manager";
		/// <summary>
		/// Ole document property name for page count.
		/// </summary>
		public static readonly String TYPE_PAGE_COUNT = "Number of pages";
		/// <summary>
		/// Ole document property name for paragraph count.
		/// </summary>
		public static readonly String TYPE_PARAGRAPH_COUNT = "Number of paragraphs";
		/// <summary>
		/// Ole document property name of format.
		/// </summary>
		public static readonly String TYPE_PRESENTATION_FORMAT = "Format";
		/// <summary>
		/// Ole document property name for revision number.
		/// </summary>
		public static readonly String TYPE_REVISION_NUMBER = "Revision number";
		/// <summary>
		/// Ole document property name for security.
		/// </summary>
		public static readonly String TYPE_SECURITY = "Security";
		/// <summary>
		/// Ole document property name of slide count.
		/// </summary>
		public static readonly String TYPE_SLIDE_COUNT = "Number of slides";
		/// <summary>
		/// Ole document property name for template.
		/// </summary>
		public static readonly String TYPE_TEMPLATE = "Template";
		/// <summary>
		/// Ole document property name for word count.
		/// </summary>
		public static readonly String TYPE_WORD_COUNT = "Number of words";
		/// <summary>
		/// Ole document property name for subject.
		/// </summary>
		public static readonly String TYPE_SUBJECT = "Subject";
		/// <summary>
		/// Ole document property name for title.
		/// </summary>
		public static readonly String TYPE_TITLE = "Title";
		/// <summary>
		/// Ole document propery name for Recipients.
		/// </summary>
		public static readonly String TYPE_RECIPIENTS = "Recipients";
		/// <summary>
		/// Ole document property name for attachment count.
		/// </summary>
		public static readonly String TYPE_ATTACHMENT_COUNT = "Number of attachment";
		/// <summary>
		/// Ole document property name for carbone copie.
		/// </summary>
		public static readonly String TYPE_CARBONE_COPY = "Carbone copy";
		/// <summary>
		/// Ole document property name for body.
		/// </summary>
		public static readonly String TYPE_BODY = "Body";
		/// <summary>
		/// Ole document property name for To.
		/// </summary>
		public static readonly String TYPE_TO = "To";
		#endregion
		
		/// <summary>
		/// Relative pathname of help files for the office integration.
		/// </summary>
		public static readonly String HELP_OFFICE_FILENAME = @"..\Documentation\Office\{%LANGUAGE%}\officeintegrationhelp.htm";
		/// <summary>
		/// Relative pathname of help files for the database extractor.
		/// </summary>
		public static readonly String HELP_DBEXTRACTOR_FILENAME = @"..\Documentation\DBExtractor\{%LANGUAGE%}\dbextractorhelp.htm";
		
		/// <summary>
		/// Token appearing in <see cref="HELP_OFFICE_FILENAME"/> and <see cref="HELP_DBEXTRACTOR_FILENAME"/> that must be replaced by the language to use.
		/// Do *NOT* localize this one.
		/// </summary>
		public static readonly String DUMMY_HELP_LANGUAGE = "{%LANGUAGE%}";
	}
}
