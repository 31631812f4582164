#region Using directives

using System.Collections.Generic;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;

#endregion

namespace BRAROZO.X4D.CAT.Extended
{
	/// <summary>
	/// 
	/// "Number" or decimal number searches pick text that looks like a decimal number
	/// from free text and return such numbers as a whole. They depict the text they found
	/// as yet another text.
	/// 
	/// The parameters defined here are particular to the "number search".
	/// </summary>

	
	public class NumberSearch
	{
	  internal bool _bDebugCfg=false;
 		internal int _iTxtBeg=0;
 		internal int _iTxtEnd=0;

	  bool	 _bUseDefaultBoundRexp=true;

	  bool	 _bAllowDecBeg=true;
	  bool	 _bAllowBadSingle1=true;
	  bool	 _bAllowLeading0=true;
	  bool	 _bSkipZeros=false;
	  bool	 _bWholeInput=false;
	  int	 _iMinDecimal=0;
	  int	 _iMaxDecimal=6;
	  int	 _iMinQuality=50;
	  int	 _iPrecision=0;
	  double _rMaxVal= 1e12;
	  double _rMinVal=-1e12;
	  int 	 _iMergeMode=0;
	  int 	 _iMaxGapSize=150;

	  Boundaries _oBounds;
	  Replacements _oRepl;

	  public string GetConfiguration()
	  	{
	  	return WriteToXML();
	  	
	  	}
	  
	  
	  public void SetConfiguration(string sXML)
	  	{
	  	LoadFromXML(sXML);
	  	}
	  
	    /// <summary>
    	/// The NumberSearch looks for numbers in what we'll call the decimal notation.
	    /// 
	    /// The number search by default uses a set of Boundaries that are also used by 
	    /// NegNumber searches and, in an altered version, Currency searches.
	    /// If UseDefaultBoundRexp is true, the default boundaries, which requires the number
	    /// either be enclosed in spaces or at the beginning/end of a line are used. If its false,
	    /// then the numbers can - in principle - be encountered everywhere in the text.
	    /// 
	    /// The default boundaries can be replaced, expanded etc at all times.
	    /// 
	    /// NOTE that the changes that in a NegNumberSearch or a CurrencySearch are applied
	    /// to "this", will NOT be applied to a NumberSearch! To change something in a NegNumberSearch,
	    /// use the NegNumberSearch.NumberSearch object and change the NumberSearch object there.
	    /// 
	    /// This seeming triviality is some overhead in programming, but it should avoid some deeper
	    /// programming traps that I did not want to go into right away.
	    /// 
	    /// See the documentation of the Boundaries class to see what the default boundaries are.
	    /// </summary>
	    
	    public bool UseDefaultBoundaries
	    	{
	    	get {return _bUseDefaultBoundRexp;}
	    	set {_bUseDefaultBoundRexp=value;}
	    	}
	    
	    /// <summary>
	    /// Defined what this object believes to be the decimal separator.
	    /// 
	    /// <remarks>This is a quick solution that replaces the logic used to find
	    /// things in Titles (killed it) which also knew which decimal separator would
	    /// make sense in location. What we need is a logic that scans the entire
	    /// document for a decimal separator.</remarks>
	    /// </summary>
	    public Char DecimalSeparator{get;set;}

	    /// <summary>
	    /// 
	    /// "Normally", i.e. in English speaking countries, decimal numbers start with 0
	    /// and are written, say, 0.1. In German, often numbers start directly with the
	    /// separator, so ,1 is also a legal number. If this is set to true,
	    /// a decimal number may start with the separator. Defaults to true
	    /// 
	    /// </summary>
	    public bool AllowLeadingDecimalPoint{
	    	get{return _bAllowDecBeg;}
	    	set{_bAllowDecBeg=value;}
	    }

	    /// <summary>
	    /// 
	    /// For example, TESTMATCH can find a sentence like "One, two, three, ..."
	    /// as the number "1,". If that was to be skipped (because it makes no sense), 
	    /// set this to true. Defaults to false
	    /// 
	    /// </summary>
	    public bool SkipBadSingleOne{
		    // The property is the inverse of the stored field. Setting SkipBadSingleOne to true
		    // stores _bAllowBadSingle1 as false.
		    get{return !_bAllowBadSingle1;}
		    set{_bAllowBadSingle1=!value;}
	    }

