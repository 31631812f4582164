/*
 * Error codes for the CID layer, hidden from COM. ciErrNoError is zero and every other member is
 * negative.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ECIDErrors
	{
		/// <summary>
		/// Codes rise by one from here, from -2147220992 up to -2147220958 for
		/// ciErrInvalidTemplate. That gives 35 error members with distinct values, so a raw code
		/// maps back to exactly one name.
		/// </summary>
		ciErrParsingError = -2147220992,
		ciErrInternalError = -2147220991,
		ciErrItemExists = -2147220990,
		ciErrItemNotFound = -2147220989,
		ciErrItemReferenced = -2147220988,
		ciErrParseTagMismatch = -2147220987,
		ciErrEmptyName = -2147220986,
		ciErrParseMultipleRoots = -2147220985,
		ciErrNotAssigned = -2147220984,
		ciErrTagNotFound = -2147220983,
		ciErrZombie = -2147220982,
		ciErrParseSingle = -2147220981,
		ciErrParseInvalidNodeType = -2147220980,
		ciErrParseNoNode = -2147220979,
		ciErrParseNoAttribute = -2147220978,
		ciErrNotZombie = -2147220977,
		ciErrInvalidMatchType = -2147220976,
		ciErrInvalidFeatureType = -2147220975,
		ciErrInvalidDecisionType = -2147220974,
		ciErrAssertionFail = -2147220973,
		ciErrCycleReference = -2147220972,
		ciErrUnknownRegionTemplate = -2147220971,
		ciErrUnknownRegionTemplateLink = -2147220970,
		ciErrInvalidRelation = -2147220969,
		ciErrUnknownDocTemplate = -2147220968,
		ciErrUnknownPageType = -2147220967,
		ciErrCollectionReadOnly = -2147220966,
		ciErrUnknownPage = -2147220965,
		ciErrUnknownRegionType = -2147220964,
		ciErrInvalidPageType = -2147220963,
		ciErrPageReferenced = -2147220962,
		ciErrPageDocTemplateMismatch = -2147220961,
		ciErrInvalidVariantType = -2147220960,
		ciErrGraphNoCID = -2147220959,
		ciErrInvalidTemplate = -2147220958,
		/// <summary>
		/// Zero is the only non-error value and is also default(ECIDErrors), so an unset field of
		/// this type reads as ciErrNoError.
		/// </summary>
		ciErrNoError = 0,
	}
}
