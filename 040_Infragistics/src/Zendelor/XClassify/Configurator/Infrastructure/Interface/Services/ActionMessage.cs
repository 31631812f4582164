using System;
using System.Collections.Specialized;
using System.Xml;
using System.IO;

using Microsoft.Practices.CompositeUI;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
	public class ActionTarget
	{
		public object              Target;   // target window or view
		/// <summary>
		/// Per the field's note, this is the work item of the target when Tag is
		/// "Windows:SolutionWindow".
		/// </summary>
		public WorkItem            WorkItem; // workitem of target Tag=="Windows:SolutionWindow"
	}
	
	///<summary>
	/// Action URI data for dataut of type string
	/// </summary>
	public sealed class EditActionDataSimpleText: IEditActionData
	{
		private string _text;

		public string Text => _text;

		public EditActionDataSimpleText(string text)  
		{
			_text = text;
		}

		/// <summary>
		/// The type of the data contained in this action.
		/// </summary>
		public EditActionDataType Type => EditActionDataType.Text;

		/// <summary>
		/// The tag is used by the listeners to select the right processor for the data.
		/// </summary>
	  public string Tag
		{
			get => "Windows:SimpleText";
		}
	}

	
	///<summary>
	/// Action URI data for data to be transferred in the filelist format
	/// </summary>
	public sealed class EditActionDataFileList: IEditActionData
	{
		private StringCollection _fileList;

		public StringCollection FileList => _fileList;

		public EditActionDataFileList(StringCollection fileList)
		{
			_fileList = fileList;
		}

		/// <summary>
		/// The type of the data contained in this action.
		/// </summary>
		public EditActionDataType Type => EditActionDataType.FileList;

		/// <summary>
		/// The tag is used by interested listeners to show the target will work.
		/// Listeners have to observe CanPaste events.
		/// </summary>
	  public string Tag
		{
			get => "Windows:FileList";
		}

	}

	///<summary>
	/// Action from the BRAROZO world to target which interprets the data customized.
	///</summary>
	/// <remarks>
	///  The text format is a valid XML document of the form
	///  <SolutionDesignerExchange Tag="Windows:ClassTrio" ClipboardFormat="1.0">
	///    [XML UTF-16 Data]
	///  </SolutionDesignerExchange>
	/// </remarks>
	public sealed class EditActionDataCustom: IEditActionData
	{
		private XmlTextWriter _xmlWriter;
		private string _tag;

		private string _text;

		public XmlTextWriter XmlWriter => _xmlWriter;

		public string XmlText => _text;

		// used internally in CreateActionDataCustomForWriting
		private EditActionDataCustom() {}

		public EditActionDataCustom(string text)  
		{
			// Checks the root element and format version and reads Tag; a wrong ClipboardFormat
			// throws InvalidDataException, while a different root leaves Tag null.
			InitDataReader(this, text);
			_text = text;
		}

		/// <summary>
		/// Get a new reader for contained xml, only available for
		/// objects created by the text constructor.
		/// </summary>
		public XmlTextReader CreateXmlReader()
		{
			StringReader sr = new StringReader(_text);
			XmlTextReader xr = new XmlTextReader(sr);
			// With no resolver, external entities and DTD references in the pasted text are not
			// fetched.
			xr.XmlResolver = null;
			// Returns null when the root is not SolutionDesignerExchange; on objects built for
			// writing, _text is null and StringReader throws.
			if (xr.IsStartElement("SolutionDesignerExchange"))
			{
				xr.MoveToContent();
				return xr;
			}
			else
				return null;
		}

		/// <summary>
		/// The type of the data contained in this action.
		/// </summary>
		public EditActionDataType Type => EditActionDataType.Custom;

		/// <summary>
		/// The tag is used by the listeners to select the right processor for the data.
		/// </summary>
		public string Tag
	{
			get => _tag;
					set => _tag = value;
	}

		/// <summary>
		/// Creates a constructor for this class to be used to write new data to xml.
		/// To be used to create xml from an object, it has meaningless contents
		/// when used for an object supplied by the nonempty text constructor.
		/// </summary>
		public static EditActionDataCustom CreateActionDataCustomForWriting(string tag, StringWriter dataWriter)
		{

			EditActionDataCustom actionData = new EditActionDataCustom();
			XmlTextWriter xw = new XmlTextWriter(dataWriter);
			xw.Formatting = Formatting.Indented;

			xw.WriteStartDocument();
			xw.WriteStartElement("SolutionDesignerExchange");
			xw.WriteAttributeString("Tag", tag);
			// Readers refuse any version other than "1.0", so changing this string breaks pasting
			// between builds that differ.
			xw.WriteAttributeString("ClipboardFormat", "1.0");

			actionData._tag = tag;
			actionData._xmlWriter = xw;

			return actionData;
		}

		/// <summary>
		/// Initializes an xml reader with the text and checks the _text document
		/// to be a custom EditActionDataCustom object.
	/// </summary>
	/// <param name="actionData">The actionData to use.</param>
	/// <param name="text">The text to init the reader with.</param>
	internal static XmlTextReader InitDataReader(EditActionDataCustom actionData, string text)
	{
		StringReader sr = new StringReader(text);
		XmlTextReader xr = new XmlTextReader(sr);
		xr.XmlResolver = null;
		if (xr.IsStartElement("SolutionDesignerExchange"))
		{
				if (xr.GetAttribute("ClipboardFormat") != "1.0")
					throw new InvalidDataException("unexpected ClipboardFormat " + xr.GetAttribute("ClipboardFormat"));


			actionData._tag = xr.GetAttribute("Tag");

			xr.MoveToContent();
			return xr;
		}
		else
			return null;
    }
    

	}



	public class EditPasteAction
	{
		public readonly ActionTarget	Target;
		public readonly IEditActionData Data;
		/// <summary>
		/// To associate me with the EditPasteFinished, the one who inited the action.
		/// </summary>
		public readonly Guid            Guid;

		public EditPasteAction(ActionTarget target, IEditActionData data)
		{
			Target = target;
			Data = data;
			// A fresh Guid per action lets the matching EditPasteFinished be linked back to the
			// action that started it.
			Guid = Guid.NewGuid();
		}

		private EditPasteAction() {}
	}

	public class EditPasteFinished
	{
		public readonly ActionTarget    Target;
		public readonly IEditActionData ActionData;
		/// <summary>
		/// Defaults to false, so a handler has to set it to report success.
		/// </summary>
		public bool                     Succeeded = false;
		public readonly object					CustomData;

		public EditPasteFinished(ActionTarget target, IEditActionData actionData, object customData)
		{
			Target = target;
			ActionData = actionData;
			CustomData = customData;
		}

		private EditPasteFinished() {}
	}


}
