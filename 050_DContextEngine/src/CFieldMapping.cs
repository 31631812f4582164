/*
 * Settings object for COM clients: with ClassInterfaceType.None they see only the _CFieldMapping
 * interface, and the fixed Guid gives the class a stable COM identity. Every property starts as an
 * empty string, so a fresh mapping names no target field until a caller sets one.
 */
using System.Runtime.InteropServices;

namespace DContextEngine
{
	/// <summary>
	/// The names of the result fields that receive the values the engine finds; an empty name means
	/// the value is not written.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("80592BA7-0775-4061-B650-4548160C0876")]
	[ComDefaultInterface(typeof(_CFieldMapping))]
	public class CFieldMapping : IDClass, _CFieldMapping
	{
		/// <summary>
		/// The six Creditor names cover the creditor's identifiers and its bank and tax numbers;
		/// each is set on its own.
		/// </summary>
		public string CreditorId { get; set; } = "";
		public string CreditorBankNumber { get; set; } = "";
		public string CreditorAccountNumber { get; set; } = "";
		public string CreditorIBAN { get; set; } = "";
		public string CreditorSalesTaxId { get; set; } = "";
		public string CreditorTaxId { get; set; } = "";
		public string DocumentDate { get; set; } = "";
		/// <summary>
		/// Only one currency name exists, while the net amount, tax amount and tax rate names below
		/// come as four numbered sets.
		/// </summary>
		public string Currency1 { get; set; } = "";
		public string NetAmount1 { get; set; } = "";
		public string TaxAmount1 { get; set; } = "";
		public string TaxRate1 { get; set; } = "";
		public string NetAmount2 { get; set; } = "";
		public string TaxAmount2 { get; set; } = "";
		public string TaxRate2 { get; set; } = "";
		public string NetAmount3 { get; set; } = "";
		public string TaxAmount3 { get; set; } = "";
		public string TaxRate3 { get; set; } = "";
		public string NetAmount4 { get; set; } = "";
		public string TaxAmount4 { get; set; } = "";
		public string TaxRate4 { get; set; } = "";
		public string GrossAmount { get; set; } = "";
		public string ValueOfGoods { get; set; } = "";
		public string Discount { get; set; } = "";
		/// <summary>
		/// Extra charges have three numbered names, one fewer than the tax sets.
		/// </summary>
		public string ExtraCharges1 { get; set; } = "";
		public string ExtraCharges2 { get; set; } = "";
		public string ExtraCharges3 { get; set; } = "";
		public string DocSplitId { get; set; } = "";
		public string TableOfPositionData { get; set; } = "";
		public string PosQuantity { get; set; } = "";
		public string PosQuantityUnit { get; set; } = "";
		public string PosSinglePrice { get; set; } = "";
		public string PosDiscount { get; set; } = "";
		public string PosDiscountRate { get; set; } = "";
		public string PosExtraCharge { get; set; } = "";
		public string PosPricingUnit { get; set; } = "";
		public string PosTotalNetAmount { get; set; } = "";
		public string PosArticleNumber { get; set; } = "";
		public string PosArticleText { get; set; } = "";
		public string CompanyCode { get; set; } = "";
	}
}