	    /// <summary>
	    /// Regular Expressions ignore leading zeros and consider 00000.00 the
	    /// same as 0. Usually, this check makes no sense and is skipped.
	    /// Otherwise it may be allowed by setting it to false, which means
	    /// zeros are allowed wherever the comma is.
	    /// 
	    /// </summary>
	    public bool AllowLeadingZero{
		    get{return _bAllowLeading0;}
		    set{_bAllowLeading0=value;}
	    }

	    /// <summary>
	    /// Number searches may return decimals that start with a zero
	    /// but are not the number "0". Here by default, the number 0.001
	    /// is returned as such, but if SkipZeros is set true then the zero
	    /// is removed and "0.0001" is returned as just ".0001". This is usually
	    /// not a good idea, but on the other hand sometimes desired. The option
	    /// exists because the zeros seem to affect the quality of the result
	    /// significantly, and removing for example "0.001" would
	    /// return just ".001" instead of nothing at all.
	    /// 
	    /// 
	    /// </summary>
	    public bool SkipZeros {
		    get{return _bSkipZeros;}
		    set{_bSkipZeros=value;}
	    }

	    /// <summary>
	    /// Decimal Numbers consist of 10-Digits. E.g. "1,0" is such a number, and
	    /// "1,012" is a decimal number with three decimals. The default is, that
	    /// a number needs no decimal at all. Changing this parameter allows
	    /// for example requiring that numbers have a given count of decimals.
	    /// Defaults to 0.
	    /// </summary>
	    public int MinimalDecimals{
		    get{return _iMinDecimal;}
		    set{_iMinDecimal=value;}
	    }


	    /// <summary>
	    /// The maximal count of decimals a number may have. Numbers with more
	    /// decimals are not accepted. Defaults to 6.
	    /// </summary>
	    public int MaximalDecimals{
		    get{return _iMaxDecimal;}
		    set{_iMaxDecimal=value;}
	    }

	    /// <summary>
	    /// If the TXTPAR block has a NUMIT part, it is possible to tell, and gross complexity,
	    /// a minimal regex quality. By this you can spare yourself a lot
	    /// of results that are total nonsense. Defaults to 50, which is the minimum.
	    /// </summary>
	    public int MinimalQuality{
		    get{return _iMinQuality;}
		    set{_iMinQuality=value;}
	    }

	    /// <summary>
	    /// If the decimal number is too big, it will be rejected as spurious.
	    /// 
	    /// For unknown reasons, Double.MaxValue does not work here, and the default
	    /// is again conservative to make searching fast.
	    /// Note that these are the maximum and minimum VALUES, and not the absolut values.
	    /// To achieve the latter, you need a separate <see cref="NegNumberSearch">NegNumberSearch</see>.
	    /// 
	    /// </summary>

	    public double MaximalValue {
		    get{return _rMaxVal;}
		    set{_rMaxVal=value;}
	    }

	    /// <summary>
	    /// If the decimal number is below this boundary, it will be rejected as spurious.
	    /// </summary>

	    public double MinimalValue {
		    get{return _rMinVal;}
		    set{_rMinVal=value;}
	    }

	    /// <summary>
	    /// If the result is not empty, it is returned as formatted number, rounded to
	    /// this many decimals. The default is 0, and the rounding instead adapts to
	    /// what we found, so that 10000.00 becomes 10000, and 0.0001 is shown as 0.0001.
	    /// </summary>
	    public int FormatPrecision{
		    get{return _iPrecision;}
		    set{_iPrecision=value;}
	    }

	    /// <summary>
	    /// 
	    /// By specifying WholeInput, the whole range that is determined by
	    /// the pattern matches, i.e. standards boundaries, is used. For example,
	    /// "3s" would then also be 7 characters wide. If WholeInput
	    /// is false, leading and trailing characters that are not used in
	    /// Decimal Numbers, i.e. that are for example the commas in "100.000,00",
	    /// will not be part of the depicted resulting text, which would only
	    /// be "00" in the example.
	    /// </summary>
	    public bool WholeInput{
		    get{return _bWholeInput;}
		    set{_bWholeInput=value;}
	    }

