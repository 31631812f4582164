/*
 * Wraps the engine's context object for configuring extraction, running field searches and
 * managing field training. Settings and calls pass straight through to the held engine object.
 * Wrapper arguments are unwrapped, with null passed on as null, and engine results are rewrapped,
 * with null returned as null. Integer settings surface as enums via Enum.ToObject. Extra named
 * settings go through a string indexer that the typed decimal properties also use.
 * GetTrainingIdEvent attaches to the engine only while handlers exist, and ForVerifyOnly is a
 * lazily built, narrower view over the same engine object.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using Zendelor.AddIn.DCID;
using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCore;
using ERegionType = Zendelor.AddIn.DCID.ERegionType;
using Rect = Zendelor.AddIn.DRID.Rect;

namespace Zendelor.AddIn.DContext
{
	[ComVisible(false)]
	[CLSCompliant(true)]
	public class Context
	{
		/// <summary>
		/// Fixed prefixes that UsePredefinedClassifierPrefix stores into the engine's
		/// ClassifierPrefix.
		/// </summary>
		private const string ClassifierPrefixXClassify = "XClassify_";
		private const string ClassifierPrefixSPAP = "Context_AccPay_";
		/// <summary>
		/// Engine object every member forwards to. ForVerifyOnly and SpecialPropertyIndexer reach
		/// this same instance.
		/// </summary>
		internal DContextEngine.Context m_InternalCOMObject;
		internal SpecialPropertyIndexer m_SpecialPropertyIndexer;
		/// <summary>
		/// Set only by Connect, from the controller's role and client name.
		/// </summary>
		internal string sDebugRoleNameString;

		#region helper to access internal object
		private DContextEngine.Context getInternalContextEngine(string Access)
		{
			if (Access != "ContextMagicKeyWord0815")
				throw new System.Exception("Access is not granted");
			return this.m_InternalCOMObject;
		}
		#endregion

		[System.CLSCompliant(false)]
		public Context(DContextEngine.Context value)
		{			
			this.m_InternalCOMObject = value;
			// Set on the engine during construction, before any property, method or event bridge
			// of this wrapper can be used.
			this.m_InternalCOMObject.VSTAControlled = true;
			// One indexer per context is created here, so SpecialProperty and the decimal
			// properties never see null.
			m_SpecialPropertyIndexer = new SpecialPropertyIndexer(this);
		}

		#region automated embedded class event wrapper

		private event GetTrainingIdEventHandler m_GetTrainingIdEvent;
		public event GetTrainingIdEventHandler GetTrainingIdEvent
		{
			add
			{
				m_GetTrainingIdEvent += value;
				if (!m_GetTrainingIdEvent_Registered)
				{
					// The engine event is reached through the type, not an instance, so the
					// subscription sits on the engine class. Every wrapper that has handlers
					// attached is called on each raise.
					DContextEngine.Context.GetTrainingIdEvent += new DContextEngine.GetTrainingIdEventHandler(Context_GetTrainingIdEvent);
					m_GetTrainingIdEvent_Registered = true;
				}
			}
			remove
			{
				m_GetTrainingIdEvent -= value;
				// Drops the engine subscription once the local chain is empty. A new delegate to
				// the same method on this instance matches, so it removes the earlier one.
				if (m_GetTrainingIdEvent == null || m_GetTrainingIdEvent.GetInvocationList().Length == 0 )
				{
					DContextEngine.Context.GetTrainingIdEvent -= new DContextEngine.GetTrainingIdEventHandler(Context_GetTrainingIdEvent);
					m_GetTrainingIdEvent_Registered = false;
				}
			}
		}
		private bool m_GetTrainingIdEvent_Registered = false;
		private void Context_GetTrainingIdEvent(object sender, DContextEngine.GetTrainingIdArgs e)
		{
			GetTrainingIdArgs newargs = new GetTrainingIdArgs(e);
			OnGetTrainingIdEvent(newargs);
			// Copies the TrainingId left by the handlers onto the engine's arguments so the engine
			// receives it.
			e.TrainingId = newargs.TrainingId;
		}
		protected virtual void OnGetTrainingIdEvent(GetTrainingIdArgs e)
		{
			GetTrainingIdEventHandler handler = m_GetTrainingIdEvent;
			if (handler != null)
			{
				handler(this, e);
			}
		}
		#endregion

		#region automated embedded class properties

		public string Version
		{
			get { return m_InternalCOMObject.Version; }
		}
		
		public bool CreditorAcceptLeadingZeros
		{
			get { return m_InternalCOMObject.CreditorAcceptLeadingZeros; }
			set { m_InternalCOMObject.CreditorAcceptLeadingZeros = value; }
		}
		
		public bool UseSignsInAmounts
		{
			get { return m_InternalCOMObject.UseSignsInAmounts; }
			set { m_InternalCOMObject.UseSignsInAmounts = value; }
		}
		
		public int DebugMask
		{
			get { return m_InternalCOMObject.DebugMask; }
			set { m_InternalCOMObject.DebugMask = value; }
		}
		public enum EClassifierPrefix
		{
			XClassify,
			SPAP
		}
		/// <summary>
		/// Write-only. It picks one of the two fixed prefix strings. A value outside both members,
		/// e.g. (EClassifierPrefix)5, hits default and leaves ClassifierPrefix unchanged.
		/// </summary>
		public EClassifierPrefix UsePredefinedClassifierPrefix
		{
			set
			{
				switch (value)
				{
					case EClassifierPrefix.XClassify:
						m_InternalCOMObject.ClassifierPrefix = ClassifierPrefixXClassify;
						break;
					case EClassifierPrefix.SPAP:
						m_InternalCOMObject.ClassifierPrefix = ClassifierPrefixSPAP;
						break;
					default:
						break;
				}
			}
		}	
		/// <summary>
		/// Free-form counterpart of UsePredefinedClassifierPrefix, and the only way to read back
		/// which prefix is in force.
		/// </summary>
		public string ClassifierPrefix
		{
			get { return m_InternalCOMObject.ClassifierPrefix; }
			set { m_InternalCOMObject.ClassifierPrefix = value; }
		}
		
		public bool Initialized
		{
			get { return m_InternalCOMObject.Initialized; }
			set { m_InternalCOMObject.Initialized = value; }
		}
		
		public CFieldMapping FieldMapping
		{
			// A new wrapper is built on each read, and an engine null passes through as null.
			// There is no setter.
			get { if (m_InternalCOMObject.FieldMapping == null) return null; return new CFieldMapping( m_InternalCOMObject.FieldMapping ); }
		}
		
		public CDatabaseMapping DatabaseMapping
		{
			get { if (m_InternalCOMObject.DatabaseMapping == null) return null; return new CDatabaseMapping( m_InternalCOMObject.DatabaseMapping ); }
		}
				
		/// <summary>
		/// These numbers are what the engine stores. Deactivated sends -1 and Normal sends 0.
		/// </summary>
		public enum ECreditorSearchMode
		{
			Deactivated = -1,
			Normal = 0,
			SelectCreditorByTaxId = 1,
			CREDITORSEARCH_On = Normal, // 035's spelling
		}
		public ECreditorSearchMode CreditorSearchMode
		{
			// Enum.ToObject accepts any int, so an unlisted engine value such as 2 still comes
			// back, as (ECreditorSearchMode)2.
			get { return (ECreditorSearchMode)Enum.ToObject(typeof(ECreditorSearchMode), m_InternalCOMObject.CreditorSearchMode); }
			set { m_InternalCOMObject.CreditorSearchMode = (int)value; }
		}

		/// <summary>
		/// Used by the address, table and footer modes. Aliases share numbers, so MODE_Off equals
		/// Deactivated (-1) and compares equal to it.
		/// </summary>
		public enum EMode
		{
			Deactivated = -1,
			Normal = 0,
			MODE_Off = Deactivated, ebmModeString = Normal, // 035's spellings
		}
		public EMode AddressSearchMode
		{
			get { return (EMode)Enum.ToObject(typeof(EMode), m_InternalCOMObject.AddressSearchMode); }
			set { m_InternalCOMObject.AddressSearchMode = (int)value; }
		}

		public EMode TableSearchMode
		{
			get { return (EMode)Enum.ToObject(typeof(EMode), m_InternalCOMObject.TableSearchMode); }
			set { m_InternalCOMObject.TableSearchMode = (int)value; }
		}

		public EMode FooterSearchMode
		{
			get { return (EMode)Enum.ToObject(typeof(EMode), m_InternalCOMObject.FooterSearchMode); }
			set { m_InternalCOMObject.FooterSearchMode = (int)value; }
		}

		public enum EDocSplitMode
		{
			DocumentSplittingOff = -1,
			Pessimistic = 0,
			Optimistic = 1
		}
		public EDocSplitMode DocSplitMode
		{
			get { return (EDocSplitMode)Enum.ToObject(typeof(EDocSplitMode), m_InternalCOMObject.DocSplitMode); }
			set { m_InternalCOMObject.DocSplitMode = (int)value; }
		}

		public enum EDocSplitType
		{
			Equality = 0,
			Ascending = 1
		}


		public double ArithmeticTolerance
		{
			get { return m_InternalCOMObject.ArithmeticTolerance; }
			set { m_InternalCOMObject.ArithmeticTolerance = value; }
		}		

		public string DefaultCountryCode
		{
			get { return m_InternalCOMObject.DefaultCountryCode; }
			set { m_InternalCOMObject.DefaultCountryCode = value; }
		}
		

		public string DefaultCurrency
		{
			get { return m_InternalCOMObject.DefaultCurrency; }
			set { m_InternalCOMObject.DefaultCurrency = value; }
		}
		
		public enum EPosPriceOutputMode
		{
			 Raw = 0,
			 RoundToTwoDigits = 1,
			 AdjustPricingUnit = 2,
			 /// <summary>
			 /// POSPRICE_OutputSinglePrices stores 2, like AdjustPricingUnit.
			 /// POSPRICE_OutputBothPrices stores 0, like Raw.
			 /// </summary>
			 POSPRICE_OutputSinglePrices = AdjustPricingUnit, POSPRICE_OutputBothPrices = Raw, // 035's spellings
		}
		public EPosPriceOutputMode PosPriceOutputMode
		{
			get { return (EPosPriceOutputMode)Enum.ToObject(typeof(EPosPriceOutputMode), m_InternalCOMObject.PosPriceOutputMode); }
			set { m_InternalCOMObject.PosPriceOutputMode = (int)value; }
		}

		
		public string UserPropScanDate
		{
			get { return m_InternalCOMObject.UserPropScanDate; }
			set { m_InternalCOMObject.UserPropScanDate = value; }
		}
		

		public bool CreditorVariableBankAccountLength
		{
			get { return m_InternalCOMObject.CreditorVariableBankAccountLength; }
			set { m_InternalCOMObject.CreditorVariableBankAccountLength = value; }
		}
		

		public bool EnablePUTen
		{
			get { return m_InternalCOMObject.EnablePUTen; }
			set { m_InternalCOMObject.EnablePUTen = value; }
		}

		public enum EFingerprintTrainingMode
		{
			Default = 0,
			SharpFingerprintMatchingForTraining = 1,
			SharpFingerprintMatchingForTrainingAndSearching = 2
		}
		
		public EFingerprintTrainingMode FingerprintTrainingMode
		{
			get { return (EFingerprintTrainingMode)Enum.ToObject(typeof(EFingerprintTrainingMode), m_InternalCOMObject.FingerprintTrainingMode); }
			set { m_InternalCOMObject.FingerprintTrainingMode = (int)value; }
		}

		/// <summary>
		/// Returns the indexer made in the constructor, so every read gives the same instance.
		/// </summary>
		public SpecialPropertyIndexer SpecialProperty
		{
			get { return m_SpecialPropertyIndexer; }
		}			
		#endregion

		

		#region new added propeties

			/// <summary>
			/// Kept as text under a special property of the same name. The getter parses it back
			/// into an int.
			/// </summary>
			public int AmountsMinimalDecimal
			{
				get{
					string sValue = SpecialProperty["AmountsMinimalDecimal"];
					int iValue = 0;
					// TryParse fails on null or non-numeric text such as "x2", and then the else
					// branch runs.
					if ( Int32.TryParse(sValue, out iValue) )
						return iValue;
					else{
						// Writes "0" back through the setter, so a missing or unreadable setting
						// is stored as the default. Later reads then parse it directly, which
						// means this getter can change engine state.
						AmountsMinimalDecimal = 0;	//default value = 0;
						return 0;
					}
				}
				set{
					string sValue = value.ToString();
					SpecialProperty["AmountsMinimalDecimal"] = sValue;	
				}
			}

			/// <summary>
			/// Same scheme as AmountsMinimalDecimal, but the fallback is 6.
			/// </summary>
			public int AmountsMaximalDecimal
			{
				get{
					string sValue = SpecialProperty["AmountsMaximalDecimal"];
					int iValue = 0;
					if ( Int32.TryParse(sValue, out iValue) )
						return iValue;
					else{
						// For example, a stored "abc" fails to parse, so "6" is written back and 6
						// is returned.
						AmountsMaximalDecimal = 6;	//default value = 6;
						return 6;
					}
				}
				set{
					string sValue = value.ToString();
					SpecialProperty["AmountsMaximalDecimal"] = sValue;	
				}
			}			
			
		#endregion

        /// <summary>
        /// Cache for ForVerifyOnly. It stays null until the first read.
        /// </summary>
        private VerifyOnlyContext _ForVerifyOnly;
        public VerifyOnlyContext ForVerifyOnly
        {
            get
            {
                // Built on first access and reused after that. It wraps this context's own engine
                // object, so verify-only calls act on the same engine state.
                if (_ForVerifyOnly == null)
                {
                    _ForVerifyOnly = new VerifyOnlyContext(m_InternalCOMObject);
                }
                return _ForVerifyOnly;
            }
        }
        
        #region automated embedded class method wrapper

        public void AddSearchField(CSearchField sf)
		{
			// The engine receives sf's underlying object, or null when sf is null.
			// AddTableSearchField follows the same pattern.
			this.m_InternalCOMObject.AddSearchField( sf==null ? null : sf.m_InternalCOMObject );
		}

		public enum ETextEnhanceMode
		{
			UnchangedText = 0,
			SegmentedText = 1,
			EnhanceText = 2,
			eTextEnhanceModeOff = UnchangedText, // 035's spelling
		}
		/// <summary>
		/// eTextEnhanceModeOff has the same value as UnchangedText, so either name sends 0 to the
		/// engine.
		/// </summary>
		public ETextEnhanceMode TextEnhanceMode
		{
			get { return (ETextEnhanceMode)Enum.ToObject(typeof(ETextEnhanceMode), m_InternalCOMObject.TextEnhanceMode); }
			set { m_InternalCOMObject.TextEnhanceMode = (int)value; }
		}

		public void AddTableSearchField(CSearchField sf)
		{
			this.m_InternalCOMObject.AddTableSearchField( sf==null ? null : sf.m_InternalCOMObject );
		}
		public CAddressMatching CreateAddressMatching()
		{
			DContextEngine.CAddressMatching am = this.m_InternalCOMObject.CreateAddressMatching();
			if (am == null) return null;
			// A null from the engine yields null instead of a wrapper around nothing.
			// CreateDocSplitField and CreateSearchField do the same.
			return new CAddressMatching(am);
		}

		public void AddAddressMatching(CAddressMatching am)
		{
			this.m_InternalCOMObject.AddAddressMatching( am==null ? null : am.m_InternalCOMObject );
		}

		public CDocSplitField CreateDocSplitField()
		{
			DContextEngine.CDocSplitField sf = this.m_InternalCOMObject.CreateDocSplitField();
			if (sf == null) return null;
			return new CDocSplitField(sf);
		}

		public void AddDocSplitField(CDocSplitField sf)
		{
			this.m_InternalCOMObject.AddDocSplitField( sf==null ? null : sf.m_InternalCOMObject );
		}

		public void ResetDocSplitFields()
		{
			this.m_InternalCOMObject.ResetDocSplitFields();
		}		
		
		public string ReloadTrainedFieldsExt(SuperDoc SuperDoc , RID result , ETrainingReloadMode ReloadMode )
		{
			// ReloadMode is cast by number to the engine's enum, so Today and TrainingMode_Today
			// both send 1. RID arguments are unwrapped through m_InternalDerivedCOMObject rather
			// than m_InternalCOMObject.
			return this.m_InternalCOMObject.ReloadTrainedFieldsExt( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , result==null ? null : result.m_InternalDerivedCOMObject , (DContextEngine.Context.ETrainingReloadMode)ReloadMode );
		}
		
		public bool ReloadTrainedFields(SuperDoc SuperDoc , RID result , ETrainingReloadMode ReloadMode )
		{
			return this.m_InternalCOMObject.ReloadTrainedFields( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , result==null ? null : result.m_InternalDerivedCOMObject , (DContextEngine.Context.ETrainingReloadMode)ReloadMode );
		}
		
		public string CheckIfReloadFieldsAvailableExt(SuperDoc SuperDoc , RID result , ETrainingReloadMode ReloadMode )
		{
			return this.m_InternalCOMObject.CheckIfReloadFieldsAvailableExt( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , result==null ? null : result.m_InternalDerivedCOMObject , (DContextEngine.Context.ETrainingReloadMode)ReloadMode );
		}
		
		public bool CheckIfReloadFieldsAvailable(SuperDoc SuperDoc , RID result , ETrainingReloadMode ReloadMode )
		{
			return this.m_InternalCOMObject.CheckIfReloadFieldsAvailable( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , result==null ? null : result.m_InternalDerivedCOMObject , (DContextEngine.Context.ETrainingReloadMode)ReloadMode );
		}
		
		public bool CompletePageResult(SuperDoc superdoc, RID PageResult)
		{
			return this.m_InternalCOMObject.CompletePageResult( superdoc==null ? null : superdoc.m_InternalCOMObject , PageResult==null ? null : PageResult.m_InternalDerivedCOMObject );
		}

		public bool CompleteDocResult(SuperDoc superdoc, RID Result)
		{
			return this.m_InternalCOMObject.CompleteDocResult( superdoc==null ? null : superdoc.m_InternalCOMObject , Result==null ? null : Result.m_InternalDerivedCOMObject );
		}
		
		/// <summary>
		/// FieldType is cast by number to the interop region type, so both enums must keep the same
		/// values for each member.
		/// </summary>
		public Field PeekField(SuperDoc SuperDoc , int SheetIndex , int x , int y , ERegionType FieldType)
		{
			if (this.m_InternalCOMObject.PeekField( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , SheetIndex , x , y , (Zendelor.DCID.Interop.ERegionType)FieldType ) == null) return null;
			return new Field(this.m_InternalCOMObject.PeekField( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , SheetIndex , x , y , (Zendelor.DCID.Interop.ERegionType)FieldType ) );
		}

		[System.Obsolete("This method is deprecated. Please use the equivalent method in the Verify-specific scope using the Context.ForVerifyOnly property.")]
		public IRecoItem PeekFieldText(string ClassifierPrefix , int x , int y)
		{
			DContextEngine.Finders.IRecoItem item = this.m_InternalCOMObject.PeekFieldText( ClassifierPrefix , x , y );
			if (item == null) return null;
			return new RecoItem(item);
		}

		[System.Obsolete("This method is deprecated. Please use the equivalent method in the Verify-specific scope using the Context.ForVerifyOnly property.")]
		public IRecoItem PeekFieldText(int x , int y )
		{
			DContextEngine.Finders.IRecoItem item = this.m_InternalCOMObject.PeekFieldText( x , y );
			if (item == null) return null;
			return new RecoItem(item);
		}

		/// <summary>
		/// Precision is 2 when the caller omits it. rect is unwrapped like the other arguments, and
		/// a null rect stays null.
		/// </summary>
		public Field PeekArea(SuperDoc SuperDoc , int SheetIndex , Rect rect , double coverage , ERegionType FieldType, int Precision = 2)
		{
			if (this.m_InternalCOMObject.PeekArea( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , SheetIndex , rect==null ? null : rect.m_InternalCOMObject , coverage , (Zendelor.DCID.Interop.ERegionType)FieldType , Precision ) == null) return null;
			return new Field(this.m_InternalCOMObject.PeekArea( SuperDoc==null ? null : SuperDoc.m_InternalCOMObject , SheetIndex , rect==null ? null : rect.m_InternalCOMObject , coverage , (Zendelor.DCID.Interop.ERegionType)FieldType , Precision ) );
		}

		public bool ExtractSearchFieldFromFreetext(Zendelor.DRecoResult.Interop.IPages RecoResult , string FreetextID , string Classifier , bool OptimzeReco , RID Result , CSearchField sf)
		{
			// RecoResult is already an interop pages object and goes to the engine as is. Only
			// Result and sf are unwrapped.
			return this.m_InternalCOMObject.ExtractSearchFieldFromFreetext( RecoResult , FreetextID , Classifier , OptimzeReco , Result==null ? null : Result.m_InternalDerivedCOMObject , sf==null ? null : sf.m_InternalCOMObject );
		}

		public bool ExtractSearchField(SuperDoc superdoc, RID Result, CSearchField sf)
		{
			return this.m_InternalCOMObject.ExtractSearchField( superdoc==null ? null : superdoc.m_InternalCOMObject , Result==null ? null : Result.m_InternalDerivedCOMObject , sf==null ? null : sf.m_InternalCOMObject );
		}

		public bool ExtractCreditor(SuperDoc superdoc, RID Result)
		{
			return this.m_InternalCOMObject.ExtractCreditor( superdoc==null ? null : superdoc.m_InternalCOMObject , Result==null ? null : Result.m_InternalDerivedCOMObject );
		}

		public void AddCreditorFilterColumn(string ColumnName , string FieldName)
		{
			this.m_InternalCOMObject.AddCreditorFilterColumn( ColumnName , FieldName );
		}

		public Field ExtractDateFields(SuperDoc superdoc, RID Result, ref int SheetIndex)
		{
			// This calls ExtractDateFields once, so SheetIndex holds the value set by that
			// engine call.
			var dateField = this.m_InternalCOMObject.ExtractDateFields( superdoc==null ? null : superdoc.m_InternalCOMObject , Result==null ? null : Result.m_InternalDerivedCOMObject , ref SheetIndex );
			// A null engine field yields null rather than an empty Field wrapper.
			if (dateField == null) return null;
			return new Field( dateField );
		}

		public bool ExtractAddress(SuperDoc superdoc, RID Result)
		{
			return this.m_InternalCOMObject.ExtractAddress( superdoc==null ? null : superdoc.m_InternalCOMObject , Result==null ? null : Result.m_InternalDerivedCOMObject );
		}

		/// <summary>
		/// The parameter is marked [Optional] without a default, so a C# caller that omits
		/// SheetSuperDoc passes null, and the engine receives null.
		/// </summary>
		public string TrainField(Field field, bool bregexp, string RelativeField, [Optional]SuperDoc SheetSuperDoc)
		{
			return this.m_InternalCOMObject.TrainField( field==null ? null : field.m_InternalDerivedCOMObject , bregexp , RelativeField , SheetSuperDoc==null ? null : SheetSuperDoc.m_InternalCOMObject );
		}

		public string GetTrainingID(SuperDoc superdoc, RID result)
		{
			return this.m_InternalCOMObject.GetTrainingID( superdoc==null ? null : superdoc.m_InternalCOMObject , result==null ? null : result.m_InternalDerivedCOMObject );
		}

		public void DeleteFieldTraining(Field field, [Optional]SuperDoc SheetSuperDoc)
		{
			this.m_InternalCOMObject.DeleteFieldTraining( field==null ? null : field.m_InternalDerivedCOMObject , SheetSuperDoc==null ? null : SheetSuperDoc.m_InternalCOMObject );
		}
		public void DeleteFieldTrainings(Field field)
		{
			this.m_InternalCOMObject.DeleteFieldTrainings( field==null ? null : field.m_InternalDerivedCOMObject );
		}

		/// <summary>
		/// When omitted, strict is false and SheetSuperDoc is null, the defaults C# uses for
		/// [Optional] parameters.
		/// </summary>
		public string IsFieldTrained(Field field, [Optional]bool strict , [Optional]SuperDoc SheetSuperDoc)
		{
			return this.m_InternalCOMObject.IsFieldTrained( field==null ? null : field.m_InternalDerivedCOMObject , strict , SheetSuperDoc==null ? null : SheetSuperDoc.m_InternalCOMObject );
		}
	
		public bool ExistsFieldTrainingForCreditor(string fieldName, string CreditorId, [Optional]bool strict)
		{
			return this.m_InternalCOMObject.ExistsFieldTrainingForCreditor( fieldName , CreditorId , strict );
		}

		/// <summary>
		/// Internal. It hands the engine the controller's underlying object, then keeps the role
		/// and client name as a label in sDebugRoleNameString.
		/// </summary>
		internal void Connect(Controller AppObject)
		{
			this.m_InternalCOMObject.Connect( (AppObject==null?null: (object)AppObject.m_InternalCOMObject) );
			this.sDebugRoleNameString = AppObject.ComponentRole + " " + AppObject.Config.ClientName;
		}
		
		public void Reset()
		{
			this.m_InternalCOMObject.Reset();
		}
		
		public CSearchField CreateSearchField()
		{
			DContextEngine.CSearchField sf = this.m_InternalCOMObject.CreateSearchField();
			if (sf == null) return null;
			return new CSearchField(sf);
		}
		
		#endregion

		/// <summary>
		/// Maps string keys onto the engine's own indexer and holds no values itself. A name
		/// written here is read back by the same name.
		/// </summary>
		public class SpecialPropertyIndexer
		{
			private Context m_Owner;
			public SpecialPropertyIndexer(Context Owner)
			{
				m_Owner = Owner;
			}

			public string this[string Name]
			{
				// Whatever the engine returns for a name, including null, reaches the caller
				// unchanged. The decimal properties above parse that text.
				get { return m_Owner.m_InternalCOMObject[Name]; }
				set { m_Owner.m_InternalCOMObject[Name] = value; }
			}
		}

		/// <summary>
		/// Hidden from IntelliSense. Its constructor is internal, so code outside this assembly can
		/// reach it only through Context.ForVerifyOnly.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public class VerifyOnlyContext
		{
			/// <summary>
			/// The same engine object the owning Context holds, so both see one state.
			/// </summary>
			DContextEngine.Context m_ContextVerifyOnlyScope;
			internal VerifyOnlyContext(DContextEngine.Context context)
			{
				m_ContextVerifyOnlyScope = context;
			}

			/// <summary>
			/// Every overload here forwards to the engine and wraps a non-null item in RecoItem. A
			/// null item is returned as null.
			/// </summary>
			public IRecoItem PeekField(int x , int y)
			{
				DContextEngine.Finders.IRecoItem item = m_ContextVerifyOnlyScope.PeekField(x, y);
				if (item == null) return null;
				return new RecoItem(item);
			}

			public IRecoItem PeekField(int x , int y , bool WriteResult)
			{
				DContextEngine.Finders.IRecoItem item = m_ContextVerifyOnlyScope.PeekField(x, y, WriteResult);
				if (item == null) return null;
				return new RecoItem(item);
			}

			public IRecoItem PeekFieldText(string ClassifierPrefix , int x , int y, bool WriteResult)
			{
				DContextEngine.Finders.IRecoItem item = m_ContextVerifyOnlyScope.PeekFieldText(ClassifierPrefix, x, y, WriteResult);
				if (item == null) return null;
				return new RecoItem(item);
			}

			public IRecoItem PeekFieldText(string ClassifierPrefix , int x , int y)
			{
				DContextEngine.Finders.IRecoItem item = m_ContextVerifyOnlyScope.PeekFieldText(ClassifierPrefix, x, y);
				if (item == null) return null;
				return new RecoItem(item);
			}

			public IRecoItem PeekFieldText(int x , int y, bool WriteResult)
			{
				DContextEngine.Finders.IRecoItem item = m_ContextVerifyOnlyScope.PeekFieldText(x, y, WriteResult);
				if (item == null) return null;
				return new RecoItem(item);
			}

			public IRecoItem PeekFieldText(int x , int y)
			{
				DContextEngine.Finders.IRecoItem item = m_ContextVerifyOnlyScope.PeekFieldText(x, y);
				if (item == null) return null;
				return new RecoItem(item);
			}
		}

		[ComVisible(false)]
		public enum Alignments
		{
			Undefined = 0,
			Left = 1,
			Centered = 2,
			Right = 3
		}
		
		/// <summary>
		/// Numbering starts at 1, so 0 has no named member here.
		/// </summary>
		public enum EAddressMatchMode
		{
			AddressToID = 1,
			IdToAddress = 2
		}
		

		public enum EPositionSearchMode
		{
			Normal = 0,
			CarryFoundValuesOverIntoEmptyLines = 1,
			SearchOnlyInLineItself = 2
		}
		
		/// <summary>
		/// Only 1 and 5 have names, and other numbers have no member.
		/// </summary>
		public enum EAddressMatchSearchMode
		{
			Best = 1,
			ALL = 5
		}
		

		[ComVisible(false)]
		public enum EMatchMode
		{
			Fuzzy = 0,
			Exact = 1,
			FuzzyNoCase = 2,
			ExactNoCase = 3
		}
		
		[ComVisible(false)]
		public enum ETrainingReloadMode
		{
		    All = 0,
		    Today = 1,
		    SinceBatchCreation = 2,
		    SinceLastVerify = 3,
		    // 035's spellings
		    TrainingMode_All = All, TrainingMode_Today = Today, TrainingMode_SinceBatch = SinceBatchCreation, TrainingMode_LastVerifyRun = SinceLastVerify,
		    /// <summary>
		    /// e_trm_RespectRecogAreas is 0, the same as All.
		    /// </summary>
		    TrainingReloadMode_CompleteDay = Today, TrainingReloadMode_SinceLastStatistic = SinceBatchCreation, TrainingReloadMode_SinceLastVerify = SinceLastVerify, e_trm_RespectRecogAreas = All,
		}	
		
		
	}
}
