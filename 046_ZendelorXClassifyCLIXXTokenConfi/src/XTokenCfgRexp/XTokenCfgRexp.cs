/*
 * Maps a token configuration to and from XML in the XTokenCfgRexp namespace: a Definition string,
 * nine option elements, and the StartAtWord and StopAtWord flags. Each option is its own small
 * class with a Global attribute beside an int, bool or string text value, and every option
 * constructor sets Global to true. The root exposes each option through a property that creates
 * the object on first read, so reading a property is enough to make its element appear on the next
 * save. MakeSchemaCompliant walks all nine options in element order and so forces each of them
 * into existence before serialization.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.ComponentModel;
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp
{
	/// <summary>
	/// Root element of the document; its fields are serialized as qualified child elements in the
	/// same namespace as the root.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlRootAttribute(ElementName = "XTokenCfgRexp", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", IsNullable = false)]
	public class XTokenCfgRexp : Zendelor.XClassify.CLIX.Config.XToken.IXTokenConfigurationBase
	{

		/// <summary>
		/// Written as the Definition element when not null. The constructor starts it as an empty
		/// string, so a new instance writes an empty element. MakeSchemaCompliant does not restore
		/// it if it is later set to null.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(ElementName = "Definition", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "string", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public string __Definition;

		/// <summary>
		/// The nine option fields that follow are plain references. A null one is left out of the
		/// XML because IsNullable is false, and the matching property getter replaces null with a
		/// fresh default instance.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(StartPage), ElementName = "StartPage", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public StartPage __StartPage;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(PageBound), ElementName = "PageBound", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public PageBound __PageBound;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(MaxMatches), ElementName = "MaxMatches", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public MaxMatches __MaxMatches;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(MaxDist), ElementName = "MaxDist", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public MaxDist __MaxDist;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(MaxLocDist), ElementName = "MaxLocDist", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public MaxLocDist __MaxLocDist;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(MaxPercent), ElementName = "MaxPercent", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public MaxPercent __MaxPercent;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(IgnoreCase), ElementName = "IgnoreCase", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public IgnoreCase __IgnoreCase;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(IgnoreBlanks), ElementName = "IgnoreBlanks", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public IgnoreBlanks __IgnoreBlanks;

		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(IgnoreChars), ElementName = "IgnoreChars", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public IgnoreChars __IgnoreChars;

		/// <summary>
		/// Written as an xs:boolean element only while __StartAtWordSpecified is true.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(ElementName = "StartAtWord", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "boolean", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __StartAtWord;

		/// <summary>
		/// The serializer matches this flag to __StartAtWord by name. It is already true after
		/// construction because the constructor goes through the StartAtWord setter.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __StartAtWordSpecified;

		[System.Xml.Serialization.XmlElementAttribute(ElementName = "StopAtWord", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "boolean", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __StopAtWord;

		/// <summary>
		/// Same pairing for __StopAtWord; clearing it by hand drops StopAtWord from the output even
		/// if its value is true.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __StopAtWordSpecified;

		/// <summary>
		/// A plain pass-through with no Specified flag, so null is accepted and only causes the
		/// element to be omitted.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public string Definition
		{
			get
			{
				return this.__Definition;
			}

			set
			{
				this.__Definition = value;
			}
		}

		/// <summary>
		/// Reading this property has a side effect: a null field becomes a new StartPage with
		/// Global true, and that object will then be serialized.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public StartPage StartPage
		{
			get
			{
				if (this.__StartPage==null)
					this.__StartPage = new StartPage();
				return this.__StartPage;
			}

			// Assigning null here drops the StartPage element again, until the next read of the
			// property recreates it.
			set
			{
				this.__StartPage = value;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public PageBound PageBound
		{
			get
			{
				if (this.__PageBound==null)
					this.__PageBound = new PageBound();
				return this.__PageBound;
			}

			set
			{
				this.__PageBound = value;
			}
		}

		/// <summary>
		/// Uses the same lazy creation as StartPage. A newly created MaxMatches has Value 0 with
		/// its Value flag still false, because its constructor only sets Global.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public MaxMatches MaxMatches
		{
			get
			{
				if (this.__MaxMatches==null)
					this.__MaxMatches = new MaxMatches();
				return this.__MaxMatches;
			}

			set
			{
				this.__MaxMatches = value;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public MaxDist MaxDist
		{
			get
			{
				if (this.__MaxDist==null)
					this.__MaxDist = new MaxDist();
				return this.__MaxDist;
			}

			set
			{
				this.__MaxDist = value;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public MaxLocDist MaxLocDist
		{
			get
			{
				if (this.__MaxLocDist==null)
					this.__MaxLocDist = new MaxLocDist();
				return this.__MaxLocDist;
			}

			set
			{
				this.__MaxLocDist = value;
			}
		}

		/// <summary>
		/// Lazily created like the other options; no range is enforced on the integer it carries.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public MaxPercent MaxPercent
		{
			get
			{
				if (this.__MaxPercent==null)
					this.__MaxPercent = new MaxPercent();
				return this.__MaxPercent;
			}

			set
			{
				this.__MaxPercent = value;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public IgnoreCase IgnoreCase
		{
			get
			{
				if (this.__IgnoreCase==null)
					this.__IgnoreCase = new IgnoreCase();
				return this.__IgnoreCase;
			}

			set
			{
				this.__IgnoreCase = value;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public IgnoreBlanks IgnoreBlanks
		{
			get
			{
				if (this.__IgnoreBlanks==null)
					this.__IgnoreBlanks = new IgnoreBlanks();
				return this.__IgnoreBlanks;
			}

			set
			{
				this.__IgnoreBlanks = value;
			}
		}

		/// <summary>
		/// The only option whose getter yields an object holding a string, which is null until set.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public IgnoreChars IgnoreChars
		{
			get
			{
				if (this.__IgnoreChars==null)
					this.__IgnoreChars = new IgnoreChars();
				return this.__IgnoreChars;
			}

			set
			{
				this.__IgnoreChars = value;
			}
		}

		/// <summary>
		/// Assigning any value, false included, marks the element as specified, so once assigned it
		/// is always written.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public bool StartAtWord
		{
			get
			{
				return this.__StartAtWord;
			}

			set
			{
				this.__StartAtWord = value;
				this.__StartAtWordSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public bool StopAtWord
		{
			get
			{
				return this.__StopAtWord;
			}

			set
			{
				this.__StopAtWord = value;
				this.__StopAtWordSpecified = true;
			}
		}

		/// <summary>
		/// The nine option objects are not created here; they stay null until their property is
		/// read or MakeSchemaCompliant runs.
		/// </summary>
		public XTokenCfgRexp()
		{
			this.Definition = string.Empty;
			// Both word flags start true, and going through the setters also raises their
			// Specified flags, so both elements are written by default.
			this.StartAtWord = true;
			this.StopAtWord = true;

		}

		/// <summary>
		/// Each line reads a property, which creates a missing option object, and then calls that
		/// object's MakeSchemaCompliant, whose body is empty in all nine classes here. Example: on
		/// a fresh instance all nine fields go from null to default objects with Global true, so
		/// nine option elements are written, each carrying Global="true". Definition and the two
		/// word flags are not touched.
		/// </summary>
		public void MakeSchemaCompliant()
		{

			this.StartPage.MakeSchemaCompliant();
			this.PageBound.MakeSchemaCompliant();
			this.MaxMatches.MakeSchemaCompliant();
			this.MaxDist.MakeSchemaCompliant();
			this.MaxLocDist.MakeSchemaCompliant();
			this.MaxPercent.MakeSchemaCompliant();
			this.IgnoreCase.MakeSchemaCompliant();
			this.IgnoreBlanks.MakeSchemaCompliant();
			this.IgnoreChars.MakeSchemaCompliant();



		}

	}

	/// <summary>
	/// Option element whose Global attribute and integer text content each have their own Specified
	/// flag. PageBound, MaxMatches, MaxDist, MaxLocDist and MaxPercent repeat this same shape.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "StartPage", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class StartPage
	{


		/// <summary>
		/// Serialized as the Global attribute on the StartPage element and written only while
		/// __GlobalSpecified is true.
		/// </summary>
		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		/// <summary>
		/// Becomes the element's text content as an int. It starts at 0 without __ValueSpecified
		/// being set.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType = "int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Value;

		/// <summary>
		/// Stays false on a new instance; in this class, only the Value setter turns it on.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			// Raising the flag in the setter means that any assignment, false included, puts the
			// attribute in the output.
			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		/// <summary>
		/// Assigning through the property rather than the field sets __GlobalSpecified, so every
		/// new StartPage writes Global="true".
		/// </summary>
		public StartPage()
		{
			this.Global = true;

		}

		/// <summary>
		/// Empty, so the root's call on this option changes nothing beyond the object's lazy
		/// creation.
		/// </summary>
		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Same layout as StartPage: a Global attribute and int text content, each with its own
	/// Specified flag.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "PageBound", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class PageBound
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		/// <summary>
		/// Integer text content of PageBound; no bounds are checked on assignment.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType = "int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Value;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		/// <summary>
		/// Global becomes true and flagged; Value stays 0 and unflagged.
		/// </summary>
		public PageBound()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Same layout as StartPage, used for the MaxMatches element.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "MaxMatches", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class MaxMatches
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		/// <summary>
		/// Any int is accepted here, including negatives; nothing in this class limits it.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType = "int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Value;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				// Setting Value, even to 0, flags it as specified, which differs from the
				// untouched default of 0.
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		public MaxMatches()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Same layout as StartPage, used for the MaxDist element.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "MaxDist", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class MaxDist
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		/// <summary>
		/// Integer text of MaxDist, with the same unflagged 0 default as the other int options.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType = "int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Value;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		public MaxDist()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Same layout as StartPage, used for the MaxLocDist element.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "MaxLocDist", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class MaxLocDist
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		[System.Xml.Serialization.XmlTextAttribute(DataType = "int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Value;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		/// <summary>
		/// As in every option class here, only Global is initialized in the constructor.
		/// </summary>
		public MaxLocDist()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Same layout as StartPage, used for the MaxPercent element.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "MaxPercent", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class MaxPercent
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		/// <summary>
		/// A plain int with no check for a 0 to 100 range.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType = "int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Value;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		public MaxPercent()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Differs from the int options only in its text content, which is an xs:boolean; the default
	/// Value of false is left unflagged.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "IgnoreCase", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class IgnoreCase
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		/// <summary>
		/// Text content is written as true or false, following the boolean data type.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Value;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public bool Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		/// <summary>
		/// Sets only Global, so a new IgnoreCase has Value false with __ValueSpecified false.
		/// </summary>
		public IgnoreCase()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Same boolean layout as IgnoreCase, used for the IgnoreBlanks element.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "IgnoreBlanks", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class IgnoreBlanks
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		[System.Xml.Serialization.XmlTextAttribute(DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Value;

		/// <summary>
		/// Stays false until the Value setter runs, so an untouched false default and an assigned
		/// false can be told apart.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public bool Value
		{
			get
			{
				return this.__Value;
			}

			set
			{
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}

		public IgnoreBlanks()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}

	/// <summary>
	/// Unlike the other options, the text content here is a string with no Specified flag, so
	/// whether text is written depends only on __Value not being null.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "IgnoreChars", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd")]
	public class IgnoreChars
	{


		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Global", DataType = "boolean")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __Global;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;

		/// <summary>
		/// Free string text content; the class applies no format or length rules to it.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType = "string")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public string __Value;

		[System.Xml.Serialization.XmlIgnore]
		public bool Global
		{
			get
			{
				return this.__Global;
			}

			set
			{
				this.__Global = value;
				this.__GlobalSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public string Value
		{
			get
			{
				return this.__Value;
			}

			// Plain assignment: null is accepted, and there is no flag to update.
			set
			{
				this.__Value = value;
			}
		}

		/// <summary>
		/// Value is not initialized, so a new IgnoreChars holds a null string with Global true.
		/// </summary>
		public IgnoreChars()
		{
			this.Global = true;

		}

		public void MakeSchemaCompliant()
		{


		}



	}
}
