/*
 * COM interface of 39 string settings with DispIds 1 to 39 in declaration order. They cover
 * creditor identifiers, document date and currency, four numbered amount groups, totals, discount
 * and extra charges, a doc split ID, and a position table with its per-position columns, ending
 * with a company code.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("80592BA7-0775-4061-B650-4548160C0875")]
    public interface _CFieldMapping
    {
        [DispId(1)]
        string CreditorId { get; set; }

        [DispId(2)]
        string CreditorBankNumber { get; set; }
        
        [DispId(3)]
        string CreditorAccountNumber { get; set; }
        
        [DispId(4)]
        string CreditorIBAN { get; set; }

        [DispId(5)]
        string CreditorSalesTaxId { get; set; }

        [DispId(6)]
        string CreditorTaxId { get; set; }

        [DispId(7)]
        string DocumentDate { get; set; }

        [DispId(8)]
        string Currency1 { get; set; }

        /// <summary>
        /// Net amount, tax amount and tax rate repeat with suffixes 1 to 4 in groups of three, so
        /// group n starts at DispId 6 + 3n; for example, NetAmount3 is 6 + 9 = 15.
        /// </summary>
        [DispId(9)]
        string NetAmount1 { get; set; }

        [DispId(10)]
        string TaxAmount1 { get; set; }

        [DispId(11)]
        string TaxRate1 { get; set; }

        [DispId(12)]
        string NetAmount2 { get; set; }

        [DispId(13)]
        string TaxAmount2 { get; set; }

        [DispId(14)]
        string TaxRate2 { get; set; }

        [DispId(15)]
        string NetAmount3 { get; set; }

        [DispId(16)]
        string TaxAmount3 { get; set; }

        [DispId(17)]
        string TaxRate3 { get; set; }

        [DispId(18)]
        string NetAmount4 { get; set; }

        [DispId(19)]
        string TaxAmount4 { get; set; }

        [DispId(20)]
        string TaxRate4 { get; set; }

        [DispId(21)]
        string GrossAmount { get; set; }

        [DispId(22)]
        string ValueOfGoods { get; set; }

        [DispId(23)]
        string Discount { get; set; }

        /// <summary>
        /// Three numbered extra charge settings at DispIds 24 to 26, following ValueOfGoods and
        /// Discount.
        /// </summary>
        [DispId(24)]
        string ExtraCharges1 { get; set; }

        [DispId(25)]
        string ExtraCharges2 { get; set; }

        [DispId(26)]
        string ExtraCharges3 { get; set; }

        [DispId(27)]
        string DocSplitId { get; set; }

        /// <summary>
        /// Followed by ten Pos settings at DispIds 29 to 38, from quantity to article text.
        /// </summary>
        [DispId(28)]
        string TableOfPositionData { get; set; }
        
        [DispId(29)]
        string PosQuantity { get; set; }

        [DispId(30)]
        string PosQuantityUnit { get; set; }
        
        [DispId(31)]
        string PosSinglePrice { get; set; }
        
        [DispId(32)]
        string PosDiscount { get; set; }
        
        [DispId(33)]
        string PosDiscountRate { get; set; }
        
        [DispId(34)]
        string PosExtraCharge { get; set; }
        
        [DispId(35)]
        string PosPricingUnit { get; set; }
        
        [DispId(36)]
        string PosTotalNetAmount { get; set; }
        
        [DispId(37)]
        string PosArticleNumber { get; set; }
        
        [DispId(38)]
        string PosArticleText { get; set; }

        /// <summary>
        /// Last DispId, 39, added after the position settings.
        /// </summary>
        [DispId(39)]
        string CompanyCode { get; set; }
    }
}
