using System;
using System.Collections.Generic;
using System.Linq;
using BRAROZO.X4D.CAT;
using Zendelor.DCore.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.CAT.Search;
using BRAROZO.X4D.CAT.RegularExpressions;
using System.Text.RegularExpressions;
using BRAROZO.X4D.CAT.FreeText;

namespace DContextEngine.SolutionSupport.Invoices
{
	/// <summary>
	/// Used for searching VAT Ids.
	/// Performs VAT Id syntax and checksum tests, while
	/// allowing the country codes of some countries
	/// to be missing.
	/// </summary>
	public class VATIdFinder 
	{
		/// <summary>
		/// Checks a VAT Id and normalizes it on success.
		/// </summary>
		private delegate bool CheckVatId(ref string Id);

		/// <summary>
		/// Options of the CAT regular expression search.
		/// </summary>
		private static BRAROZO.X4D.CAT.RegularExpressions.Options ReOptions = null;

		/// <summary>
		/// The result RID used for creating
		/// resulting Table structures.
		/// </summary>
		private RID ResultRID;

		/// <summary>
		/// The country codes of countries, which explicitly
		/// are allowed to be missing a VAT Id.
		/// </summary>
		private HashSet<string> pOptionalCountryCodes;

		/// <summary>
		/// The different check methods for VAT Ids.
		/// </summary>
		private Dictionary<string, CheckVatId> CheckId;

		/// <summary>
		/// The fragments of the regular expressions,
		/// which are constructed from the different
		/// countries and their respective required VAT Id
		/// syntax.
		/// </summary>
		private Dictionary<string, string> ShortCountryVats;

		/// <summary>
		/// The patterns containing "Missing country Id"
		/// sections of strings.
		/// </summary>
		private Dictionary<string, string> CountryVats;

		/// <summary>
		/// Gets the Vat countries.
		/// </summary>
		/// <value>
		/// The Vat countries.
		/// </value>
		public VATCountry VATCountries
		{
			get => _VATCountries;
		}

		/// <summary>
		/// Resets the set of countries, to be used for
		/// regular expression creation.
		/// </summary>
		public void ResetCountries()
		{
			CountryVats = new Dictionary<string, string>();
			foreach (string k in ShortCountryVats.Keys)
			{
				CountryVats[k] = ShortCountryVats[k];
				// An optional code turns "BE\d{9,10}" into "(BE)?\d{9,10}". Only the first two
				// characters of the fragment are cut, so each fragment for an optional country
				// must begin with exactly its two-letter code. A three-letter start such as "CHE"
				// would leave a stray "E" behind.
				if (pOptionalCountryCodes.Contains(k))
					CountryVats[k] = "(" + k + ")?" + ShortCountryVats[k].Substring(2);
			}
		}

		/// <summary>
		/// Gets the optional country codes.
		/// </summary>
		/// <value>
		/// The optional country codes.
		/// </value>
		public HashSet<string> OptionalCountryCodes
		{
			get => pOptionalCountryCodes;
		}

		private const string CountryAT = "?<AT>ATU\\d{8}";

		private const string CountryBE = "?<BE>BE\\d{9,10}";

		private const string CountryBG = "?<BG>BG\\d{9,10}";

		private const string CountryCH = "?<CH>CHE\\d{9}((MWST)|(TVA)|(IVA)|(VAT))?";

		private const string CountryCY = "?<CY>CY\\d{8}\\w";

		private const string CountryCZ = "?<CZ>CZ\\d{8,10}";

		private const string CountryDE = "?<DE>DE\\d{9}";

		private const string CountryDK = "?<DK>DK\\d{8}";

		private const string CountryEE = "?<EE>EE\\d{9}";

		private const string CountryEL = "?<EL>EL\\d{8}\\d?";
		
		private const string CountryGR = "?<GR>GR\\d{8}\\d?";

		/// <summary>
		/// Spanish VAT-ID with a leading and a trailing letter or digit.
		/// </summary>
		private const string CountryES = "?<ES>ES\\w\\d{7}\\w";

		private const string CountryFI = "?<FI>FI\\d{8}";

		private const string CountryFR = "?<FR>(FR\\w{2}\\d{9})";

		/// <summary>
		/// British VAT-ID, also government department and health authority numbers.
		/// </summary>
		private const string CountryGB = "?<GB>GB(\\d{9}(\\d{3})?)|(((HA)|(GD))\\d{3})";

		private const string CountryHU = "?<HU>HU\\d{8}";

		/// <summary>
		/// Used to match both IE types.
		/// </summary>
		private const string CountryIE = "?<IE>IE((\\d\\w\\d{5}\\w)|(\\d{7}\\w{2}))";

		private const string CountryIT = "?<IT>IT\\d{11}";

		private const string CountryLT = "?<LT>LT\\d{9}(\\d{3})?";

		private const string CountryLU = "?<LU>LU\\d{8}";

		private const string CountryLV = "?<LV>LV\\d{11}";

		private const string CountryMT = "?<MT>MT\\d{8}";

		private const string CountryNL = "?<NL>NL\\w{9}[B8]\\d{2}";

		private const string CountryNO = "?<NO>NO\\d{9}";

		private const string CountryPL = "?<PL>PL\\d{10}";

		private const string CountryPT = "?<PT>PT\\d{9}";

		private const string CountryRO = "?<RO>RO(\\d{2,10})(\\d{3})?";

		private const string CountrySE = "?<SE>SE\\d{12}";

		private const string CountrySI = "?<SI>SI\\d{8}";

		private const string CountrySK = "?<SK>SK\\d{10}";

		private VATCountry _VATCountries = null;

		/// <summary>
		/// Initializes a new instance of the <see cref="VATIdFinder" /> class.
		/// 
		/// </summary>
		public VATIdFinder()
		{
			_VATCountries = new VATCountry(this);
			ResultRID = new RIDClass();
			pOptionalCountryCodes = new HashSet<string>();
			pOptionalCountryCodes.Add("BE");
			pOptionalCountryCodes.Add("ES");
			pOptionalCountryCodes.Add("GB");
			pOptionalCountryCodes.Add("IT");
			ShortCountryVats = new Dictionary<string, string>();
			// Each constant has the form "?<XX>pattern". Substring(2, 2) yields the key "XX", and
			// Substring(5) drops "?<XX>". For CountryAT the key is "AT" and the fragment is
			// "ATU\d{8}". Every constant must keep this five-character header or its key and
			// fragment will be cut wrongly.
			ShortCountryVats.Add(CountryAT.Substring(2, 2), CountryAT.Substring(5, CountryAT.Length - 5));
			ShortCountryVats.Add(CountryBE.Substring(2, 2), CountryBE.Substring(5, CountryBE.Length - 5));
			ShortCountryVats.Add(CountryBG.Substring(2, 2), CountryBG.Substring(5, CountryBG.Length - 5));
			ShortCountryVats.Add(CountryCH.Substring(2, 2), CountryCH.Substring(5, CountryCH.Length - 5));
			ShortCountryVats.Add(CountryCY.Substring(2, 2), CountryCY.Substring(5, CountryCY.Length - 5));
			ShortCountryVats.Add(CountryCZ.Substring(2, 2), CountryCZ.Substring(5, CountryCZ.Length - 5));
			ShortCountryVats.Add(CountryDE.Substring(2, 2), CountryDE.Substring(5, CountryDE.Length - 5));
			ShortCountryVats.Add(CountryDK.Substring(2, 2), CountryDK.Substring(5, CountryDK.Length - 5));
			ShortCountryVats.Add(CountryEE.Substring(2, 2), CountryEE.Substring(5, CountryEE.Length - 5));
			ShortCountryVats.Add(CountryEL.Substring(2, 2), CountryEL.Substring(5, CountryEL.Length - 5));
			ShortCountryVats.Add(CountryGR.Substring(2, 2), CountryGR.Substring(5, CountryGR.Length - 5));
			ShortCountryVats.Add(CountryES.Substring(2, 2), CountryES.Substring(5, CountryES.Length - 5));
			ShortCountryVats.Add(CountryFI.Substring(2, 2), CountryFI.Substring(5, CountryFI.Length - 5));
			ShortCountryVats.Add(CountryFR.Substring(2, 2), CountryFR.Substring(5, CountryFR.Length - 5));
			ShortCountryVats.Add(CountryGB.Substring(2, 2), CountryGB.Substring(5, CountryGB.Length - 5));
			ShortCountryVats.Add(CountryHU.Substring(2, 2), CountryHU.Substring(5, CountryHU.Length - 5));
			ShortCountryVats.Add(CountryIE.Substring(2, 2), CountryIE.Substring(5, CountryIE.Length - 5));
			ShortCountryVats.Add(CountryIT.Substring(2, 2), CountryIT.Substring(5, CountryIT.Length - 5));
			ShortCountryVats.Add(CountryLT.Substring(2, 2), CountryLT.Substring(5, CountryLT.Length - 5));
			ShortCountryVats.Add(CountryLU.Substring(2, 2), CountryLU.Substring(5, CountryLU.Length - 5));
			ShortCountryVats.Add(CountryLV.Substring(2, 2), CountryLV.Substring(5, CountryLV.Length - 5));
			ShortCountryVats.Add(CountryMT.Substring(2, 2), CountryMT.Substring(5, CountryMT.Length - 5));
			ShortCountryVats.Add(CountryNL.Substring(2, 2), CountryNL.Substring(5, CountryNL.Length - 5));
			ShortCountryVats.Add(CountryNO.Substring(2, 2), CountryNO.Substring(5, CountryNO.Length - 5));
			ShortCountryVats.Add(CountryPL.Substring(2, 2), CountryPL.Substring(5, CountryPL.Length - 5));
			ShortCountryVats.Add(CountryPT.Substring(2, 2), CountryPT.Substring(5, CountryPT.Length - 5));
			ShortCountryVats.Add(CountryRO.Substring(2, 2), CountryRO.Substring(5, CountryRO.Length - 5));
			ShortCountryVats.Add(CountrySE.Substring(2, 2), CountrySE.Substring(5, CountrySE.Length - 5));
			ShortCountryVats.Add(CountrySI.Substring(2, 2), CountrySI.Substring(5, CountrySI.Length - 5));
			ShortCountryVats.Add(CountrySK.Substring(2, 2), CountrySK.Substring(5, CountrySK.Length - 5));
			// CountryVats is built from ShortCountryVats and pOptionalCountryCodes, so this call
			// must come after both are filled.
			ResetCountries();
			CheckId = new Dictionary<string, CheckVatId>();
			CheckId.Add("AT", CheckVatIdAT);
			CheckId.Add("BE", CheckVatIdBE);
			CheckId.Add("BG", CheckVatIdBG);
			CheckId.Add("CH", CheckVatIdCH);
			CheckId.Add("CY", CheckVatIdCY);
			CheckId.Add("CZ", CheckVatIdCZ);
			CheckId.Add("DE", CheckVatIdDE);
			CheckId.Add("DK", CheckVatIdDK);
			CheckId.Add("EE", CheckVatIdEE);
			CheckId.Add("ES", CheckVatIdES);
			CheckId.Add("FI", CheckVatIdFI);
			CheckId.Add("FR", CheckVatIdFR);
			CheckId.Add("GB", CheckVatIdGB);
			CheckId.Add("EL", CheckVatIdEL);
			// GR shares the EL checker, which rewrites an accepted id with the prefix "EL". A
			// number found under GR is therefore always returned as EL.
			CheckId.Add("GR", CheckVatIdEL);
			CheckId.Add("HU", CheckVatIdHU);
			CheckId.Add("IE", CheckVatIdIE);
			CheckId.Add("IT", CheckVatIdIT);
			CheckId.Add("LT", CheckVatIdLT);
			CheckId.Add("LU", CheckVatIdLU);
			CheckId.Add("LV", CheckVatIdLV);
			CheckId.Add("MT", CheckVatIdMT);
			CheckId.Add("NL", CheckVatIdNL);
			CheckId.Add("NO", CheckVatIdNO);
			CheckId.Add("PL", CheckVatIdPL);
			CheckId.Add("PT", CheckVatIdPT);
			CheckId.Add("RO", CheckVatIdRO);
			CheckId.Add("SE", CheckVatIdSE);
			CheckId.Add("SI", CheckVatIdSI);
			CheckId.Add("SK", CheckVatIdSK);
		}

