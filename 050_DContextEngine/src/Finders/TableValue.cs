/*
 * Adds a quality score and a lazily built formatted value to a recognized string. Guete divides
 * the amount's probability by 100, e.g. 85 becomes 0.85. The indexer builds one CFormatedValue on
 * first use, caches it and hands back that same object for indexes 0 to 4.
 */
using System;
using System.Resources;
using Zendelor.DContext.Exceptions;
using Zendelor.DContextEngine.Tables;

namespace DContextEngine.Finders
{
    internal class TableValue : RecoStr
	{
		public double Guete
		{
			get {
			    double wert = RawAmount.Probability/100.0;
			    return wert;
			}
		}
		/// <summary>
		/// Wertbeschreibungen zum Betrag
		/// </summary>
		internal CFormatedValue this[int Index] 
        {
			get {
                // Built only once, so later changes to RawAmount or Value are not reflected in the
                // cached object.
                if (FormatedValue == null) {
                    FormatedValue = new CFormatedValue();
                    if (RawAmount == null) {
                        FormatedValue.Value = 0;
                        FormatedValue.ValueExt = Value;
                        FormatedValue.GueteKand = ContextGlobals.tGetStringDistance(FormatedValue.ValueExt, FormatedValue.ValueExt, true);
                    } else {
                        FormatedValue.Value = modBase.tDblVal(RawAmount.InternalFormat);
                        FormatedValue.ValueExt = RawAmount.InternalFormat;
                        FormatedValue.GueteKand = ContextGlobals.tGetStringDistance(RawAmount.InternalFormat, RawAmount.String, false);
                    }
                    // Caps the string distance at the text length, then turns it into the share of
                    // unchanged characters, (length - distance) / length, with 0 for empty text.
                    int slen = FormatedValue.ValueExt.Length;
                    if (slen < FormatedValue.GueteKand) FormatedValue.GueteKand = slen;
                    if (slen == 0) FormatedValue.GueteKand = 0; else FormatedValue.GueteKand = (slen - FormatedValue.GueteKand) / slen;
                }
				switch (Index) {
                    case 0: return FormatedValue;
					case 1: return FormatedValue;
					case 2: return FormatedValue;
					case 3: return FormatedValue;
					case 4: return FormatedValue;
					// Any other index, negatives included, yields null.
					default: return null;
				}
			}
		}

        public double QuantityValueInterpretationFactor = 1;
        public bool QuantityValueAlternateInterpretation = false;

        private CFormatedValue FormatedValue = null;
		public int FeldtypIndex = -1; // Index gemaess Feldliste (zLGlobal, Values)
	}
}
