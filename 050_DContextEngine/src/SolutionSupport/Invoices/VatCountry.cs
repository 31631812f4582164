/*
 * Keeps one on/off flag per VAT country code, every flag on at the start. The owning VATIdFinder
 * is told to reset its countries after each change. Flags can be read and set by fixed property
 * names or through a string indexer that finds the property by reflection. GR is an alias of EL,
 * and EnableAll and DisableAll switch every flag at once.
 */
using System;
using System.Reflection;

namespace DContextEngine.SolutionSupport.Invoices
{
    public class VATCountry
    {
        /// <summary>
        /// Set once by the internal constructor; each setter calls ResetCountries on it, so a
        /// VATCountry built with a null owner throws on the first flag change.
        /// </summary>
        private VATIdFinder _Owner = null;

        internal VATCountry(VATIdFinder Owner)
        {
            _Owner = Owner;
        }

        /// <summary>
        /// Upper-cases the code and looks up a public property of that name, so "de" and "DE" reach
        /// the same flag and "gr" reaches the EL alias.
        /// </summary>
        public bool this[string CountryCode]
        {
            get {
                // A null code throws here, because ToUpper is called before any lookup.
                CountryCode = CountryCode.ToUpper();
                PropertyInfo pinfo = this.GetType().GetProperty(CountryCode);
                // A code with no matching property reads as disabled instead of throwing.
                if (pinfo == null) return false;
                return (bool)pinfo.GetValue(this, null);
            }
            set {
                CountryCode = CountryCode.ToUpper();
                PropertyInfo pinfo = this.GetType().GetProperty(CountryCode);
                // Setting a code with no matching property is ignored silently and does not call
                // ResetCountries.
                if (pinfo == null) return;
                pinfo.SetValue(this, value, null);
            }
        }

        /// <summary>
        /// Each flag starts true; its setter stores the value and then calls ResetCountries, even
        /// when the value did not change.
        /// </summary>
        private bool _AT = true;
        public bool AT
        {
            get { return _AT; }
            set { _AT = value; _Owner.ResetCountries(); }
        }
        
        private bool _BE = true;
        public bool BE
        {
            get { return _BE; }
            set { _BE = value; _Owner.ResetCountries(); }
        }
        
        private bool _BG = true;
        public bool BG
        {
            get { return _BG; }
            set { _BG = value; _Owner.ResetCountries(); }
        }

        private bool _CH = true;
        public bool CH
        {
            get { return _CH; }
            set { _CH = value; _Owner.ResetCountries(); }
        }

        private bool _CY = true;
        public bool CY
        {
            get { return _CY; }
            set { _CY = value; _Owner.ResetCountries(); }
        }

        private bool _CZ = true;
        public bool CZ
        {
            get { return _CZ; }
            set { _CZ = value; _Owner.ResetCountries(); }
        }

        private bool _DE = true;
        public bool DE
        {
            get { return _DE; }
            set { _DE = value; _Owner.ResetCountries(); }
        }

        private bool _DK = true;
        public bool DK
        {
            get { return _DK; }
            set { _DK = value; _Owner.ResetCountries(); }
        }

        private bool _EE = true;
        public bool EE
        {
            get { return _EE; }
            set { _EE = value; _Owner.ResetCountries(); }
        }

        private bool _EL = true;
        public bool EL
        {
            get { return _EL; }
            set { _EL = value; _Owner.ResetCountries(); }
        }
        /// <summary>
        /// Has no field of its own: reading or writing GR goes through EL, so both names always
        /// show the same value and a write resets the owner once.
        /// </summary>
        public bool GR
        {
            get { return EL; }
            set { EL = value; }
        }

        private bool _ES = true;
        public bool ES
        {
            get { return _ES; }
            set { _ES = value; _Owner.ResetCountries(); }
        }

        private bool _FI = true;
        public bool FI
        {
            get { return _FI; }
            set { _FI = value; _Owner.ResetCountries(); }
        }