		/// <summary>
		/// Converts a string to an integer array
		/// containing only those digits, which are
		/// contained in the given string.
		/// Characters, which are not digits are dropped.
		/// </summary>
		/// <param name="s">The string to be converted.</param>
		/// <returns>A new array containing all numeric characters from the given string.</returns>
		private int[] Digits(string s)
		{
			// The array has the length of the input before conversion, not the digit count.
			// Positions past the converted string stay 0, and a non-digit that survives conversion
			// also gives 0. Callers that test dig.Length therefore see the input length.
			int[] res = new int[s.Length];
			s = ConvertTo.Numeric(s);
			for (int i = 0; i < s.Length; i++)
				int.TryParse(s[i].ToString(), out res[i]);
			return res;
		}

		/// <summary>
		/// Given a rather long number the method multiplies
		/// both numbers and returns the sum of all digits
		/// of the resulting number (castout 9).
		/// </summary>
		/// <param name="i">Some number.</param>
		/// <param name="j">Some other number.</param>
		/// <returns>The sum of all digits of i * j.</returns>
		private int MultAdd(int i, int j)
		{
			// Sums the digits of the product: MultAdd(2, 7) gives 14, and 1 + 4 = 5. This is the
			// doubling step of the alternating weight 1/2 checks used for AT, ES, IT and SE.
			long t = i * j;
			int[] dig = Digits(t.ToString());
			int res = 0;
			foreach (int k in dig)
				res += k;
			return res;
		}

		/// <summary>
		/// Checks the vat identifier AT.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdAT(ref string Id)
		{
			// The id is upper-cased here, so a lower-case "u" is accepted and normalized to "ATU".
			string NumberStr = Id.ToUpper().Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length > 9)
				return false;
			if (NumberStr.Length < 9)
				return false;
			if (!NumberStr.StartsWith("U"))
				return false;
			NumberStr = NumberStr.Substring(1);
			int number;
			if (!int.TryParse(NumberStr, out number))
				return false;
			int num = int.Parse(NumberStr);
			if (num == 0)
				return false;
			int sum = 0;
			int[] dig = Digits(NumberStr);
			sum = dig[0] + MultAdd(2, dig[1]) + dig[2] + MultAdd(2, dig[3]) + dig[4] + MultAdd(2, dig[5]) + dig[6];
			// Adds 4 to the Luhn-style sum and takes the complement to 10. A sum of 26 gives 10 -
			// 30 % 10 = 10, which maps to check digit 0.
			int cc = 10 - (sum + 4) % 10;
			if (cc == 10)
				cc = 0;
			if (dig[7] != cc)
				return false;
			Id = "ATU" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier BE.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdBE(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			// Only the 10-digit form is checked. A 9-digit match from the pattern is rejected
			// here.
			if (NumberStr.Length != 10)
				return false;
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int lft = int.Parse(NumberStr.Substring(0, 8));
			int rgt = int.Parse(NumberStr.Substring(8));
			if (lft == 0)
				return false;
			// The last two digits must equal 97 minus the first eight mod 97. For 12345678,
			// 12345678 % 97 = 3, so the check is 94.
			if (rgt != 97 - lft % 97)
				return false;
			// Id is not rewritten, so a BE match found without its prefix is returned as the
			// candidate built by the caller.
			return true;
		}