	    /// <summary>
	    /// 
	    /// The search may find adjacent numbers. These give some text like "60 59 58 57" - then if 
	    /// this is true, they will be merged and returned
	    /// as a single number. Defaults to false because it is uncertain
	    /// how useful this actually is.
	    /// 
	    /// </summary>
	    public bool MergeValues {
		    // Only modes 0 and 1 can be set through this property. Any positive mode reads back as
		    // true.
		    get{return _iMergeMode>0;}
		    set{_iMergeMode=value?1:0;}
	    }

	    /// <summary>
	    /// 
	    /// "Matches" as this search finds them are not duplicated in that a match can
	    /// only start after the last match ended. If this setting is true, and a match
	    /// is merged to form a larger match with the space between the two matches, then the later
	    /// match is skipped and the new merged match is submitted for processing itself again.
	    /// Recursion is possible here, so that the search would return just one text above
	    /// the lowest accepted gap size, MinGap permitting.
	    /// </summary>
	    public int MaxGapSize{
		    get{return _iMaxGapSize;}
		    set{_iMaxGapSize=value;}
	    }
	    
	    /// <summary>
	    /// 
	    /// The regular expression is replaceable by a completely new expression. This is
	    /// desirable in particular when the strict boundaries defined by FREETEXT.MATCHER
	    /// must not be applied. The ExpandedSearch search uses a reg exp that
	    /// completely ignores these boundaries.
	    /// </summary>
	    
	    public Replacements Replacements{
	    	get {return _oRepl;}
	    	set {_oRepl=value;}
	    	}
	    
	    /// <summary>
	    /// The region to apply for a search, which by default is the whole area defined
	    /// in the matcher, i.e. FREETEXT.MATCHER (region defaults to rectangle with zero
	    /// size if not defined there).
	    /// 
	    /// The region may be specified in Percentage of the page size, which can be important
	    /// if you have two different files, are searching in both, and want to define approximately
	    /// the same region. The "Region" class has a member "Percent", which will make it work that
	    /// way, see the "Percent" member in the Region class for info.
	    /// 
	    /// The depicted regions are not copied, meaning that despite of this property being public,
	    /// it is often a better solution to obtain a copy (for example by <see cref="Autoverwalter">Autoverwalter</see>
	    /// or <see cref="FreeText.FreeTxt">FreeTxt</see>) of the region, change it,
	    /// and assign the changed copy back. It should work immediately, but if not, the use the item above.
	    ///
	    /// <seealso cref="Autoverwalter"/>
	    /// <seealso cref="Region"/>
	    /// </summary>
	    
	    public Region Region{get;set;}
	    
	    /// <summary>
	    /// Boundaries are "other" text at the edges of the decimal number.
	    /// Only if these check out, the match resulting from a Regular Expression
	    /// search is accepted. This is necessary because the search method works differently
	    /// than what we need. More details see <see cref="Boundaries">Boundaries</see>.
	    /// </summary>

	    public Boundaries Boundaries{
	    	get
	    		{
	    		// The Boundaries object is created on first access, so this getter never returns
	    		// null. _oBounds itself can still be null, and the write methods check for that.
	    		if(_oBounds==null)
	    			_oBounds=new Boundaries();
	    		return _oBounds;
	    		}
	    	set{_oBounds=value;}
	    }

	    /// <summary>
	    /// <para>Returns a collection of found captures, or an empty set. Finds <see cref="Capture"/> objects in the text represented by the set FreeText object,
	    /// based on the search pattern depicted by this NumberSearch object.</para>
	    /// </summary>
	    /// <param name="oFreeText">A FreeText object, for example returned by <see cref="BRAROZO.X4D.CAT.All"/> and a derivation of that.</param>
	    /// <returns>A <seealso cref="CaptureCollection"/></returns>
	    public CaptureCollection Match(FreeText.FreeText oFreeText)
	    	{
	    	return Exec(oFreeText);
	    	}
	    
	    public NumberSearch()
	    	{
	    	// Standard replacements are switched on by default. This is what makes WriteData emit
	    	// ExpandStdClass unless a caller changes it.
	    	_oRepl=new Replacements();
		    _oRepl.AddStandard=true;

	    	}
	    
