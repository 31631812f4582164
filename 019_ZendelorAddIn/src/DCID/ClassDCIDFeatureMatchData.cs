using System;
using Zendelor.DCID.Interop;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
    /// <summary>Wrapper class of the Zendelor.DCID.Interop.IDTFeatureMatchData COM interface.</summary>
    /// <remarks>This class provides an layer on top of Zendelor.DCID.Interop.IDTFeatureMatchData COM-interface for being used by a .NET - application.
    /// FeatureMatchData objects are managed primarily by retrieving them from the featurematches of a Matching DecisionItem object.
    /// </remarks>
    [ComVisible(false)]
    public class FeatureMatchData
    {
        /// <summary>
        /// This holds the COM object as delivered, and each To… method casts it on demand. The cast
        /// runs a QueryInterface for the target interface, so one FeatureMatchData can be viewed as
        /// several kinds only if the COM object implements all of them.
        /// </summary>
        internal object m_InternalBaseCOMObject;

        ///<summary>
        ///Constructor of the wrapper class that takes a internal base object as an initialiser.
        ///</summary>
        public FeatureMatchData(object value)
        {
            // The value is stored without a check. A null value passes every cast below, so the
            // typed wrappers then receive null instead of an exception being thrown here.
            m_InternalBaseCOMObject = value;
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DTFeatureMatchGreyTone"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchGreyTone ToDTFeatureMatchGreyTone()
        {
            // Only InvalidCastException is translated. COM errors from the QueryInterface or
            // exceptions from the wrapper constructor pass through unchanged.
            try
            {
                return new DTFeatureMatchGreyTone((IDTFeatureMatchGreyTone)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                // The original InvalidCastException is not attached as an inner exception. The
                // message text is all the caller gets.
                throw new Exception("Can't cast FeatureMatchData to DTFeatureMatchGreyTone");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DTFeatureMatchImageSize"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchImageSize ToDTFeatureMatchImageSize()
        {
            try
            {
                // This uses the same pattern as ToDTFeatureMatchGreyTone: QueryInterface for
                // IDTFeatureMatchImageSize, and a wrapper built only when it succeeds.
                return new DTFeatureMatchImageSize((IDTFeatureMatchImageSize)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast FeatureMatchData to DTFeatureMatchImageSize");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref ="Zendelor.AddIn.DCID.DTFeatureMatchObjectShape"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchObjectShape ToDTFeatureMatchObjectShape()
        {
            try
            {
                // An object that does not implement IDTFeatureMatchObjectShape ends in the generic
                // Exception below.
                return new DTFeatureMatchObjectShape((IDTFeatureMatchObjectShape)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast FeatureMatchData to DTFeatureMatchObjectShape");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DTFeatureMatchTextKey"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchTextKey ToDTFeatureMatchTextKey()
        {
            try
            {
                // Each call builds a new DTFeatureMatchTextKey wrapper around the same COM object;
                // nothing is cached.
                return new DTFeatureMatchTextKey((IDTFeatureMatchTextKey)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast FeatureMatchData to DTFeatureMatchTextKey");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref="Zendelor.AddIn.DCID.DTFeatureMatchTextLine"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchTextLine ToDTFeatureMatchTextLine()
        {
            try
            {
                // A new wrapper is created on every call, so two calls return distinct .NET
                // objects over one COM object.
                return new DTFeatureMatchTextLine((IDTFeatureMatchTextLine)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast FeatureMatchData to DTFeatureMatchTextLine");
            }
        }
    }

    /// <summary>Wrapper class of the Zendelor.DCID.Interop.IDTFeature COM interface.</summary>
    /// <remarks>This class provides an layer on top of Zendelor.DCID.Interop.IDTFeature COM-interface for being used by a .NET - application.
    /// Feature objects are managed primarily by retrieving them from the features of the FeaturesArray object.
    /// </remarks>
    [ComVisible(false)]
    public class Feature
    {
        /// <summary>
        /// This is the underlying COM object of a feature. The To… methods below each try one
        /// interface on it.
        /// </summary>
        internal object m_InternalBaseCOMObject;

        ///<summary>
        ///Constructor of the wrapper class that takes a internal base object as an initialiser.
        ///</summary>
        public Feature(object value)
        {
            // A null value is accepted here and only shows up later as a wrapper around null.
            m_InternalBaseCOMObject = value;
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DTFeaturesAnchorPoints"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeaturesAnchorPoints ToDTFeaturesAnchorPoints()
        {
            try
            {
                // Only InvalidCastException becomes the message below. Other failures propagate as
                // thrown.
                return new DTFeaturesAnchorPoints((IDTFeaturesAnchorPoints)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Feature to DTFeaturesAnchorPoints");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DTFeatureMatchImageSize"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchImageSize ToDTFeatureMatchImageSize()
        {
            try
            {
                // The feature is cast to the match-data interface IDTFeatureMatchImageSize. This
                // succeeds only when the COM object implements that interface as well.
                return new DTFeatureMatchImageSize((IDTFeatureMatchImageSize)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Feature to DTFeatureMatchImageSize");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref ="Zendelor.AddIn.DCID.DTFeatureMatchObjectShape"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchObjectShape ToDTFeatureMatchObjectShape()
        {
            try
            {
                // The object-shape view uses the same match-data interface as
                // FeatureMatchData.ToDTFeatureMatchObjectShape.
                return new DTFeatureMatchObjectShape((IDTFeatureMatchObjectShape)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Feature to DTFeatureMatchObjectShape");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DTFeatureMatchTextKey"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchTextKey ToDTFeatureMatchTextKey()
        {
            try
            {
                // The text-key view likewise uses the match-data interface IDTFeatureMatchTextKey.
                return new DTFeatureMatchTextKey((IDTFeatureMatchTextKey)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Feature to DTFeatureMatchTextKey");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref="Zendelor.AddIn.DCID.DTFeatureMatchTextLine"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTFeatureMatchTextLine ToDTFeatureMatchTextLine()
        {
            try
            {
                // The text-line view casts to IDTFeatureMatchTextLine, the same as the
                // FeatureMatchData variant.
                return new DTFeatureMatchTextLine((IDTFeatureMatchTextLine)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                // The message names Feature, so a failure can be told apart from the
                // FeatureMatchData cast with the same target.
                throw new Exception("Can't cast Feature to DTFeatureMatchTextLine");
            }
        }
    }

    /// <summary>Wrapper class of the Zendelor.DCID.Interop.IDTDecision COM-interface.</summary>
    /// <remarks>This class provides an layer on top of Zendelor.DCID.Interop.IDTDecision COM-interface for being used by a .NET - application.
    /// Decision objects are managed primarily by retrieving them from the DCIDDescription object with the help of the SortingOrder helper object.
    /// This can be realised with help of the GetDecision method.
    /// </remarks>
    [ComVisible(false)]
    public class Decision
    {
        /// <summary>
        /// This is the underlying COM object of a decision. Which To… method succeeds depends on
        /// which IDTDecision… interface the object implements.
        /// </summary>
        internal object m_InternalBaseCOMObject;

        ///<summary>
        ///Constructor of the wrapper class that takes a internal base object as an initialiser.
        ///</summary>
        public Decision(object value)
        {
            m_InternalBaseCOMObject = value;
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DTDecisionAnchorPoints"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTDecisionAnchorPoints ToDTDecisionAnchorPoints()
        {
            try
            {
                // This performs a QueryInterface for IDTDecisionAnchorPoints. Failure is reported
                // through the generic Exception below.
                return new DTDecisionAnchorPoints((IDTDecisionAnchorPoints)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Decision to DTDecisionAnchorPoints");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref ="Zendelor.AddIn.DCID.DTDecisionCombination"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTDecisionCombination ToDTDecisionCombination()
        {
            try
            {
                // A decision can pass more than one of these casts if its COM object implements
                // several interfaces.
                return new DTDecisionCombination((IDTDecisionCombination)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Decision to DTDecisionCombination");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for to the <see cref = "Zendelor.AddIn.DCID.DTDecisionCommonKey"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTDecisionCommonKey ToDTDecisionCommonKey()
        {
            try
            {
                // The exception below carries no inner exception, so the HRESULT of the failed
                // cast is not available to the caller.
                return new DTDecisionCommonKey((IDTDecisionCommonKey)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Decision to DTDecisionCommonKey");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for to <see cref = "Zendelor.AddIn.DCID.DTDecisionCustom"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTDecisionCustom ToDTDecisionCustom()
        {
            try
            {
                // The cast succeeds only for objects implementing IDTDecisionCustom.
                return new DTDecisionCustom((IDTDecisionCustom)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Decision to DTDecisionCustom");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for to <see cref = "Zendelor.AddIn.DCID.DTDecisionLayout"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DTDecisionLayout ToDTDecisionLayout()
        {
            try
            {
                // A fresh DTDecisionLayout wrapper is created on each call.
                return new DTDecisionLayout((IDTDecisionLayout)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast Decision to DTDecisionLayout");
            }
        }
    }

    /// <summary>
    /// Wrapper class of the Zendelor.DCID.Interop.IDTRegionParameter COM-interface.
    /// </summary>
    /// <remarks>This class provides an layer on top of Zendelor.DCID.Interop.IDTRegionParameter COM-interface for being used by a .NET - application.
    /// RegionParameter objects are managed primarily by retrieving them from the TabPage objects. They can be retrieved with the help of the TabPage GetRegionParameter method.
    /// </remarks>
    [ComVisible(false)]
    public class RegionParameter
    {
        /// <summary>
        /// This is the COM region parameter. Each To… method below views it as one concrete region
        /// kind.
        /// </summary>
        internal object m_InternalBaseCOMObject;

        ///<summary>
        ///Constructor of the wrapper class that takes a internal base object as an initialiser.
        ///</summary>
        public RegionParameter(object value)
        {
            // A null value is stored as given, and every later cast of null succeeds.
            m_InternalBaseCOMObject = value;
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.Word"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Word ToWord()
        {
            try
            {
                // This performs a QueryInterface for IWord. Only InvalidCastException is turned
                // into the message below.
                return new Word((IWord)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Word");
            }

        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.Line"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Line ToLine()
        {
            try
            {
                // Objects not implementing ILine end in the generic Exception below.
                return new Line((ILine)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Line");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for to <see cref="Zendelor.AddIn.DCID.Block"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Block ToBlock()
        {
            try
            {
                // A new Block wrapper is created per call over the same COM object.
                return new Block((IBlock)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Block");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.TableRow"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public TableRow ToTableRow()
        {
            try
            {
                // Only InvalidCastException is caught, so COM failures surface unchanged.
                return new TableRow((ITableRow)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to TableRow");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.Table"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Table ToTable()
        {
            try
            {
                // The cast is to ITable. A table-row object passes only if it implements ITable
                // too.
                return new Table((ITable)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Table");
            }

        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref="Zendelor.AddIn.DCID.SuperTable"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public SuperTable ToSuperTable()
        {
            try
            {
                // Only InvalidCastException is rewrapped; other exceptions propagate.
                return new SuperTable((ISuperTable)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to SuperTable");
            }

        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.Amount"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Amount ToAmount()
        {
            try
            {
                // Each call returns a new Amount wrapper around the same COM object.
                return new Amount((IAmount)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Amount");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.Date"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Date ToDate()
        {
            try
            {
                // Date here is the DCID wrapper type, not System.DateTime.
                return new Date((IDate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Date");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.Mark"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Mark ToMark()
        {
            try
            {
                // The cast targets IMark, with the same error translation as the other methods.
                return new Mark((IMark)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Mark");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.CustomRegion"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public CustomRegion ToCustomRegion()
        {
            try
            {
                // Objects not implementing ICustomRegion end in the generic Exception below.
                return new CustomRegion((ICustomRegion)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to CustomRegion");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.Decimal"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public Decimal ToDecimal()
        {
            // Inside this namespace, Decimal resolves to Zendelor.AddIn.DCID.Decimal, because a
            // type in the enclosing namespace takes precedence over System.Decimal brought in by
            // the using directive.
            try
            {
                // The cast is to IDecimal; only InvalidCastException becomes the message below.
                return new Decimal((IDecimal)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameter to Decimal");
            }
        }
    }


    /// <summary>
    /// Wrapper class of the Zendelor.DCID.Interop.IDTRegionParameterTemplate COM-interface.
    /// </summary>
    /// <remarks>
    /// This class provides an layer on top of Zendelor.DCID.Interop.IDTRegionParameterTemplate COM-interface for being used by a .NET - application.
    /// RegionParameterTemplate objects are managed primarily by retrieving them from the SheetClassTemplate object. They can be retrieved with the help of the 
    /// SheetClassTemplate GetRegionParameterTemplate method.
    /// </remarks>
    [ComVisible(false)]
    public class RegionParameterTemplate
    {
        /// <summary>
        /// This is the COM region parameter template, viewed through the typed To…Template methods.
        /// </summary>
        internal object m_InternalBaseCOMObject;

        ///<summary>
        ///Constructor of the wrapper class that takes a internal base object as an initialiser.
        ///</summary>
        public RegionParameterTemplate(object value)
        {
            // The value is not checked. A null value yields wrappers around null instead of an
            // exception.
            m_InternalBaseCOMObject = value;
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.WordTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public WordTemplate ToWordTemplate()
        {
            try
            {
                // This performs a QueryInterface for IWordTemplate. Other failures are not caught.
                return new WordTemplate((IWordTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to WordTemplate");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.LineTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public LineTemplate ToLineTemplate()
        {
            try
            {
                // A new LineTemplate wrapper is created per call.
                return new LineTemplate((ILineTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to LineTemplate");
            }

        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref="Zendelor.AddIn.DCID.BlockTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public BlockTemplate ToBlockTemplate()
        {
            try
            {
                // Objects not implementing IBlockTemplate end in the generic Exception below.
                return new BlockTemplate((IBlockTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to BlockTemplate");
            }
        }

        /// <summary>
        /// Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.TableRowTemplate"/> object.
        /// If the cast is not possible an exception is thrown.
        /// </summary>
        public TableRowTemplate ToTableRowTemplate()
        {
            try
            {
                // Only InvalidCastException is turned into the message below.
                return new TableRowTemplate((ITableRowTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to TableRowTemplate");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.TableTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public TableTemplate ToTableTemplate()
        {
            try
            {
                // The cast is to ITableTemplate. Succeeding here says nothing about the row or
                // super-table views.
                return new TableTemplate((ITableTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to TableTemplate");
            }

        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.SuperTableTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public SuperTableTemplate ToSuperTableTemplate()
        {
            try
            {
                // A new SuperTableTemplate wrapper is created per call.
                return new SuperTableTemplate((ISuperTableTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to SuperTableTemplate");
            }

        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref="Zendelor.AddIn.DCID.AmountTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public AmountTemplate ToAmountTemplate()
        {
            try
            {
                // The cast is to IAmountTemplate; the original cast exception is dropped.
                return new AmountTemplate((IAmountTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to AmountTemplate");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DateTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DateTemplate ToDateTemplate()
        {
            try
            {
                // The cast is to IDateTemplate, with the same error handling as the other template
                // casts.
                return new DateTemplate((IDateTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to DateTemplate");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.MarkTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public MarkTemplate ToMarkTemplate()
        {
            try
            {
                // The cast is to IMarkTemplate; other exception types propagate.
                return new MarkTemplate((IMarkTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to MarkTemplate");
            }
        }
        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.CustomRegionTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public CustomRegionTemplate ToCustomRegionTemplate()
        {
            try
            {
                // Objects not implementing ICustomRegionTemplate end in the generic Exception
                // below.
                return new CustomRegionTemplate((ICustomRegionTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to CustomRegionTemplate");
            }
        }

        ///<summary>
        ///Method that tries to cast the internal base object for a to <see cref = "Zendelor.AddIn.DCID.DecimalTemplate"/> object.
        ///If the cast is not possible an exception is thrown.
        ///</summary>
        public DecimalTemplate ToDecimalTemplate()
        {
            try
            {
                // DecimalTemplate is the DCID wrapper type, unrelated to System.Decimal.
                return new DecimalTemplate((IDecimalTemplate)m_InternalBaseCOMObject);
            }
            catch (System.InvalidCastException)
            {
                throw new Exception("Can't cast RegionParameterTemplate to DecimalTemplate");
            }
        }
    }

}
