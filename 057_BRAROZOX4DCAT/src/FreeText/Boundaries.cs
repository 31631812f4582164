using System;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.FreeText
	{
	/// <summary>
	/// Set of boundaries of a selection.
	/// This structure is RoundTrip XML capable
	/// </summary>
	public class Boundaries
		{

		internal Boundaries Clone()
			{

			Boundaries o = new Boundaries();

			o.Start = Start;
			o.Stop = Stop;

			return o;
			}


		/// <summary>
		/// Writes the configuration names from BoundToString, which differ from the enum names used
		/// by WriteToXML.
		/// </summary>
		internal void DumpCfg(Data oData)
			{

			if (!oData.IsNode())
				{
				oData.SetToRoot();
				}

			if(Start!=0)
				{
				oData.CreateChildStr("StartBound", BoundToString(Start));
				}
			if (Stop != 0)
				{
				oData.CreateChildStr("StopBound", BoundToString(Stop));
				}
			}

		internal void WriteToXML(Data oData)
			{

			if (!oData.IsNode())
				{
				oData.SetToRoot();
				}

			if (Start != 0)
				{
				oData.CreateChildStr("Start", Start.ToString());
				}
			if(Stop!=0)
				{
				oData.CreateChildStr("Stop", Stop.ToString());
				}
			}

		/// <summary>
		/// Both bounds default to Anywhere when the node is absent or a child is missing.
		/// </summary>
		internal void LoadFromXML(Data oData)
			{

			Boundary b = Boundary.Anywhere;
			Stop = Start = b;

			if(oData==null || !oData.IsNode())
				{
				return;
				}

			string s = oData.GetChildValStr("Start", Boundary.Anywhere.ToString());
			// Parsing ignores case and throws on an unknown name.
			Start = (Boundary)Enum.Parse(typeof(Boundary), s, true);

			s = oData.GetChildValStr("Stop", Boundary.Anywhere.ToString());
			Stop = (Boundary)Enum.Parse(typeof(Boundary), s, true);
			}


		private string BoundToString(Boundary eBound)
			{

			switch(eBound)
				{
				case Boundary.WithInput:
					{
					return "AtStringBound";
					}
				case Boundary.WithSegment:
					{
					return "AtSegBound";
				}
				case Boundary.WithWord:
					{
					return "AtWordBound";
				}
				case Boundary.AtSeparator:
					{
					return "AtSeparator";
				}
				case Boundary.Anywhere:
					{
					return "Inside";
				}

				case Boundary.Completion:
					{
					return "Outside";
				}
				// Unknown values fall back to the same name as Anywhere.
				default:
					{
					return "Inside";
				}
				}
			}


		/// <summary>
		/// Selection start boundary which can be char bound
		/// a separator or a word or hierarchical sequence
		/// bound or liternally anywhere.
		/// </summary>
		public Boundary Start
			{
			get;
			set;
			}


		/// <summary>
		/// Selection end boundary which can be char bound
		/// a separator or a word or hierarchical sequence
		/// bound or literally anywhere.
		/// </summary>
		public Boundary Stop
			{
			get;
			set;
			}


		/// <summary>
		/// Select only entire segments which overlap with the given rectangle.
		/// </summary>
		public bool WholeSegments
			{
			get
				{
				// True only when both bounds are WithSegment.
				return (Start==Boundary.WithSegment && Start==Stop);
				}

			set
				{
				// Clearing the flag resets both bounds to Anywhere, even if they held another
				// mode.
				Stop = Start = value ? Boundary.WithSegment : Boundary.Anywhere;
				}
			}


		/// <summary>
		/// Select only entire words which overlap with the given rectangle.
		/// </summary>
		public bool WholeWords
			{
			get
				{
				return (Start == Boundary.WithWord && Start == Stop);
				}

			set
				{
				Stop = Start = value ? Boundary.WithWord : Boundary.Anywhere;
				}
			}


		/// <summary>
		/// Select entire input text: any intersection of the selection
		/// region with the input text area will select the whole text.
		/// </summary>
		public bool WholeInput
			{
			get
				{
				return (Start == Boundary.WithInput && Start == Stop);
				}

			set
				{
				Stop = Start = value ? Boundary.WithInput : Boundary.Anywhere;
				}
			}


		/// <summary>
		/// Clones the object. It is useful for OCR servers
		/// to prevent the clients from unpredicted impact
		/// to one another through the OCR objects.
		/// </summary>
		public static Boundaries Copy(Boundaries o)
			{

			if(o!=null)
				{
				return o.Clone();
				}
			else
				{
				return null;
				}
			}


		public Boundaries()
			{
			}

		}	// Boundaries


	}