	    CaptureCollection Exec(FreeText.FreeText oFreeText)
	    	{
	    	List<Capture> lRes=new List<Capture>();
	    	
	    	// oData and oMatches are disposed when this block ends. Only the strings and positions
	    	// copied into each Capture remain available afterwards.
	    	using(Data oData=new Data())
	    	using(MatchInfoArr oMatches=new MatchInfoArr())
	    		{
	  		

	    		WriteData(oData);
	    		
  				// When _bDebugCfg is set, the same configuration that is passed to the search is
  				// printed, so the printout matches the data the search actually used.
  				if(_bDebugCfg)
	    			Msg.Prt(oData.ToString());

	    		
	  			// The configuration must be written into oData before this call, because the
	  			// search reads all of its parameters from oData and nothing else.
	  			string[] sRes=oFreeText._oFtxt.SearchNumbers(oData,oMatches);

	  			// Each string in sRes is paired with the match at the same position in oMatches,
	  			// and lRes.Count is that position. The loop stops at whichever of the two runs out
	  			// first, so extra strings or extra matches are dropped rather than read past the
	  			// end.
	  			for(int i=0;i<sRes.Length && lRes.Count<oMatches.Length;i++)
	  				{
	 
	  				MatchInfo oMatch=oMatches.Get(lRes.Count);
	  				string sRes2=sRes[i];
	  				Capture c=new Capture(oFreeText,oMatch.Beg,oMatch.End);
											 		 	
	  				// The probability is the match distance taken from 100. For example, a Dist of
	  				// 30 gives a _iProb of 70, and a Dist of 0 gives 100.
	  				c._iProb=100-oMatch.Dist;
	  				c._sResult=sRes2;
	  				lRes.Add(c);
	  				
	  				}
	    		}

	  		return new CaptureCollection(lRes);
    		
    		}

	  /// <summary>
	  /// 
	  /// The NegNumberSearch contains a private instance of a NumberSearch,
	  /// with Bounds changed to allow the "-" Minus to appear in front of the number.
	  /// This is so useful that this utility method has been built right in here.
	  /// 
	  /// <seealso cref="NegNumberSearch">NegNumberSearch</seealso>
	  /// </summary>
	  
	    internal NumberSearch Clone()
	    	{
		    // Region, Boundaries and Replacements are copied through their Copy methods instead of
		    // being assigned, so changes made to the clone, such as a NegNumberSearch altering its
		    // boundaries, do not reach this instance.
		    NumberSearch oSearch=new NumberSearch();
		    oSearch._bUseDefaultBoundRexp=this._bUseDefaultBoundRexp	;
		    oSearch._bAllowDecBeg=this._bAllowDecBeg				;
		    oSearch._bAllowBadSingle1=this._bAllowBadSingle1			;
		    oSearch._bAllowLeading0=this._bAllowLeading0			;
		    oSearch._bSkipZeros=this._bSkipZeros				;
		    oSearch._bWholeInput=this._bWholeInput				;
		    oSearch._iMinDecimal=this._iMinDecimal				;
		    oSearch._iMaxDecimal=this._iMaxDecimal				;
		    oSearch._iMinQuality=this._iMinQuality				;
		    oSearch._iPrecision=this._iPrecision				;
		    oSearch._iMaxGapSize=this._iMaxGapSize				;
		    oSearch._iMergeMode=this._iMergeMode				;
		    oSearch._rMaxVal=this._rMaxVal					;
		    oSearch._rMinVal=this._rMinVal					;
		    // _iTxtBeg and _iTxtEnd are copied too, because a clone has to search the same text
		    // range.
		    oSearch._iTxtBeg=this._iTxtBeg					;
		    oSearch._iTxtEnd=this._iTxtEnd					;
		    oSearch.Region=Region.Copy(this.Region)					;
		    oSearch._oBounds=Boundaries.Copy(this._oBounds)				;
		    oSearch.DecimalSeparator=this.DecimalSeparator			;
		    oSearch._oRepl=Replacements.Copy(this._oRepl)				;

		    return oSearch;
	    
	    	}
	    
	    internal void DebugCfg()
	    	{
	    	using(Data oData=new Data())
	    		{
				WriteData(oData);
				Msg.Prt("");
				Msg.Prt(oData.ToString());
	    		}
	    	}
	    