		/// <summary>
		/// Checks the vat identifier BG.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdBG(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9 && NumberStr.Length != 10)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int sum = 0;
			int cc = 0;
			if (NumberStr.Length == 9)
			{
				for (int i = 0; i < 8; i++)
					sum += (i+1) * dig[i];
				cc = sum % 11;
				if (cc == 10)
				{
					sum = 0;
					for (int i = 0; i < 8; i++)
						sum += (i+3) * dig[i];
					cc = sum % 11;
				}
				cc = cc % 10;
				if (cc != dig[8])
					return false;
				Id = "BG" + NumberStr;
				return true;
			}
			if (NumberStr.Length != 10)
				return false;
			// A 10-digit number starting with 2 or 3 must carry "22" in its second and third
			// positions.
			if ("23".Contains(NumberStr[0]))
				if (NumberStr.Substring(1, 2) != "22")
					return false;
			// Weighted sum with weights 4,3,2,7,6,5,4,3,2. A remainder giving 10 is invalid, and
			// 11 maps to 0.
			sum = 4 * dig[0] + 3 * dig[1] + 2 * dig[2] + 7 * dig[3] + 6 * dig[4] + 5 * dig[5] + 4 * dig[6] + 3 * dig[7] + 2 * dig[8];
			cc = 11 - sum % 11;
			if (cc == 11)
				cc = 0;
			if (cc == 10)
				return false;
			if (cc != dig[9])
				return false;
			Id = "BG" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the second try of the vat id
		/// identifier CH.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdCh2ndTry(ref string Id)
		{
			int[] dig = Digits(Id);
			// Alternative weights for the eight leading digits. A result of 10 or 11 maps to 0.
			int[] fact = { 5, 4, 3, 2, 7, 6, 5, 4 };
			int sum = 0;
			if (dig.Length != 9)
				return false;
			for (int i = 0; i < 8; i++)
				sum += dig[i] * fact[i];
			int cc = sum % 11;
			cc = 11 - cc;
			if (cc > 9)
				cc = 0;
			if (cc != dig[8])
				return false;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier CH.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdCH(ref string Id)
		{
			// 12 characters is "CHE" plus 9 digits. 15 adds "TVA", "IVA" or "VAT", and 16 adds
			// "MWST". Lengths 13 and 14 cannot hold a valid suffix.
			switch (Id.Length)
			{
				case 12:
				case 15:
				case 16:
					break;
				case 13:
				case 14:
				default:
					return false;
			}
			string country = Id.Substring(0, 3).ToUpper();
			if (country != "CHE")
				return false;
			string NumberStr = Id.Substring(3, 9);
			int[] dig = Digits(NumberStr);
			int[] factor = { 5, 4, 3, 2, 7, 6, 5, 4 };
			int sum = 0;
			for (int i = 0; i < 8; i++)
				sum += factor[i] * dig[i];
			sum %= 11;
			sum = 11 - sum;
			if (sum == 10)
				sum = 0;
			// When the first check digit test fails, the second weighting is tried before
			// rejecting.
			if (sum != dig[8])
				if (!CheckVatIdCh2ndTry(ref NumberStr))
					return false;
			string add = "";
			if (Id.Length > 12)
				add = Id.Substring(12).ToUpper();
			// Only the four listed suffixes are accepted. They are kept in upper case in the
			// normalized id.
			if (add.Length > 0)
				if (add != "MWST")
					if (add != "TVA")
						if (add != "IVA")
							if (add != "VAT")
								return false;
			Id = country + ConvertTo.Numeric(NumberStr) + add;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier CY.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdCY(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9)
				return false;
			// Only the eight digits enter the sum. The trailing letter is compared against the
			// original Id.
			NumberStr = NumberStr.Substring(0, 8).Trim();
			int number;
			// Digits in even positions (0, 2, 4, 6) are replaced through this table and odd
			// positions are added as they are. The total mod 26 selects a letter from A to Z.
			int[] DigitConv = { 1, 0, 5, 7, 9, 13, 15, 17, 19, 21 };
			if (!int.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int sum = 0;
			for (int i = 0; i < NumberStr.Length; i += 2)
				sum += DigitConv[dig[i]];
			for (int i = 1; i < NumberStr.Length; i += 2)
				sum += dig[i];
			sum %= 26;

			char cc = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"[sum];
			return cc == Id[10];
		}

		/// <summary>
		/// Checks the vat identifier CZ, given
		/// that the number has 10 digits.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private static bool CheckCZ10DigitsIndividual(ref string Id, ref string NumberStr)
		{
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length > 10)
				NumberStr = NumberStr.Substring(0, 10);
			if (NumberStr.Length != 10)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			// The first two digits must be at least 54.
			int year = int.Parse(NumberStr.Substring(0, 2));
			if (year < 54)
				return false;
			// Positions 2 and 3 are the month, possibly raised by 50, so 1 to 12 and 51 to 62 hold
			// a month. The day limit depends on it, and February allows 29 when the first two
			// digits are divisible by 4.
			int month = int.Parse(NumberStr.Substring(2, 2));
			if (month < 1)
				return false;
			if (month > 62)
				return false;
			int hund = year % 4;
			int day = int.Parse(NumberStr.Substring(4, 2));
			if ((month == 2 || month == 52) && hund > 0)
			{
				if (day < 1)
					return false;
				if (day > 28)
					return false;
			}
			if ((month == 2 || month == 52) && hund == 0)
			{
				if (day < 1)
					return false;
				if (day > 29)
					return false;
			}
			if ((new int[] { 4, 6, 9, 11, 54, 56, 59, 61 }).Contains(month))
			{
				if (day < 1)
					return false;
				if (day > 30)
					return false;
			}
			if ((new int[] { 1, 3, 5, 7, 8, 10, 12, 51, 53, 55, 57, 58, 60, 62 }).Contains(month))
			{
				if (day < 1)
					return false;
				if (day > 31)
					return false;
			}
			int hnd = int.Parse(NumberStr.Substring(6, 2));
			int pos = int.Parse(NumberStr.Substring(8, 2));
			// Both the sum of the five two-digit groups and the whole 10-digit value must be
			// divisible by 11.
			int sum = year + month + day + hnd + pos;
			sum %= 11;
			if (sum != 0)
				return false;
			if (number % 11 != 0)
				return false;
			Id = "CZ" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the 2nd vat id type for CZ, 9 digits
		/// with 6 being the first one.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <param name="Factors">The factors.</param>
		/// <returns></returns>
		private bool CheckCZ9DigitsSpecialCases(ref string Id, string NumberStr, int[] Factors)
		{
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length > 9)
				NumberStr = NumberStr.Substring(0, 9);
			if (NumberStr.Length != 9)
				return false;
			// This variant only applies when the first digit is 6. Digits 1 to 7 are weighted 8 to
			// 2.
			if (NumberStr[0] == '6')
			{
				int[] dig = Digits(NumberStr);
				int sum = 0;
				for (int i = 0; i < 7; i++)
					sum += Factors[i] * dig[i + 1];
				// The check digit is 9 - (11 - sum % 11) % 10. A sum of 22 gives 9 - 11 % 10 = 8.
				sum = 9 - (11 - sum % 11) % 10;
				if (sum == dig[8])
				{
					Id = "CZ" + NumberStr;
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Checks the vat identifier CZ, 9 digit
		/// individual.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckCZ9DigitsIndividual(ref string Id, string NumberStr)
		{
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length > 9)
				NumberStr = NumberStr.Substring(0, 9);
			if (NumberStr.Length != 9)
				return false;
			int year = int.Parse(NumberStr.Substring(0, 2));
			// For the 9-digit individual form, first-two-digit values from 54 to 79 are rejected.
			if (year > 53 && year < 80)
				return false;
			int month = int.Parse(NumberStr.Substring(2, 2));
			if (month == 0)
				return false;
			if (month > 12 && month < 51)
				return false;
			if (month > 62)
				return false;
			int day = int.Parse(NumberStr.Substring(4, 2));
			// February, also as 52, allows 29 days only when the first two digits are divisible by
			// 4.
			if (2 == month || month == 52)
			{
				if (day == 0)
					return false;
				int hund = year % 4;
				if (hund > 0)
				{
					if (day > 28)
						return false;
				}
				else
				{
					if (day > 29)
						return false;
				}
			}
			if ((new int[] { 4, 6, 9, 11, 54, 56, 59, 61 }).Contains(month))
			{
				if (day == 0)
					return false;
				if (day > 30)
					return false;
			}
			if ((new int[] { 1, 3, 5, 7, 8, 10, 12, 51, 53, 55, 57, 60, 62 }).Contains(month))
			{
				if (day == 0)
					return false;
				if (day > 31)
					return false;
			}
			Id = "CZ" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the 8 digit variant of
		/// CZ VAT numbers.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <param name="Factors">The factors.</param>
		/// <returns></returns>
		private bool CheckCZ8Digits(ref string Id, string NumberStr, int[] Factors)
		{
			// A long Id is cut to the eight characters after the prefix. It is not rewritten on
			// success.
			if (Id.Length > 10)
				Id = Id.Substring(2, 8);
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length > 8)
				NumberStr = NumberStr.Substring(0, 8);
			if (NumberStr.Length != 8)
				return false;
			int number;
			if (!int.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int sum = 0;
			for (int i = 0; i < 7; i++)
				sum += Factors[i] * dig[i];
			// 11 - sum % 11, where 10 maps to 0 and 11 maps to 1. A sum of 33 gives 11, so the
			// check digit is 1.
			sum = 11 - sum % 11;
			if (sum == 10)
				sum = 0;
			if (sum == 11)
				sum = 1;
			if (sum != dig[7])
				return false;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier CZ.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdCZ(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			int[] Factors = { 8, 7, 6, 5, 4, 3, 2 };
			// The length of the number after the prefix picks the variant: 8 for legal entities, 9
			// for special cases or older individuals, 10 for individuals.
			switch (NumberStr.Length)
			{
				case 8:
					return CheckCZ8Digits(ref Id, NumberStr, Factors);
				case 9:
					long number;
					if (long.TryParse(NumberStr, out number))
					{
						// The special case is tried first. Only when it fails is the date-based
						// individual form checked.
						if (CheckCZ9DigitsSpecialCases(ref Id, NumberStr, Factors))
							return true;
						return CheckCZ9DigitsIndividual(ref Id, NumberStr);
					}
					return false;
				case 10:
					return CheckCZ10DigitsIndividual(ref Id, ref NumberStr);
				default:
					return false;
			}
		}

		/// <summary>
		/// Checks the vat identifier DE.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdDE(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9)
				return false;
			int number;
			if (!int.TryParse(NumberStr, out number))
				return false;
			int tmp = int.Parse(NumberStr.Substring(0, 8));
			// An all-zero body is rejected even though it would pass the arithmetic.
			if (tmp == 0)
				return false;
			int product = 0;
			int[] dig = Digits(NumberStr);
			for (int i = 0; i < 8; i++)
				product = 2 * ((dig[i] + product + 9) % 10 + 1) % 11;
			int sum = 11 - product;
			if (sum == 10)
				sum = 0;
			if (dig[8] != sum)
				return false;
			Id = "DE" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier DK.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdDK(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 8)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			int number;
			if (!int.TryParse(NumberStr, out number))
				return false;
			int sum = 0;
			int[] dig = Digits(NumberStr);
			int[] factors = { 2, 7, 6, 5, 4, 3, 2, 1 };
			for (int i = 0; i < 8; i++)
				sum += dig[i] * factors[i];
			int cc = sum % 11;
			// The weighted sum over all eight digits, including the last with weight 1, must be
			// divisible by 11.
			if (cc > 0)
				return false;
			Id = "DK" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier EE.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdEE(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			int number;
			if (!int.TryParse(NumberStr, out number))
				return false;
			int sum = 0;
			int[] dig = Digits(NumberStr);
			// The weights 7,3,1 repeat from position 0. The check digit is the complement of the
			// sum to 10.
			int[] factors = { 3, 7, 1, 3, 7, 1, 3, 7 };
			for (int i = 0; i < 8; i++)
				sum += dig[i] * factors[i];
			int cc = 10 - sum % 10;
			if (cc == 10)
				cc = 0;
			if (cc != dig[8])
				return false;
			Id = "EE" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier ES (Legal Person
		/// with profit aim).
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckESLegalPersonWithProfitAim(ref string Id, string NumberStr)
		{
			// Only these first letters belong to this form. The seven digits use the doubling
			// scheme and the eighth is a numeric check digit.
			string AllowedChars = "ABCDEFGHJUV";
			if (!AllowedChars.Contains(NumberStr[0]))
				return false;
			string digPart = NumberStr.Substring(1);
			digPart = ConvertTo.Numeric(digPart);
			NumberStr = NumberStr.Substring(0, 1) + digPart;
			int number;
			if (!int.TryParse(digPart, out number))
				return false;
			int[] dig = Digits(digPart);
			int sum = MultAdd(2, dig[0]) + dig[1] + MultAdd(2, dig[2]) + dig[3]
				+ MultAdd(2, dig[4]) + dig[5] + MultAdd(2, dig[6]);
			//Assumes dig to contain only single digit numbers.
			int cc = 10 - sum % 10;
			if (cc == 10)
				cc = 0;
			if (cc != dig[7])
				return false;
			Id = "ES" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier ES (Legal Person
		/// with non-profit aim.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckESLegalPersonWithNonProfitAim(ref string Id, string NumberStr)
		{
			string AllowedChars = "NPQRSW";
			if (!AllowedChars.Contains(NumberStr[0]))
				return false;
			string digPart = NumberStr.Substring(1, 7);
			digPart = ConvertTo.Numeric(digPart);
			char lastChar = NumberStr[8];
			NumberStr = NumberStr.Substring(0, 1) + digPart + lastChar;
			int number;
			if (!int.TryParse(digPart, out number))
				return false;
			int[] dig = Digits(digPart);
			int sum = MultAdd(2, dig[0]) + dig[1] + MultAdd(2, dig[2]) + dig[3]
				+ MultAdd(2, dig[4]) + dig[5] + MultAdd(2, dig[6]);
			//Assumes dig to contain only single digit numbers.
			int cc = 10 - sum % 10;
			// The check letter is taken from " ABCDEFGHIJ" at index cc. Since cc ranges from 1 to
			// 10, a cc of 3 expects "C" and 10 expects "J". Index 0 is never reached.
			if (" ABCDEFGHIJ"[cc] != lastChar)
				return false;
			Id = "ES" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier ES (Natural Person).
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckESNaturalPerson(ref string Id, string NumberStr)
		{
			string digPart = NumberStr.Substring(0, 8);
			digPart = ConvertTo.Numeric(digPart);
			string letter = NumberStr.Substring(8);
			NumberStr = digPart;
			int number;
			if (!int.TryParse(digPart, out number))
				return false;
			// The eight digits mod 23 index the letter table. 12345678 % 23 = 14, which expects
			// "Z".
			int amz = number % 23;
			string verification = "TRWAGMYFPDXBNJZSQVHLCKE";
			string exp = verification.Substring(amz, 1);
			// A trailing U+E000 is taken as whatever letter the check expects, so such a candidate
			// passes on its digits alone.
			if ("\uE000" == letter)
				letter = exp;
			if (letter != exp)
				return false;
			Id = "ES" + NumberStr + letter;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier ES (Natural Foreign Person).
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckESNaturalForeignPerson(ref string Id, string NumberStr)
		{
			// A foreign-person number starts with K, L, M or X. Only its seven digits enter the
			// mod-23 letter check.
			string AllowedChars = "KLMX";
			if (!AllowedChars.Contains(NumberStr[0]))
				return false;
			string digPart = NumberStr.Substring(1, 7);
			digPart = ConvertTo.Numeric(digPart);
			string letter = NumberStr.Substring(8);
			NumberStr = NumberStr.Substring(0, 1) + digPart;
			int number;
			if (!int.TryParse(digPart, out number))
				return false;
			int amz = number % 23;
			string verification = "TRWAGMYFPDXBNJZSQVHLCKE";
			string exp = verification.Substring(amz, 1);
			if ("\uE000" == letter)
				letter = exp;
			if (letter != exp)
				return false;
			Id = "ES" + NumberStr + letter;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier ES.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdES(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9)
				return false;
			// The four Spanish forms are tried in this order, and the first to accept decides the
			// normalized id. A leading letter that fits two forms is read by the earlier one.
			if (CheckESLegalPersonWithProfitAim(ref Id, NumberStr))
				return true;
			if (CheckESLegalPersonWithNonProfitAim(ref Id, NumberStr))
				return true;
			if (CheckESNaturalPerson(ref Id, NumberStr))
				return true;
			if (CheckESNaturalForeignPerson(ref Id, NumberStr))
				return true;
			return false;
		}

		/// <summary>
		/// Checks the vat identifier FI.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdFI(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 8)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			int number;
			if (!int.TryParse(NumberStr, out number))
				return false;
			int sum = 0;
			int[] dig = Digits(NumberStr);
			int[] factors = { 7, 9, 10, 5, 8, 4, 2 };
			for (int i = 0; i < 7; i++)
				sum += dig[i] * factors[i];
			int cc = 11 - sum % 11;
			if (cc == 11)
				cc = 0;
			if (cc == 10)
				return false;
			if (cc != dig[7])
				return false;
			Id = "FI" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier FR.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdFR(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 11)
				return false;
			string num = NumberStr.Substring(2);
			num = ConvertTo.Numeric(num);
			long number;
			if (!long.TryParse(num, out number))
				return false;
			string prefix = NumberStr.Substring(0, 2);
			int cntr;
			// A numeric two-character key must equal (SIREN * 100 + 12) mod 97. With SIREN
			// 404833048, the key is (40483304800 + 12) % 97.
			if (int.TryParse(prefix, out cntr))
			{
				int val = (int)((number * 100 + 12) % 97);
				if (val != cntr)
					return false;
				Id = "FR" + prefix + num;
				return true;
			}
			// An alphanumeric key must use characters from this class. The key value and the SIREN
			// are then compared mod 11.
			string numclass = "123456789ABCDEFGHJKLMNPQRSTUVWXYZ";
			if (!numclass.Contains(prefix[0]))
				if (!numclass.Contains(prefix[1]))
					return false;
			int val2;
			// Keys starting with a digit are weighted by 24 and those starting with a letter by
			// 34. The offsets -9 and -99 make both ranges meet.
			if ("0123456789".Contains(prefix[0]))
				val2 = (numclass.IndexOf(prefix[0]) + 1) * 24 + numclass.IndexOf(prefix[1]) - 9;
			else
				val2 = (numclass.IndexOf(prefix[0]) + 1) * 34 + numclass.IndexOf(prefix[1]) - 99;
			long srh = number + 1 + val2 / 11;
			srh %= 11;
			int crh = val2 % 11;
			if (srh != crh)
				return false;
			Id = "FR" + prefix + num;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier GB.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>

		private bool CheckVatIdGB(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);

			// Weights for the nine digits: 8 to 2, then 10 for the eighth digit and 1 for the
			// ninth.
			int[] factors = { 8, 7, 6, 5, 4, 3, 2, 10, 1 };

			switch (NumberStr.Length)
			{
				//GD or HA code followed by a 3 digit number
				//(below 500 for GD, 500 and above for HA).
				case 5:
					// GD must carry a number below 500 and HA a number of 500 or more.
					string state = NumberStr.Substring(0, 2);
					string digs = NumberStr.Substring(2);
					int number;
					if (!int.TryParse(digs, out number))
						return false;
					if (number < 500)
					{
						if (state != "GD")
							return false;
					}
					else
					{
						if (state != "HA")
							return false;
					}
					break;
				//Standard number, optionally followed by a trailing 3.
				case 9:
				case 10:
					NumberStr = ConvertTo.Numeric(NumberStr);
					long number2;
					if (!long.TryParse(NumberStr, out number2))
						return false;
					int pt1 = int.Parse(NumberStr.Substring(0, 7));
					int pt2 = int.Parse(NumberStr.Substring(7, 2));
					if (pt1 == 0)
						return false;
					// A first block from 20000 to 999999 is rejected, and so is a block of zeros.
					if (pt1 > 19999 && pt1 < 1000000)
						return false;
					if (pt2 > 96)
						return false;
					// The 10-character form is only valid with a trailing 3.
					if (NumberStr.Length == 10)
						if (NumberStr[9] != '3')
							return false;
					int sum = 0;
					int[] dig = Digits(NumberStr);
					for (int i = 0; i < 9; i++)
						sum += factors[i] * dig[i];
					int cc = sum % 97;
					// When the first digit is 0 the weighted sum must be divisible by 97.
					// Otherwise a remainder of 0, 42 or 55 is accepted.
					if (dig[0] == 0)
					{
						if (cc > 0)
							return false;
					}
					else
						if (cc != 0 && cc != 42 && cc != 55)
						return false;
					break;
				//Twelve digit format, or thirteen digits ending with 3.
				case 12:
				case 13:
					if (NumberStr.Length == 13)
						if (!NumberStr.EndsWith("3"))
							return false;
					NumberStr = ConvertTo.Numeric(NumberStr);
					// The 12-digit form must start with 000 or 001. Digits 3 to 11 are then
					// checked like the 9-digit form, with only remainder 0 allowed.
					pt1 = int.Parse(NumberStr.Substring(0, 3));
					string pt3 = NumberStr.Substring(3, 7);
					string pt4 = NumberStr.Substring(10, 2);
					pt2 = int.Parse(pt3);
					int pt5 = int.Parse(pt4);
					if (pt1 > 1)
						return false;
					if (pt2 > 19999 && pt2 < 1000000)
						return false;
					if (pt5 > 96)
						return false;
					sum = 0;
					dig = Digits(pt3 + pt4);
					for (int i = 0; i < 9; i++)
						sum += factors[i] * dig[i];
					cc = sum % 97;
					if (cc > 0)
						return false;
					break;
				default:
					return false;
			}
			Id = "GB" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier EL, given
		/// that it has seven digits.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckEL7Digit(ref string Id, string NumberStr)
		{
			if (NumberStr.Length > 8)
				NumberStr = NumberStr.Substring(0, 8);
			if (NumberStr.Length < 8)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			int number;
			if (!int.TryParse(NumberStr, out number))
				return false;
			int sum = 0;
			int[] dig = Digits(NumberStr);
			int[] factors = { 128, 64, 32, 16, 8, 4, 2 };
			for (int i = 0; i < 7; i++)
				sum += dig[i] * factors[i];
			int cc = sum % 11;
			if (cc == 10)
				cc = 0;
			if (cc != dig[7])
				return false;
			Id = "EL" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier EL, given
		/// that it has eight digits.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckEL8Digit(ref string Id, string NumberStr)
		{
			if (NumberStr.Length > 9)
				NumberStr = NumberStr.Substring(0, 9);
			if (NumberStr.Length < 9)
				return false;
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int[] factors = { 256, 128, 64, 32, 16, 8, 4, 2 };
			int sum = 0;
			for (int i = 0; i < 8; i++)
				sum += dig[i] * factors[i];
			int cc = sum % 11;
			if (cc == 10)
				cc = 0;
			if (cc != dig[8])
				return false;
			Id = "EL" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier EL.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdEL(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			// The length after conversion picks the scheme: 8 digits use weights 128 to 2, 9
			// digits use 256 to 2. A remainder of 10 maps to 0.
			NumberStr = ConvertTo.Numeric(NumberStr);
			switch (NumberStr.Length)
			{
				case 8:
					return CheckEL7Digit(ref Id, NumberStr);
				case 9:
					return CheckEL8Digit(ref Id, NumberStr);
			}
			return false;
		}

		/// <summary>
		/// Checks the vat identifier HU.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdHU(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			// Digits returns an array of the input's length, so this also rejects numbers that are
			// not 8 characters long.
			if (dig.Count() != 8)
				return false;
			// Weights 9,7,3,1 repeat over seven digits. The eighth digit is the complement of the
			// sum to 10.
			int[] fact = { 9, 7, 3, 1, 9, 7, 3 };
			int sum = 0;
			for (int i = 0; i < 7; i++)
				sum += dig[i] * fact[i];
			int pp = 10 - sum % 10;
			if (pp == 10)
				pp = 0;
			if (pp != dig[7])
				return false;
			Id = "HU" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the MOD23.
		/// </summary>
		/// <param name="NumberStr">The number string.</param>
		/// <param name="Offset">The offset.</param>
		/// <returns></returns>
		private bool checkMOD23(string NumberStr, int Offset)
		{
			long sum = 0;
			string ss = NumberStr.Substring(0, 7);
			int[] dig = Digits(ss);
			// Weights 8 down to 2 over seven digits, plus Offset. Remainder 0 becomes 23, and 64 +
			// cc gives a letter from "A" to "W" that must equal the eighth character.
			for (int i = 0; i < 7; i++)
				sum += dig[i] * (8 - i);
			sum += Offset;
			long cc = sum % 23;
			if (cc == 0)
				cc = 23;
			return (ushort)(64 + cc) == NumberStr[7];
		}

		/// <summary>
		/// Checks the vat identifier IE, from the year 2013 on.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdIE_2013(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9)
				return false;
			NumberStr = NumberStr.ToUpper();
			if (!"ABCDEFGHIJKLMNOPQRSTUVW".Contains(NumberStr[7]))
				return false;
			if (!"ABCDEFGHI".Contains(NumberStr[8]))
				return false;
			int ofst = 9;
			// A trailing "H" contributes 72 to the sum. Every other allowed letter contributes 9.
			if (NumberStr[8] == 'H')
				ofst = 72;
			if (!checkMOD23(NumberStr, ofst))
				return false;
			Id = "IE" + NumberStr.ToUpper();
			return true;
		}

		/// <summary>
		/// Checks the vat identifier IE.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdIE(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length == 9)
				return CheckVatIdIE_2013(ref Id);
			if (NumberStr.Length != 8)
				return false;
			// In the old form, a letter, "+" or "*" in the second position marks a rearranged
			// number. Digits 2 to 6 and the first digit are weighted 7 to 2.
			if ("ABCDEFGHIJKLMNOPQRSTUVWXYZ+*".Contains(NumberStr[1]))
			{
				string NumberStrTmp = NumberStr.Substring(2, 5) + NumberStr.Substring(0, 1);
				NumberStrTmp = ConvertTo.Numeric(NumberStrTmp);
				int[] digTmp = Digits(NumberStrTmp);
				int[] fact = { 7, 6, 5, 4, 3, 2 };
				int prod = 0;
				for (int i = 0; i < 6; i++)
					prod += digTmp[i] * fact[i];
				int amzTmp = prod % 23;
				// Remainder 0 maps to "W", and 1 to 22 map to "A" to "V".
				char ccTmp = "WABCDEFGHIJKLMNOPQRSTUV"[amzTmp];
				if (ccTmp != NumberStr[7])
					return false;
				// The accepted old form is rewritten with the first digit moved back in front of
				// the second character.
				NumberStr = NumberStrTmp.Substring(5, 1) + NumberStr.Substring(1, 1) + NumberStrTmp.Substring(0, 5) + NumberStr.Substring(7, 1);
				Id = "IE" + NumberStr;
				return true;
			}
			else
			{
				string tmp1 = ConvertTo.Numeric(NumberStr.Substring(0, 7));
				long num;
				if (!long.TryParse(tmp1, out num))
					return false;
				int[] dig = Digits(tmp1);
				int[] factors = { 8, 7, 6, 5, 4, 3, 2 };
				int product = 0;
				for (int i = 0; i < 7; i++)
					product += dig[i] * factors[i];
				int amz = product % 23;
				char cc = "WABCDEFGHIJKLMNOPQRSTUV"[amz];
				if (cc != NumberStr[7])
					return false;
				Id = "IE" + tmp1 + NumberStr[7];
				return true;
			}
		}

		/// <summary>
		/// Checks the vat identifier IT.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdIT(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 11)
				return false;
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			string digPart = NumberStr.Substring(0, 7);
			if (int.Parse(digPart) == 0)
				return false;
			// Digits 7 to 9 are an office code. Only 001 to 100, 120 and 121 are accepted.
			string Ufc = NumberStr.Substring(7, 3);
			number = int.Parse(Ufc);
			if (number == 0)
				return false;
			// Codes from 101 to 119 and above 121 fail.
			if (number > 100)
				if (number < 120)
					return false;
			if (number > 121)
				return false;
			int[] dig = Digits(NumberStr);
			int[] factors = { 1, 2, 1, 2, 1, 2, 1, 2, 1, 2 };
			int sum = 0;
			// Alternating weights 1 and 2 over ten digits with digit-summing of each product. The
			// last digit is the complement of the sum to 10.
			for (int i = 0; i < 10; i++)
				sum += MultAdd(dig[i], factors[i]);
			//Assumes dig to contain only single digit numbers.
			int cc = 10 - sum % 10;
			if (cc == 10)
				cc = 0;
			if (cc != dig[10])
				return false;
			Id = "IT" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier LT.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdLT(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			//First variant 12 numbers
			if (NumberStr.Length != 12)
				//Else second variant 9 numbers.
				if (NumberStr.Length != 9)
					return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int[] factors = { 1, 2, 3, 4, 5, 6, 7, 8, 9, 1, 2 };
			int sum = 0;
			int lgt = dig.Length - 1;
			//Second variant hack
			if (lgt == 9)
				lgt--;
			for (int i = 0; i < lgt; i++)
				sum += dig[i] * factors[i];
			int cc = sum % 11;
			if (cc == 10)
				cc = 0;
			if (cc != dig[dig.Count() - 1])
				return false;
			Id = "LT" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier LU.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdLU(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 8)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			string left = NumberStr.Substring(0, 6);
			string right = NumberStr.Substring(6);
			int lft = int.Parse(left);
			if (lft == 0)
				return false;
			// The last two digits must equal the first six mod 89. For 123456, 123456 % 89 = 13,
			// so the number must end in "13".
			int res = lft % 89;
			if (res != int.Parse(right))
				return false;
			Id = "LU" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier LV, register number test.
		/// </summary>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckVatIdLVLegalPerson(string NumberStr)
		{
			// A legal-person number starts with 4 to 9.
			if (!"456789".Contains(NumberStr[0]))
				return false;
			int[] dig = Digits(NumberStr);
			int[] fact = { 9, 1, 4, 8, 3, 10, 2, 5, 7, 6 };
			int sum = 0;
			for (int i = 0; i < dig.Length - 1; i++)
				sum += dig[i] * fact[i];
			int cc = sum % 11;
			// The check digit is 3 - cc for cc below 4 and 14 - cc above 4. For cc 4, 45 is taken
			// off the sum when the number starts with 9 before recomputing.
			if (cc < 4)
				if (dig[10] != 3 - cc)
					return false;
			if (cc == 4)
			{
				if (dig[0] == 9)
					sum -= 45;
				cc = sum % 11;
				if (dig[10] != 4 - cc)
					return false;
			}
			if (cc > 4)
				if (dig[10] != 14 - cc)
					return false;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier LV, numerical test for a VAT id containing a natural person.
		/// </summary>
		/// <param name="NumberStr">The number string.</param>
		/// <returns></returns>
		private bool CheckVatIdLVNaturalPerson(string NumberStr)
		{
			// Positions 2 and 3 hold the month and positions 0 and 1 the day. February allows 29
			// only when positions 4 and 5 are divisible by 4.
			int month = int.Parse(NumberStr.Substring(2, 2));
			if (month == 0)
				return false;
			if (month > 12)
				return false;
			int day = int.Parse(NumberStr.Substring(0, 2));
			if (day == 0)
				return false;
			switch (month)
			{
				case 2:
					int hund = int.Parse(NumberStr.Substring(4, 2)) % 4;
					if (hund > 0)
					{
						if (day > 28)
							return false;
						return true;
					}
					if (day > 29)
						return false;
					return true;
				case 4:
				case 6:
				case 9:
				case 11:
					if (day > 30)
						return false;
					return true;
				case 1:
				case 3:
				case 5:
				case 7:
				case 8:
				case 10:
				case 12:
					if (day > 31)
						return false;
					return true;
				default:
					return true;
			}
		}

		/// <summary>
		/// Checks the vat identifier LV.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdLV(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 11)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			// If the register number check fails, the number is accepted when its first six digits
			// read as a valid day and month.
			if (!CheckVatIdLVLegalPerson(NumberStr))
				if (!CheckVatIdLVNaturalPerson(NumberStr))
					return false;

			Id = "LV" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier MT.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdMT(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 8)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			string right = NumberStr.Substring(6);
			int[] dig = Digits(NumberStr);
			int[] fac = { 3, 4, 6, 7, 8, 9 };
			int ssm = 0;
			for (int i = 0; i < 6; i++)
				ssm += dig[i] * fac[i];
			// The last two digits must equal 37 minus the weighted sum mod 37. A sum of 74
			// therefore expects 37.
			int cc = 37 - (ssm % 37);
			if (cc != int.Parse(right))
				return false;
			Id = "MT" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier NL.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdNL(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 12)
				return false;
			long number;
			string left = ConvertTo.Numeric(NumberStr.Substring(0, 9));
			// The separator letter may be read as "8" and is normalized to "B". A "0" there is
			// rejected.
			string mid = NumberStr.Substring(9, 1).Replace('8', 'B');
			string right = ConvertTo.Numeric(NumberStr.Substring(10));
			if (!long.TryParse(right, out number))
				return false;
			if (!long.TryParse(left, out number))
				return false;
			int[] dig = Digits(left + right);
			int[] fact = { 9, 8, 7, 6, 5, 4, 3, 2 };
			int prod = 0;
			for (int i = 0; i < 8; i++)
				prod += dig[i] * fact[i];
			int rem = prod % 11;
			// A remainder of 10 cannot be a single check digit and is rejected.
			if (rem == 10)
				return false;
			if (mid == "0")
				return false;
			if (rem != dig[8])
				return false;
			Id = "NL" + left + mid + right;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier NO.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdNO(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int[] fac = { 3, 2, 7, 6, 5, 4, 3, 2 };
			int sum = 0;
			for (int i = 0; i < 8; i++)
				sum += dig[i] * fac[i];
			int rem = sum % 11;
			int cc = 11 - rem;
			// 11 minus the remainder, where 10 and 11 both map to 0.
			if (cc > 9)
				cc = 0;
			if (cc != dig[8])
				return false;
			Id = "NO" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier PL.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdPL(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 10)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int[] fac = { 6, 5, 7, 2, 3, 4, 5, 6, 7 };
			int sum = 0;
			for (int i = 0; i < 9; i++)
				sum += dig[i] * fac[i];
			int rem = sum % 11;
			int cc = rem;
			// The plain remainder is the check digit, and a remainder of 10 maps to 0.
			if (cc > 9)
				cc = 0;
			if (cc != dig[9])
				return false;
			Id = "PL" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier PT.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdPT(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 9)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int[] fac = { 9, 8, 7, 6, 5, 4, 3, 2 };
			int sum = 0;
			for (int i = 0; i < 8; i++)
				sum += dig[i] * fac[i];
			int rem = sum % 11;
			int cc = 11 - rem;
			if (cc > 9)
				cc = 0;
			if (cc != dig[8])
				return false;
			Id = "PT" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier RO.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdRO(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			int[] fac = { 7, 5, 3, 2, 1, 7, 5, 3, 2 };
			int dvd = 10;
			int sum = 0;
			// Numbers of 3 to 9 digits are left-padded to 10, so the nine weights always cover the
			// digits before the check digit. 13 digits use twelve weights, where a remainder of 10
			// gives 1.
			switch (NumberStr.Length)
			{
				case 3:
					NumberStr = "0000000" + NumberStr;
					break;
				case 4:
					NumberStr = "000000" + NumberStr;
					break;
				case 5:
					NumberStr = "00000" + NumberStr;
					break;
				case 6:
					NumberStr = "0000" + NumberStr;
					break;
				case 7:
					NumberStr = "000" + NumberStr;
					break;
				case 8:
					NumberStr = "00" + NumberStr;
					break;
				case 9:
					NumberStr = "0" + NumberStr;
					break;
				case 10:
					sum = 0;
					break;
				case 13:
					fac = new int[] { 2, 7, 9, 1, 4, 6, 3, 5, 8, 2, 7, 9 };
					dvd = 1;
					sum = 1;
					break;
				default:
					return false;
			}
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			int cc = 0;
			for (int i = 0; i < fac.Length; i++)
				cc += fac[i] * dig[i];
			// For 10 digits the sum is multiplied by 10 before mod 11, and a result of 10 maps to
			// 0. The normalized id keeps the padding zeros.
			cc = cc * dvd % 11;
			if (cc == 10)
				cc = sum;
			// The number must end with the computed check value.
			if (!NumberStr.EndsWith(cc.ToString()))
				return false;
			Id = "RO" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier SE.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdSE(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 12)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			// A second digit of 0 together with a last digit of 0 is rejected.
			if (dig[1] == 0)
				if (dig[11] == 0)
					return false;
			int[] fac = { 2, 1, 2, 1, 2, 1, 2, 1, 2 };
			int sum = 0;
			// Alternating weights 2 and 1 over nine digits with digit-summing. The tenth digit
			// must be the complement of the sum to 10. The last two digits are not checked.
			for (int i = 0; i < 9; i++)
				sum += MultAdd(dig[i], fac[i]);
			int rem = sum % 10;
			int cc = 10 - rem;
			if (cc > 9)
				cc = 0;
			if (cc != dig[9])
				return false;
			Id = "SE" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks the vat identifier SI.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdSI(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 8)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			// The eight-digit number must not start with 0.
			if (number < 1000000)
				return false;
			int[] dig = Digits(NumberStr);
			int[] fact = { 8, 7, 6, 5, 4, 3, 2 };
			int sum = 0;
			for (int i = 0; i < 7; i++)
				sum += dig[i] * fact[i];
			int cc = 11 - sum % 11;
			// 11 minus the remainder, where 10 maps to 0 and 11 maps to 1.
			if (cc > 9)
				cc -= 10;
			if (cc != dig[7])
				return false;
			Id = "SI" + NumberStr;
			return true;
		}

		/// <summary>
		/// Checks if the SK number represents a person,
		/// called from different positions in
		/// CheckVatIdSK.
		/// </summary>
		/// <param name="Vat01">The first two digits of NumberStr.</param>
		/// <param name="Vat23">The 2nd and 3rd number.</param>
		/// <param name="Vat45">The 4th and 5th number.</param>
		/// <returns></returns>
		private bool CheckSKPerson(int Vat01, int Vat23, int Vat45)
		{
			if (Vat23 == 0)
				return false;
			if (Vat23 > 12 && Vat23 < 51)
				return false;
			if (Vat23 > 62)
				return false;
			if (Vat45 == 0)
				return false;
			switch (Vat23)
			{
				// February, also as 52, allows 29 days only when Vat01 is divisible by 4.
				case 2:
				case 52:
					if (Vat01 % 4 > 0)
					{
						if (Vat45 > 28)
							return false;
					}
					else
					{
						if (Vat45 > 29)
							return false;
					}
					break;
				case 4:
				case 6:
				case 9:
				case 11:
				case 54:
				case 56:
				case 59:
				case 61:
					if (Vat45 > 30)
						return false;
					break;
				case 1:
				case 3:
				case 5:
				case 7:
				case 8:
				case 10:
				case 12:
				case 51:
				case 53:
				case 55:
				case 57:
				case 58:
				case 60:
				case 62:
					if (Vat45 > 31)
						return false;
					break;
				default:
					return false;
			}
			return true;
		}

		/// <summary>
		/// Checks the vat identifier SK.
		/// </summary>
		/// <param name="Id">The identifier.</param>
		/// <returns></returns>
		private bool CheckVatIdSK(ref string Id)
		{
			string NumberStr = Id.Substring(2).Trim();
			while (NumberStr.Contains(" "))
				NumberStr = NumberStr.Remove(NumberStr.IndexOf(' '), 1);
			if (NumberStr.Length != 10)
				return false;
			NumberStr = ConvertTo.Numeric(NumberStr);
			// A non-digit left in the tenth position is dropped, and the rest is checked as a
			// 9-digit person number.
			if (NumberStr.Length == 10)
				if (!"0123456789".Contains(NumberStr[9]))
					NumberStr = NumberStr.Substring(0, 9);
			long number;
			if (!long.TryParse(NumberStr, out number))
				return false;
			int[] dig = Digits(NumberStr);
			if (dig.Length == 10)
			{
				if (dig[0] > 0)
				{
					// A legal entity number not starting with 0 is accepted when the whole value
					// is divisible by 11.
					int rem = (int)(number % 11);
					if (rem == 0)
					{
						Id = "SK" + NumberStr;
						return true;
					}
				}
				int smm = 8 * dig[2] + 7 * dig[3] + 6 * dig[4] + 5 * dig[5] + 4 * dig[6] + 3 * dig[7] + 2 * dig[8];
				int cc = smm % 11;
				cc = 11 - cc;
				if (cc == 10)
					cc = 0;
				if (cc == 11)
					cc = 1;
				if (dig[9] == cc)
				{
					Id = "SK" + NumberStr;
					return true;
				}
			}
			// F1, F2 and F3 are the three leading two-digit groups, read as year, month (possibly
			// raised by 50) and day.
			int F1 = dig[0] * 10 + dig[1];
			int F2 = dig[2] * 10 + dig[3];
			int F3 = dig[4] * 10 + dig[5];
			if (NumberStr.Length == 9)
			{
				// A 9-digit person number needs F1 of 53 or below. A 10-digit one falls through to
				// the F1 of 54 or above rule further down.
				if (F1 > 53)
					return false;
				if (!CheckSKPerson(F1, F2, F3))
					return false;
				Id = "SK" + NumberStr;
				return true;
			}
			// A number starting with 00 is checked with weights 8 to 2, where 10 maps to 0 and 11
			// maps to 1.
			if (dig[0] + dig[1] == 0)
			{
				int[] fac = { 8, 7, 6, 5, 4, 3, 2 };
				int smm = 0;
				for (int i = 0; i < 7; i++)
					smm += dig[i] * fac[i];
				int cc2 = 11 - (smm % 11);
				if (cc2 > 9)
					cc2 -= 10;
				if (cc2 != dig[9])
					return false;
				Id = "SK" + NumberStr;
				return true;
			}
			if (F1 < 54)
				return false;
			if (!CheckSKPerson(F1, F2, F3))
				return false;
			Id = "SK" + NumberStr;
			return true;
		}

		/// <summary>
		/// Counts the capital letters in the given string.
		/// </summary>
		/// <param name="s">The string to be tested.</param>
		/// <returns>The number of capital letters.</returns>
		private int CountCapitalLetters(string s)
		{
			int cnt = 0;
			foreach (char c in s)
				if ("ABCDEFGHIJKLMNOPQRSTUVWXYZ".Contains(c))
					cnt++;
			return cnt;
		}

		/// <summary>
		/// Performs the VAT Id test on a given <code>SuperDoc</code>.
		/// </summary>
		/// <param name="SuperDoc">A SuperDoc.</param>
		/// <returns>A list containing the results of the VAT Id test.</returns>
		public List<Finders.IRecoItem> DoSearch(SuperDoc SuperDoc)
		{
			// A level-0 document is searched as a whole. Otherwise each child is searched on its
			// own, and its results get the child index as their page number.
			if (SuperDoc.Level == 0)
				return ProcessFreetext(Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix));
			List<Finders.IRecoItem> res = new List<Finders.IRecoItem>();
			for (int i = 0; i < SuperDoc.Children.Count; i++)
			{
				var ch = SuperDoc.Children[i];
				var lr = ProcessFreetext(Externals.FreeText.FromSD(ch, ContextGlobals.gClassifierPrefix));
				for (int j = 0; j < lr.Count; j++)
				{
					var li = (Finders.RecoItemClass)lr[j];
					li.SetPageNo(i);
					res.Add(li);
				}
			}
			return res;
		}

		/// <summary>
		/// Performs the VAT Id test on a given <code>CFreeText</code>.
		/// </summary>
		/// <param name="Cft">A CFreeText.</param>
		/// <returns>A list containing the results of the VAT Id test.</returns>
		public List<Finders.IRecoItem> DoSearch(Finders.CFreeText Cft)
		{
			List<Finders.IRecoItem> res = new List<Finders.IRecoItem>();
			var ft = Cft.FreeText.AbstractFreeText;
			for (int i = 0; i < Cft.Pages.Count; i++)
			{
				var afTmp = new BRAROZO.X4D.CAT.FreeTextBuilder.AbstractFreeText();
				// Only page i is copied, so matches cannot span pages and SetPageNo can use the
				// loop index.
				afTmp.Add(ft[i]); //Limits the conversion to ONE page
				var ftTmp = new BRAROZO.X4D.CAT.FreeText.FreeText();
				ftTmp.ReadFromAbstract(afTmp);
				var lr = ProcessFreetext(ftTmp);
				for (int j = 0; j < lr.Count; j++)
				{
					var li = (Finders.RecoItemClass)lr[j];
					li.SetPageNo(i);
					res.Add(li);
				}
			}
			return res;
		}

		/// <summary>
		/// Processes the given FreeText object using
		/// the VAT Id logic.
		/// </summary>
		/// <param name="cfg">Ignored.</param>
		/// <param name="Dft">FreeText object to be computed.</param>
		/// <returns>VAT Ids as found n the given FreeText object.</returns>
		public List<Finders.IRecoItem> ProcessFreetext(DGraph cfg, Pages Dft)
		{
			return ProcessFreetext(ConvertTo.FreeText(Dft));
		}

		/// <summary>
		/// Checks the given VAT candidate, if it fits format and country code.
		/// </summary>
		/// <param name="VatCandidate">The VAT candidate.</param>
		/// <returns>True, if the VAT is valid.</returns>
		public bool Check(ref string VatCandidate)
		{
			if (VatCandidate == null)
				return false;
			// At least a two-letter code and one more character are needed.
			if (VatCandidate.Length < 3)
				return false;
			string cntCode = VatCandidate.Substring(0, 2);
			if (!CheckId.ContainsKey(cntCode))
				return false;
			// Whitespace between prefix and number is trimmed. The checker works on a copy, so the
			// caller's string is left unchanged by this call.
			string VC = cntCode + VatCandidate.Substring(2).Trim();
			return (CheckId[cntCode])(ref VC);
		}

		/// <summary>
		/// Processes the given FreeText object using
		/// the VAT Id logic.
		/// </summary>
		/// <param name="cfg">Ignored.</param>
		/// <param name="Cft">FreeText to perform look-up on.</param>
		/// <returns>VAT Ids as found in the given FreeText object.</returns>
		public List<Finders.IRecoItem> ProcessFreetext(DGraph cfg, Finders.CFreeText Cft)
		{
			return ProcessFreetext(Cft.FreeText);
		}

		/// <summary>
		/// Conducts a VAT search on the given FreeText object and returns a list of all matches.
		/// </summary>
		/// <param name="FreeText">BRAROZO CAT FreeText object.</param>
		/// <returns>List of captures (all found VAT IDs).</returns>
		public List<Finders.IRecoItem> ProcessFreetext(BRAROZO.X4D.CAT.FreeText.FreeText FreeText)
		{
			List<Finders.IRecoItem> res = new List<Finders.IRecoItem>();
			// ReOptions is static and is only set by the internal path. Once any instance has used
			// that path, every later search in the process takes it as well, even when the
			// CtxIntVATId field is searched.
			if (ReOptions != null)
				return ProcessFreetextWithInternalSearchConfig(FreeText);
			// The external profile is used only when the CtxIntVATId search field exists.
			// Otherwise the built-in options apply.
			if (!BRAROZO.X4D.Context.Internal.SearchField.IsSearched("CtxIntVATId"))
				return ProcessFreetextWithInternalSearchConfig(FreeText);
			return ProcessFreetextWithExternalSearchConfig(FreeText);
		}

		/// <summary>
		/// Processes the FreeText with external search configuration meaning the CtxIntVATId search profile.
		/// </summary>
		/// <param name="FreeText">The free text.</param>
		/// <returns></returns>
		private List<Finders.IRecoItem> ProcessFreetextWithExternalSearchConfig(BRAROZO.X4D.CAT.FreeText.FreeText FreeText)
		{
			List<Finders.IRecoItem> res = new List<Finders.IRecoItem>();
			Configuration SBG = BRAROZO.X4D.Context.Internal.SearchField.RXConfig("CtxIntVATId");
			// Countries switched off in VATCountries are skipped, so the searched set can be
			// limited without rebuilding the patterns.
			foreach (string Country in CountryVats.Keys)
			{
				if (!_VATCountries[Country])
					continue;
				string regEx = CountryVats[Country];
				System.Text.RegularExpressions.Regex DotNetRe = new System.Text.RegularExpressions.Regex(regEx);
				var matches = BRAROZO.X4D.Context.Internal.SearchField.ExecuteRXSearch(FreeText, SBG, regEx);
				foreach (var Match in matches)
				{
					var m = DotNetRe.Match(Match.Value);
					SingleCountryMatch(Country, res, Match, m);
				}
			}
			return res;
		}

		/// <summary>
		/// Processes the FreeText with internal search configuration meaning an own RegEx engine
		/// which contains less features than an external search field's RegEx engine.
		/// </summary>
		/// <param name="FreeText">The free text.</param>
		/// <returns></returns>
		private List<Finders.IRecoItem> ProcessFreetextWithInternalSearchConfig(BRAROZO.X4D.CAT.FreeText.FreeText FreeText)
		{
			List<Finders.IRecoItem> res = new List<Finders.IRecoItem>();
			BRAROZO.X4D.CAT.RegularExpressions.Regex SBG = RegBase.CATRegEx;
			if (ReOptions == null)
			{
				ReOptions = new Options();
				ReOptions.MultiLine = true;
				ReOptions.SingleLine = false;
				// Allows at most one deviation per match. Together with the "D0O" replacement
				// class, this lets D, 0 and O stand in for each other once.
				ReOptions.MaxDeviation.Total = 1;
				ReOptions.IgnoreInputWhitespace = true;
				ReOptions.IgnorePatternWhitespace = true;
				ReOptions.IgnoreCase = true;
				ReOptions.PreferDistOverLength = true;
				ReOptions.WithinLine = true;
				ReOptions.WithinPage = true;
				ReOptions.MaxGapSize = 300;
				ReOptions.ExplicitCapture = true;
				ReOptions.Replacements.AddStandard = true;
				ReOptions.Replacements.ReplacementClasses.Add("D0O");
				// Spaces, dots and hyphens inside a number are skipped, so "DE 123.456-789" can
				// match "DE\d{9}".
				ReOptions.IgnoreInputCharacters = (CharSet)" .-";
			}
			// The iteration order is the insertion order of ShortCountryVats, so results come
			// grouped by country in that order.
			foreach (string Country in CountryVats.Keys)
			{
				if (!_VATCountries[Country])
					continue;
				string regEx = CountryVats[Country];
				var matches = SBG.Matches(FreeText, regEx, ReOptions);
				System.Text.RegularExpressions.Regex DotNetRe = new System.Text.RegularExpressions.Regex(regEx);
				foreach (BRAROZO.X4D.CAT.RegularExpressions.Match Match in matches)
				{
					var m = DotNetRe.Match(Match.Value);
					SingleCountryMatch(Country, res, Match, m);
				}
			}
			return res;
		}

		/// <summary>
		/// A single regular expression match check.
		/// </summary>
		/// <param name="MatchCountry">Country for match scope limitation.</param>
		/// <param name="ResultField">A list of VAT items as result container.</param>
		/// <param name="Match">An BRAROZO.X4D.CAT.RegularExpressions Match.</param>
		/// <param name="DotNetMatch">A DotNet Cultural Match found in the BRAROZO.X4D.CAT.RegularExpressions.Match Value.</param>
		/// <returns>True, if the VAT id has been accepted.</returns>
		private bool SingleCountryMatch(string MatchCountry, List<Finders.IRecoItem> ResultField, BRAROZO.X4D.CAT.RegularExpressions.Match Match, System.Text.RegularExpressions.Match DotNetMatch)
		{
			string VATcand = Match.Correction;
			VATcand = VATcand.Replace(RegBase.RejectCharRE, "");
			// The RO pattern accepts anything from 2 to 13 digits, so a fuzzy hit is allowed at
			// most one deviation.
			if (MatchCountry == "RO") if (Match.Deviation > 1) return false;
			if (VATcand.Length < 3) return false;
			string cntCode = VATcand.Substring(0, 2).ToUpper();
			// After ToUpper, a leading pair with no capital letter (for example "01") means the
			// country prefix was left off, as an optional-country pattern allows. The code of the
			// matched country is prepended so the checker still sees a two-letter prefix.
			if (CountCapitalLetters(cntCode) < 1)
			{
				VATcand = MatchCountry + VATcand;
				cntCode = MatchCountry;
			}
			// Spanish numbers may themselves start with a letter, so the capital-letter test above
			// can miss an absent "ES". The prefix is added whenever the candidate does not start
			// with it.
			if (MatchCountry == "ES" & !VATcand.StartsWith("ES"))
			{
				VATcand = MatchCountry + VATcand;
				cntCode = MatchCountry;
			}
			// A candidate is rejected only when both letters differ from the searched country. One
			// matching letter is enough, which tolerates a single misread prefix letter. The
			// prefix is then forced to the searched country.
			if (cntCode[0] != MatchCountry[0])
				if (cntCode[1] != MatchCountry[1])
					return false;
			cntCode = MatchCountry;
			if (!CheckId.ContainsKey(cntCode))
				return false;
			string VC = cntCode + VATcand.Substring(2).Trim();
			// Checkers index and parse fixed positions and can throw on odd input. Any exception
			// is logged and counted as a rejection, so one bad match never stops the search.
			try
			{
				if (!((CheckId[cntCode])(ref VC)))
					return false;
			}
			catch (Exception ex)
			{
				Logger.Log(ex.Message + "\r\n" + ex.StackTrace);
				return false;
			}
			// A match whose corrected text starts with "00" and whose raw value parses to zero is
			// dropped, because an all-zero number passes several of the checks.
			if (Match.Correction.StartsWith("00"))
			{
				long x;
				if (long.TryParse(Match.Value, out x))
					if (x == 0)
						return false;
			}
			// If a digit follows directly behind the match within the segment, the match is only
			// part of a longer number and is dropped.
			if (!Match.EndsAtSegment)
			{
				int bi = Match.CharIndexBehind;
				if (bi < Match.FreeText.Length)
				{
					string ChrB = Match.FreeText.GetFuzzyChar(bi).Value;
					if ("0123456789".Contains(ChrB))
						return false;
				}
			}
			Finders.RecoItemClass RI =
				new Finders.RecoItemClass(VC, VC, Match.Value, Match.PageIndex, Match.LocalLineIndex, -1,
				Match.StartsAtSegment, Match.EndsAtSegment, Match.BoundingBox, 0, Match.Deviation);
			ResultField.Add(RI);
			return true;
		}

		/// <summary>
		/// A single regular expression match check.
		/// </summary>
		/// <param name="MatchCountry">Country for match scope limitation.</param>
		/// <param name="ResultField">A list of VAT items as result container.</param>
		/// <param name="Match">An BRAROZO.X4D.CAT.Search.Capture.</param>
		/// <param name="DotNetMatch">A DotNet Cultural Match found in the BRAROZO.X4D.CAT.Search.Capture Value.</param>
		/// <returns>True, if the VAT id has been accepted.</returns>
		private bool SingleCountryMatch(string MatchCountry, List<Finders.IRecoItem> ResultField, BRAROZO.X4D.CAT.Search.Capture Match, System.Text.RegularExpressions.Match DotNetMatch)
		{
			string VATcand = Match.Result;
			VATcand = VATcand.Replace(RegBase.RejectCharRE, "");
			// The rules here are the same as in the Match overload above. Both overloads must be
			// changed together.
			if (MatchCountry == "RO") if (Match.Deviation > 1) return false;
			if (VATcand.Length < 3) return false;
			string cntCode = VATcand.Substring(0, 2).ToUpper();
			if (CountCapitalLetters(cntCode) < 1)
			{
				VATcand = MatchCountry + VATcand;
				cntCode = MatchCountry;
			}
			if (MatchCountry == "ES" & !VATcand.StartsWith("ES"))
			{
				VATcand = MatchCountry + VATcand;
				cntCode = MatchCountry;
			}
			if (cntCode[0] != MatchCountry[0])
				if (cntCode[1] != MatchCountry[1])
					return false;
			cntCode = MatchCountry;
			if (!CheckId.ContainsKey(cntCode))
				return false;
			string VC = cntCode + VATcand.Substring(2).Trim();
			try
			{
				if (!((CheckId[cntCode])(ref VC)))
					return false;
			}
			catch (Exception ex)
			{
				Logger.Log(ex.Message + "\r\n" + ex.StackTrace);
				return false;
			}
			if (Match.Result.StartsWith("00"))
			{
				long x;
				if (long.TryParse(Match.Value, out x))
					if (x == 0)
						return false;
			}
			if (!Match.EndsAtSegment)
			{
				int bi = Match.CharIndexBehind;
				if (bi < Match.FreeText.Length)
				{
					string ChrB = Match.FreeText.GetFuzzyChar(bi).Value;
					if ("0123456789".Contains(ChrB))
						return false;
				}
			}
			Finders.RecoItemClass RI =
				new Finders.RecoItemClass(VC, VC, Match.Value, Match.PageIndex, Match.LocalLineIndex, -1,
				Match.StartsAtSegment, Match.EndsAtSegment, Match.BoundingBox, 0, Match.Deviation);
			ResultField.Add(RI);
			return true;
		}
	}
}