        private bool _FR = true;
        public bool FR
        {
            get { return _FR; }
            set { _FR = value; _Owner.ResetCountries(); }
        }

        private bool _GB = true;
        public bool GB
        {
            get { return _GB; }
            set { _GB = value; _Owner.ResetCountries(); }
        }

        private bool _HU = true;
        public bool HU
        {
            get { return _HU; }
            set { _HU = value; _Owner.ResetCountries(); }
        }

        private bool _IE = true;
        public bool IE
        {
            get { return _IE; }
            set { _IE = value; _Owner.ResetCountries(); }
        }

        private bool _IT = true;
        public bool IT
        {
            get { return _IT; }
            set { _IT = value; _Owner.ResetCountries(); }
        }

        private bool _LT = true;
        public bool LT
        {
            get { return _LT; }
            set { _LT = value; _Owner.ResetCountries(); }
        }

        private bool _LU = true;
        public bool LU
        {
            get { return _LU; }
            set { _LU = value; _Owner.ResetCountries(); }
        }

        private bool _LV = true;
        public bool LV
        {
            get { return _LV; }
            set { _LV = value; _Owner.ResetCountries(); }
        }

        private bool _MT = true;
        public bool MT
        {
            get { return _MT; }
            set { _MT = value; _Owner.ResetCountries(); }
        }

        private bool _NL = true;
        public bool NL
        {
            get { return _NL; }
            set { _NL = value; _Owner.ResetCountries(); }
        }

        private bool _NO = true;
        public bool NO
        {
            get { return _NO; }
            set { _NO = value; _Owner.ResetCountries(); }
        }

        private bool _PL = true;
        public bool PL
        {
            get { return _PL; }
            set { _PL = value; _Owner.ResetCountries(); }
        }

        private bool _PT = true;
        public bool PT
        {
            get { return _PT; }
            set { _PT = value; _Owner.ResetCountries(); }
        }

        private bool _RO = true;
        public bool RO
        {
            get { return _RO; }
            set { _RO = value; _Owner.ResetCountries(); }
        }

        private bool _SE = true;
        public bool SE
        {
            get { return _SE; }
            set { _SE = value; _Owner.ResetCountries(); }
        }

        private bool _SI = true;
        public bool SI
        {
            get { return _SI; }
            set { _SI = value; _Owner.ResetCountries(); }
        }

        private bool _SK = true;
        public bool SK
        {
            get { return _SK; }
            set { _SK = value; _Owner.ResetCountries(); }
        }

        /// <summary>
        /// Sets all 29 backing flags through their setters, so ResetCountries runs once per flag,
        /// 29 times in all; GR follows EL and is not set separately.
        /// </summary>
        public void EnableAll()
        {
            AT = true;
            BE = true;
            BG = true;
            CH = true;
            CY = true;
            CZ = true;
            DE = true;
            DK = true;
            EE = true;
            EL = true;
            ES = true;
            FI = true;
            FR = true;
            GB = true;
            HU = true;
            IE = true;
            IT = true;
            LT = true;
            LU = true;
            LV = true;
            MT = true;
            NL = true;
            NO = true;
            PL = true;
            PT = true;
            RO = true;
            SE = true;
            SI = true;
            SK = true;
        }

        /// <summary>
        /// Mirrors EnableAll: 29 setter calls, each followed by its own ResetCountries, and after
        /// it the indexer reads every known code as false.
        /// </summary>
        public void DisableAll()
        {
            AT = false;
            BE = false;
            BG = false;
            CH = false;
            CY = false;
            CZ = false;
            DE = false;
            DK = false;
            EE = false;
            EL = false;
            ES = false;
            FI = false;
            FR = false;
            GB = false;
            HU = false;
            IE = false;
            IT = false;
            LT = false;
            LU = false;
            LV = false;
            MT = false;
            NL = false;
            NO = false;
            PL = false;
            PT = false;
            RO = false;
            SE = false;
            SI = false;
            SK = false;
        }
    }
}