	    internal void ReadData(Data oData)
	    	{
	  	    // Every value is read with its current value as the fallback, so a missing child keeps
	  	    // what was set before. Boundaries and, when a TxtPar node is present, Replacements are
	  	    // the exceptions, because they are replaced as a whole.
	  	    this._bAllowDecBeg=oData.GetChildValBool("AllowDecBeg",_bAllowDecBeg);
		    this._bAllowBadSingle1=oData.GetChildValBool("AllowBadSingle1",_bAllowBadSingle1);
		    this._bAllowLeading0=oData.GetChildValBool("AllowLeading0",_bAllowLeading0);
		    this._bSkipZeros=oData.GetChildValBool("SkipZeros",_bSkipZeros);
		    this._bUseDefaultBoundRexp=oData.GetChildValBool("UseDefaultBoundRexp"	,_bUseDefaultBoundRexp);
		    this._bWholeInput=oData.GetChildValBool("WholeInput"		,_bWholeInput);
		    this._iMinDecimal=oData.GetChildValInt("MinDecimal"		,_iMinDecimal);
		    this._iMaxDecimal=oData.GetChildValInt("MaxDecimal"		,_iMaxDecimal);
		    this._iMinQuality=oData.GetChildValInt("MinQuality"		,_iMinQuality);
		    this._iPrecision=oData.GetChildValInt("FormatPrecision"	,_iPrecision);
		    this._rMinVal=oData.GetChildValDbl("MinVal"		,_rMinVal);
		    this._rMaxVal=oData.GetChildValDbl("MaxVal"		,_rMaxVal);
		    this._oBounds=Boundaries.Load(oData);
		    string sDecimalSep=oData.GetChildValStr("DecimalSep",null);
		    // A missing DecimalSep keeps the current separator. A character with code 0 is also
		    // ignored.
		    if(sDecimalSep!=null)
			    {
			    Char	cSep=new Char(sDecimalSep);
			    if((int)cSep!=0)
			    	this.DecimalSeparator=cSep;
			    }
		    // SetToSucc enters the TxtPar child, and SetToPred must follow so that later reads
		    // happen at the outer level again.
		    if(oData.SetToSucc("TxtPar",0))
		    	{
		    	this._oRepl=AuxFct.ReadReplacements(oData);
		    	oData.SetToPred();
		    	}
		  
	    	}
	    internal void WriteData(Data oData)
	    	{
	    	// SetToNewSucc opens a child node and each SetToPred closes one again. Every open must
	    	// have its matching SetToPred, or the settings that follow are written inside the
	    	// wrong node. TxtPar is closed before RexpItPar is opened, and RexpItPar is closed
	    	// before the flat settings are written at the outer level.
	    	oData.SetToNewSucc("TxtPar");
	    	
	    	if(_oRepl!=null)
	    		{
	    		// The constructor sets AddStandard to true, so ExpandStdClass is written unless a
	    		// caller turns it off.
	    		if(_oRepl.AddStandard)
	    			oData.CreateChildInt("ExpandStdClass",3);
	    		foreach(string sRepl in _oRepl.GetList())
		    		oData.CreateChildStr("Replacement",sRepl);
	    		}

	    	oData.CreateChildInt("ExpandSpaces",1);

	  		oData.SetToPred();

	    	oData.SetToNewSucc("RexpItPar");
	  		oData.CreateChildBool("All",true);
	  			// Merge is only written when a mode is set. A missing child stands for mode 0.
	  			if(_iMergeMode!=0)
	  				oData.CreateChildInt("Merge",_iMergeMode);
	  			oData.CreateChildBool("WithinLine",true);
	  			oData.CreateChildInt("MaxTabSkip",66);
	  			oData.CreateChildInt("MaxAbsGapSize",_iMaxGapSize);
	  			if(Region!=null)
		  			Region.DumpCfg(oData);
	    		// A TxtBeg or TxtEnd of 0 means no limit, so the child is left out.
	    		if(_iTxtBeg>0)
	    			oData.CreateChildInt("TxtBeg",_iTxtBeg);
	    		if(_iTxtEnd>0)
	    			oData.CreateChildInt("TxtEnd",_iTxtEnd);
	  			oData.SetToPred();
	  			
	  		oData.CreateChildBool("AllowDecBeg",_bAllowDecBeg);
	  		oData.CreateChildBool("AllowBadSingle1",_bAllowBadSingle1);
	  		oData.CreateChildBool("AllowLeading0",_bAllowLeading0);
	    	oData.CreateChildBool("SkipZeros",_bSkipZeros);
	    	if(_bWholeInput)
	    		oData.CreateChildBool("WholeInput",true);
	  		oData.CreateChildInt("MinDecimal",_iMinDecimal);
	  		oData.CreateChildInt("MaxDecimal",_iMaxDecimal);
	  		oData.CreateChildInt("MinQuality",_iMinQuality);
	    	// A FormatPrecision of 0 means the rounding adapts to the value found, so the child is
	    	// only written for positive precisions.
	    	if(_iPrecision>0)
	    		oData.CreateChildInt("FormatPrecision",_iPrecision);
	  		oData.CreateChildDbl("MinVal",_rMinVal);
	 		oData.CreateChildDbl("MaxVal",_rMaxVal);
	 		if(!_bUseDefaultBoundRexp)
		 		oData.CreateChildBool("UseDefaultBoundRexp",false);
	 		
	 		if(_oBounds!=null)
	 			_oBounds.Dump(oData);
	 		if(this.DecimalSeparator!=null)
	 			if((int)DecimalSeparator!=0)
		 			oData.CreateChildStr("DecimalSep",DecimalSeparator.ToString());
		
		
	  			
	 		// The Type attribute is only set when oData is positioned on a node.
	 		if(oData.IsNode())
	 			oData.SetAttVal("Type","NumberSearch");
	    	}
	    
	    	
	    /// <summary>
	    /// These XML key names differ from the ones used by ReadData and WriteData, for example
	    /// MinimalDecimals here versus MinDecimal there. The two formats cannot be read with each
	    /// other's method.
	    /// </summary>
	    internal string WriteToXML(Data oData)
	    	{
	 		// When no node is current, writing starts at the root.
	 		if(!oData.IsNode())
	 			oData.SetToRoot();
	  		
	  		// Only settings that differ from their defaults are written here. LoadFromXML falls
	  		// back to the same defaults (6 decimals, quality 50, values between -1e12 and 1e12,
	  		// gap 150), so a round trip restores every value. If a default changes, it must change
	  		// in both places and in the field initialisers.
	  		if(!_bAllowDecBeg)
	  			oData.CreateChildStr("StartWithDigit",true.ToString());

	  		if(!_bAllowBadSingle1)
	  			oData.CreateChildStr("AllowBadSingleOne",false.ToString());

	  		if(!_bAllowLeading0)
	  			oData.CreateChildStr("AllowLeadingZero",false.ToString());

	  		if(_bSkipZeros)
	  			oData.CreateChildStr("SkipZeros",true.ToString());

	  		if(_bWholeInput)
	  			oData.CreateChildStr("WholeInput",true.ToString());

	  		if(_iMinDecimal>0)
	  			oData.CreateChildStr("MinimalDecimals",_iMinDecimal.ToString());

	  		if(_iMaxDecimal!=6)
	  			oData.CreateChildStr("MaximalDecimals",_iMaxDecimal.ToString());

	  		if(_iMinQuality!=50)
	  			oData.CreateChildStr("MinimalQuality",_iMinQuality.ToString());

	  		if(_iPrecision>0)
	  			oData.CreateChildStr("FormatPrecision",_iPrecision.ToString());

	  		if(_rMinVal!=-1e12)
	  			oData.CreateChildStr("MinimalValue",Aux.ToString(_rMinVal));

	  		if(_rMaxVal!=1e12)
	  			oData.CreateChildStr("MaximalValue",Aux.ToString(_rMaxVal));

	  		if(_iMergeMode!=0)
	  			oData.CreateChildStr("MergeValues",true.ToString());

  			// A negative gap size is not written, so after loading it comes back as 150.
  			if(_iMaxGapSize != 150 && _iMaxGapSize>=0)
  				oData.CreateChildStr("MaxGapSize",_iMaxGapSize.ToString());
	  			
			if(!this._bUseDefaultBoundRexp)
	  			oData.CreateChildStr("UseDefaultBoundRexp",false.ToString());

			if(_oBounds!=null)
				_oBounds.WriteToXML(oData);

			if(this.DecimalSeparator!=null)
				if((int)DecimalSeparator!=0)
					oData.CreateChildStr("DecimalSeparator",DecimalSeparator.ToString());
			
			if(this.Region!=null)
				Region.WriteToXML(oData);
				
	  		if(_oRepl!=null)
	  			_oRepl.WriteToXML(oData);

	  		return oData.ToString();
	    	}

