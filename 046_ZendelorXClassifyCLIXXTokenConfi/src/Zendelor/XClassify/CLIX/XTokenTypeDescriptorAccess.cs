/*
 * Describes two token engines to the XToken configuration framework through its
 * IXTokenTypeDescriptor and IXTokenDescriptor interfaces: a barcode engine that reads images and a
 * page-geometry engine that reads image attributes. Each type descriptor builds its token
 * descriptor once, in its constructor, and GetXTokenDescriptor returns that same instance every
 * time, so callers share one object per type descriptor. All other members return fixed values,
 * and each token descriptor reports the same Name as its type descriptor.
 */
using System;
using System.ComponentModel;
using Zendelor.XClassify.CLIX;
using Zendelor.XClassify.CLIX.Config.XToken;


namespace Zendelor.XClassify.CLIX
{
	public class BarcodeXTokenTypeDescriptor : Zendelor.XClassify.CLIX.Config.XToken.IXTokenTypeDescriptor
	{
		/// <summary>
		/// Created once per type descriptor and never replaced, so repeated GetXTokenDescriptor
		/// calls return the same reference.
		/// </summary>
		private BarcodeXTokenDescriptor _xtDescriptor;

		public BarcodeXTokenTypeDescriptor()
		{
			_xtDescriptor = new BarcodeXTokenDescriptor();
		}

		//----------------------------------------
		//IXTokenTypeDescriptor

		public string Name
		{
			get
			{
				return "Barcode";
			}
		}

		public string DisplayName
		{
			get
			{
				return "Barcode XToken engine";
			}
		}

		public XTokenTypeInputDataTypes InputDataTypes
		{
			get
			{
				// The barcode engine takes the image itself, whereas the page geometry engine in
				// this file takes ImageAttributes.
				return XTokenTypeInputDataTypes.Image;
			}
		}

		public int Complexity
		{
			get
			{
				// A fixed value; the page geometry engine here reports 10, so this one is 20 times
				// higher.
				return 200;
			}
		}

		public XTokenTypeBehaviourOptions BehaviourOptions
		{
			get
			{
				return XTokenTypeBehaviourOptions.GeneratesXTokens;
			}
		}

		public XTokenTypeDesignOptions DesignOptions
		{
			get
			{
				return XTokenTypeDesignOptions.None;
			}
		}

		public IXTokenDescriptor GetXTokenDescriptor()
		{
			return _xtDescriptor;
		}

		public object GetConfigurationDialog()
		{
			throw new Exception("The method or operation is not implemented.");
		}
	}

	/// <summary>
	/// Stateless: every member returns a constant, so any instance behaves the same.
	/// </summary>
	public class BarcodeXTokenDescriptor : Zendelor.XClassify.CLIX.Config.XToken.IXTokenDescriptor
	{
		// constructors ..........................................
		public BarcodeXTokenDescriptor()
		{
		}

		#region IXTokenDescriptor Member

		public string Name
		{
			get
			{
				// Same string as BarcodeXTokenTypeDescriptor.Name.
				return "Barcode";
			}
		}

		public Zendelor.XClassify.CLIX.Config.XToken.XTokenDesignOptions DesignOptions
		{
			get
			{
				return XTokenDesignOptions.None;
			}
		}

		/// <summary>
		/// A barcode token may be found in several regions of the document.
		/// </summary>
		public Zendelor.XClassify.CLIX.Config.XToken.XTokenMatchOptions MatchOptions
		{
			get
			{
				return XTokenMatchOptions.MultipleRegions;
			}
		}

		#endregion
	}



	public class PageGeomXTokenTypeDescriptor : Zendelor.XClassify.CLIX.Config.XToken.IXTokenTypeDescriptor
	{
		/// <summary>
		/// Built in the constructor and returned unchanged by GetXTokenDescriptor.
		/// </summary>
		private PageGeomXTokenDescriptor _xtDescriptor;

		public PageGeomXTokenTypeDescriptor()
		{
			_xtDescriptor = new PageGeomXTokenDescriptor();
		}

		//----------------------------------------
		//IXTokenTypeDescriptor

		public string Name
		{
			get
			{
				return "PageGeometry";
			}
		}

		public string DisplayName
		{
			get
			{
				return "Page geometry XToken engine";
			}
		}

		public XTokenTypeInputDataTypes InputDataTypes
		{
			get
			{
				return XTokenTypeInputDataTypes.ImageAttributes;
			}
		}

		public int Complexity
		{
			get
			{
				// Fixed at 10, the lower of the two engines here.
				return 10;
			}
		}

		public XTokenTypeBehaviourOptions BehaviourOptions
		{
			get
			{
				return XTokenTypeBehaviourOptions.GeneratesXTokens;
			}
		}

		public XTokenTypeDesignOptions DesignOptions
		{
			get
			{
				return XTokenTypeDesignOptions.None;
			}
		}

		public IXTokenDescriptor GetXTokenDescriptor()
		{
			return _xtDescriptor;
		}

		public object GetConfigurationDialog()
		{
			throw new Exception("The method or operation is not implemented.");
		}
	}

	/// <summary>
	/// Stateless, like BarcodeXTokenDescriptor; it differs only in Name and MatchOptions.
	/// </summary>
	public class PageGeomXTokenDescriptor : Zendelor.XClassify.CLIX.Config.XToken.IXTokenDescriptor
	{
		// constructors ..........................................
		public PageGeomXTokenDescriptor()
		{
		}

		#region IXTokenDescriptor Member

		public string Name
		{
			get
			{
				// Same string as PageGeomXTokenTypeDescriptor.Name.
				return "PageGeometry";
			}
		}

		public Zendelor.XClassify.CLIX.Config.XToken.XTokenDesignOptions DesignOptions
		{
			get
			{
				return XTokenDesignOptions.None;
			}
		}

		/// <summary>
		/// One page is matched at a time, unlike the barcode descriptor.
		/// </summary>
		public Zendelor.XClassify.CLIX.Config.XToken.XTokenMatchOptions MatchOptions
		{
			get
			{
				return XTokenMatchOptions.SinglePage;
			}
		}

		#endregion
	}

}