	    internal void LoadFromXML(Data oData)
	    	{
	    	// The XML carries no TxtBeg or TxtEnd, so both are reset here to avoid keeping limits
	    	// left over from an earlier configuration.
	    	_iTxtBeg=0;
	    	_iTxtEnd=0;
	    	
	        _bUseDefaultBoundRexp=Data.ReadChildBool(oData,"UseDefaultBoundRexp",true);	    	
	    	_bAllowDecBeg=!Data.ReadChildBool(oData,"StartWithDigit",false);
	    	_bAllowBadSingle1=Data.ReadChildBool(oData,"AllowBadSingleOne",true);
	    	_bAllowLeading0=Data.ReadChildBool(oData,"AllowLeadingZero",true);
	    	_bSkipZeros=Data.ReadChildBool(oData,"SkipZeros",false);
	    	_bWholeInput=Data.ReadChildBool(oData,"WholeInput",false);
	    	_iMinDecimal=Data.ReadChildInt(oData,"MinimalDecimals",0);
	    	_iMaxDecimal=Data.ReadChildInt(oData,"MaximalDecimals",6);
	    	_iMinQuality=Data.ReadChildInt(oData,"MinimalQuality",50);
	    	_iPrecision=Data.ReadChildInt(oData,"FormatPrecision",0);
	    	_rMinVal=Data.ReadChildDbl(oData,"MinimalValue",-1e12);
	    	_rMaxVal=Data.ReadChildDbl(oData,"MaximalValue",1e12);
	    	// This goes through the property, which turns the bool into merge mode 1 or 0.
	    	MergeValues=Data.ReadChildBool(oData,"MergeValues",false);
	    	_iMaxGapSize=Data.ReadChildInt(oData,"MaxGapSize",150);
	    	DecimalSeparator=(Char)Data.ReadChildStr(oData,"DecimalSeparator",null);
	    	_oBounds=Boundaries.LoadFromXML(oData);
	    	// A region that loads as trivial is stored as null, so WriteData and WriteToXML then
	    	// emit no region at all.
	    	Region=new Region();
	    	Region.LoadFromXML(oData);
	    	if(Region.IsTrivial())
	    		Region=null;
		
	    	// Replacements are rebuilt from the XML alone, so settings made earlier through the
	    	// Replacements property are replaced.
	    	_oRepl=new Replacements();
	    	_oRepl.LoadFromXML(oData);
	    	
	    	}
	    
	    internal string WriteToXML()
	    	{
	    	using(Data oData=new Data())
	    		return WriteToXML(oData);
	    	}
	    
	    internal void LoadFromXML(string sXML)
	    	{
	    	using(Data oData=new Data(sXML))
	    		LoadFromXML(oData);
		   	}
	    
	    /// <summary>
	    /// This fills every setting with a value that differs from its default, and adds one entry
	    /// to each boundary list, so that writing and reading the configuration can be checked
	    /// field by field.
	    /// </summary>
	    internal void MkTstCfg()
	    	{
	    	_bUseDefaultBoundRexp=false;
	  	 	_bAllowDecBeg=false;
		    _bAllowBadSingle1=false;
		    _bAllowLeading0=false;
		    _bSkipZeros=true;
		    _iMinDecimal=2;
		    _iMaxDecimal=4;
		    _iMinQuality=40;
		    _rMaxVal= 1e10;
		    _rMinVal=-1e10;
		    _oBounds=new Boundaries();
		    _oBounds._oRexpBoundsBoth.Add("X");
		    _oBounds._oRexpBoundsLeft.Add("Y");
		    _oBounds._oRexpBoundsRight.Add("Z");
		    _oBounds._oBoundsBoth.Add("x");
		    _oBounds._oBoundsLeft.Add("y");
		    _oBounds._oBoundsRight.Add("z");
		    Region=new BRAROZO.X4D.CAT.FreeText.Region();
				// With Percent set, the rectangles are given in percent of the page. This one
				// includes the top 20 percent and excludes the band from 80 to 100 percent.
				Region.Percent=true;
				Region.AddIncludingRectangle(new System.Drawing.Rectangle(0,0,100,20));
				Region.AddExcludingRectangle(new System.Drawing.Rectangle(0,80,100,20));
	    	}
	    }

}
