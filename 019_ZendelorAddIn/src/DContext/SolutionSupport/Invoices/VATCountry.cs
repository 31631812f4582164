using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DContext.SolutionSupport.Invoices
{
    /// <summary>
    /// Bestimmt parametrisch, ob ausschließlich Belege abgearbeitet werden sollen, deren Postadresse in bestimmten Ländern liegt.
    /// </summary>
    public class VATCountry
    {
        private DContextEngine.SolutionSupport.Invoices.VATCountry _VATCountry;

        internal VATCountry(DContextEngine.SolutionSupport.Invoices.VATCountry vatCountry)
        {
            // Holds the engine object by reference; setters change the engine's country settings
            // directly.
            _VATCountry = vatCountry;
        }

        /// <summary>
        /// Gets or sets the verification setting by using the ISO-2 country code (case-insensitive).
        /// </summary>
        /// <value>
        /// <c>true</c> if the country board should be used for validation otherwise, or if passed country code was invalid or unknown, <c>false</c>.
        /// </value>
        public bool this[string CountryCode]
        {
            // Unknown or invalid codes read as false according to the documented behaviour.
            get { return _VATCountry[CountryCode]; }
            set { _VATCountry[CountryCode] = value; }
        }

        /// <summary>
        /// O  sterreich
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool AT
        {
            get { return _VATCountry.AT; }
            set { _VATCountry.AT = value; }
        }
        /// <summary>
        /// Belgien
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool BE
        {
            get { return _VATCountry.BE; }
            set { _VATCountry.BE = value; }
        }
        /// <summary>
        /// Bulgarien
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool BG
        {
            get { return _VATCountry.BG; }
            set { _VATCountry.BG = value; }
        }
        /// <summary>
        /// Schweiz
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool CH
        {
            get { return _VATCountry.CH; }
            set { _VATCountry.CH = value; }
        }
        /// <summary>
        /// Zypern
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool CY
        {
            get { return _VATCountry.CY; }
            set { _VATCountry.CY = value; }
        }
        /// <summary>
        /// Czech Republic
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool CZ
        {
            get { return _VATCountry.CZ; }
            set { _VATCountry.CZ = value; }
        }
        /// <summary>
        /// Deutschland
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool DE
        {
            get { return _VATCountry.DE; }
            set { _VATCountry.DE = value; }
        }
        /// <summary>
        /// Dnemark
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool DK
        {
            get { return _VATCountry.DK; }
            set { _VATCountry.DK = value; }
        }
        /// <summary>
        /// Estland
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool EE
        {
            get { return _VATCountry.EE; }
            set { _VATCountry.EE = value; }
        }
        /// <summary>
        /// Griechenland
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool EL
        {
            // EL and GR are separate properties; setting one does not change the other here.
            get { return _VATCountry.EL; }
            set { _VATCountry.EL = value; }
        }
        /// <summary>
        /// Spanien
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool ES
        {
            get { return _VATCountry.ES; }
            set { _VATCountry.ES = value; }
        }
        /// <summary>
        /// Finnland
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool FI
        {
            get { return _VATCountry.FI; }
            set { _VATCountry.FI = value; }
        }
        /// <summary>
        /// Frankreich
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool FR
        {
            get { return _VATCountry.FR; }
            set { _VATCountry.FR = value; }
        }
        /// <summary>
        /// Grobritannien
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool GB
        {
            get { return _VATCountry.GB; }
            set { _VATCountry.GB = value; }
        }
        /// <summary>
        /// Griechenland
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool GR
        {
            // Separate from EL; both are forwarded to their own engine properties.
            get { return _VATCountry.GR; }
            set { _VATCountry.GR = value; }
        }
        /// <summary>
        /// Ungarn
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool HU
        {
            get { return _VATCountry.HU; }
            set { _VATCountry.HU = value; }
        }
        /// <summary>
        /// Irland
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool IE
        {
            get { return _VATCountry.IE; }
            set { _VATCountry.IE = value; }
        }
        /// <summary>
        /// Italien
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool IT
        {
            get { return _VATCountry.IT; }
            set { _VATCountry.IT = value; }
        }
        /// <summary>
        /// Litauen
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool LT
        {
            get { return _VATCountry.LT; }
            set { _VATCountry.LT = value; }
        }
        /// <summary>
        /// Luxemburg
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool LU
        {
            get { return _VATCountry.LU; }
            set { _VATCountry.LU = value; }
        }
        /// <summary>
        /// Lettland
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool LV
        {
            get { return _VATCountry.LV; }
            set { _VATCountry.LV = value; }
        }
        /// <summary>
        /// Malta
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool MT
        {
            get { return _VATCountry.MT; }
            set { _VATCountry.MT = value; }
        }
        /// <summary>
        /// Niederlande
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool NL
        {
            get { return _VATCountry.NL; }
            set { _VATCountry.NL = value; }
        }
        /// <summary>
        /// Norwegen
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool NO
        {
            get { return _VATCountry.NO; }
            set { _VATCountry.NO = value; }
        }
        /// <summary>
        /// Polen
        /// </summary>
        /// <value><c>true</c> wenn das Prken der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool PL
        {
            get { return _VATCountry.PL; }
            set { _VATCountry.PL = value; }
        }
        /// <summary>
        /// Portugal
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool PT
        {
            get { return _VATCountry.PT; }
            set { _VATCountry.PT = value; }
        }
        /// <summary>
        /// Rumänien
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool RO
        {
            get { return _VATCountry.RO; }
            set { _VATCountry.RO = value; }
        }
        /// <summary>
        /// Schweden
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool SE
        {
            get { return _VATCountry.SE; }
            set { _VATCountry.SE = value; }
        }
        /// <summary>
        /// Slowenien 
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool SI
        {
            get { return _VATCountry.SI; }
            set { _VATCountry.SI = value; }
        }
        /// <summary>
        /// Slowakei
        /// </summary>
        /// <value><c>true</c> wenn das Prfen der UstId-Nummer fuer dieses Land aktiv ist, anderenfalls <c>false</c>.</value>
        public bool SK
        {
            get { return _VATCountry.SK; }
            set { _VATCountry.SK = value; }
        }


        /// <summary>
        /// Setzt die VATCountry-Eigenschaft fuer jedes Land auf 'false'.
        /// </summary>
        public void DisableAll()
        {
            // Affects every country property of the shared engine object at once.
            _VATCountry.DisableAll();
        }

        /// <summary>
        /// Setzt die VATCountry-Eigenschaft fuer jedes Land auf 'true'.
        /// </summary>
        public void EnableAll()
        {
            _VATCountry.EnableAll();
        }

    }

    /// <summary>
    /// Stellt Methoden zur Verfuegung, um nach einer Umsatzsteuer-Identifikationsnummer zu suchen
    /// </summary>
    public class VATIdFinder
    {
        internal DContextEngine.SolutionSupport.Invoices.VATIdFinder m_InternalCOMObject;

        internal VATIdFinder(DContextEngine.SolutionSupport.Invoices.VATIdFinder vatIdFinder)
        {
            m_InternalCOMObject = vatIdFinder;
        }

        /// <summary>
        /// Gibt die Liste der optionalen Ländercodes zurück.
        /// </summary>
        public HashSet<string> OptionalCountryCodes
        {
            get
            {
                // Live set of the engine; changes apply to later searches.
                return this.m_InternalCOMObject.OptionalCountryCodes;
            }
        }

        /// <summary>
        /// Die Einstellungen bezüglich der Iso-2-codierten Länder
        /// </summary>
        /// <returns></returns>
        public VATCountry VATCountries
        {
            get
            {
                // A new wrapper per read, but all wrappers act on the same engine settings object.
                return new VATCountry(this.m_InternalCOMObject.VATCountries);
            }
        }

        /// <summary>
        /// Ermittelt mögliche Umsatzsteuer-Identifikationsnummern auf dem gegebenen Dokument.
        /// </summary>
        /// <param name="SuperDoc">Das Dokument..</param>
        /// <returns>Die gefundenen Treffer.</returns>
        public List<IRecoItem> DoSearch(Zendelor.AddIn.DCore.SuperDoc SuperDoc)
        {
            // No null checks: a null SuperDoc or a null item list from the engine throws here,
            // unlike IBANFinder.DoSearch.
            List<DContextEngine.Finders.IRecoItem> items = this.m_InternalCOMObject.DoSearch(SuperDoc.m_InternalCOMObject);
            // Copied into a new list so callers get proxy items, not engine items.
            List<IRecoItem> list = new List<IRecoItem>();
            foreach (var item in items)
            {
                list.Add(new RecoItem(item));
            }
            return list;
        }

        /// <summary>
        /// Prueft ob der uebergebene String eine zulaessige Umsatzsteuer-Identifikationsnummer beinhaltet.
        /// </summary>
        /// <param name="VatCandidate">Der uebergebene String der zu pruefende String.</param>
        /// <remarks>
        /// Enthaelt der uebergebene String lediglich die Prefixe 'HR' oder 'BUS-NO' werden diese in den zurueckgegebenen Wert uebernommen, 
        /// sofern die restlichen Vorgaben fuer eine valide Nummer erfuellt sind.
        /// </remarks>
        public bool Check(ref string VatCandidate)
        {
            // The candidate may be rewritten, for example keeping an 'HR' or 'BUS-NO' prefix, so
            // read it back after the call.
            return this.m_InternalCOMObject.Check(ref VatCandidate);
        }

    }

    /// <summary>
    /// Stellt Methoden zur Verfuegung, um das Belegende eines Dokumentes zu finden.
    /// </summary>
    public class Footer
    {
        internal DContextEngine.Finders.Footer m_InternalCOMObject;

        internal Footer()
        {
            m_InternalCOMObject = new DContextEngine.Finders.Footer();
        }

        /// <summary>
        /// Ermittelt die Seite, auf der sich der Belegendebereich befindet sowie die Koordinaten des Belegendebereichs.
        /// </summary>
        /// <param name="InputResult">Ein Result: das Ergebnis der OCR durch den Server.</param>
        /// <param name="CfgInp">DGraph-Objekt: mögliche Konfiguration von z. B. Abständen.</param>
        /// <param name="SuperDoc">Das Dokument.</param>
        /// <returns>Das neue Result, das nach Ausführung der Funktion mögliche Footer-Information erhält.</returns>
        public Zendelor.AddIn.DRID.RID DoSearch(Zendelor.AddIn.DRID.RID InputResult, Zendelor.AddIn.LibDGraph2.DGraph CfgInp,
            Zendelor.AddIn.DCore.SuperDoc SuperDoc)
        {
            return new Zendelor.AddIn.DRID.RID(this.m_InternalCOMObject.DoSearch(InputResult == null ? null : InputResult.m_InternalDerivedCOMObject,
                CfgInp == null ? null : CfgInp.m_InternalCOMObject,
                SuperDoc == null ? null : SuperDoc.m_InternalCOMObject));
        }

        /// <summary>
        /// Legt einen eingeschraenkten Footer-Modus global fuer die Instanz fest.
        /// </summary>
        /// <remarks>
        /// mode == 0 für beide Seiten
        /// mode == 1 für nur unten
        /// Jede andere Zahl für "keinen" Modus
        /// </remarks>
        public static ESearchMode SearchMode
        {
            // The int is cast without a range check; values other than -1, 0 or 1 come back as
            // undefined enum values.
            get { return (ESearchMode)DContextEngine.Finders.Footer.SearchMode; }
            // Static: the mode is global for all Footer instances despite being set through one.
            set { DContextEngine.Finders.Footer.SearchMode = (int)value; }
        }

        /// <summary>
        /// Specifies the searching mode for the class Footer.
        /// </summary>
        public enum ESearchMode
        {
            /// <summary>
            /// No searching for the footer-area is enabled. This value should not be used.
            /// </summary>
            Disabled = -1,
            /// <summary>
            /// Searching for the footer-area above and below is enabled. This is standard case.
            /// </summary>
            AboveAndBelow = 0,
            /// <summary>
            /// Searching only for the footer-area below is enabled.
            /// </summary>
            Below = 1
        }
    }

    /// <summary>
    /// Class for finding IBANs on a page.
    /// </summary>
    public class IBANFinder
    {
        internal DContextEngine.SolutionSupport.Invoices.IBANFinder m_InternalCOMObject;

        internal IBANFinder()
        {
            m_InternalCOMObject = new DContextEngine.SolutionSupport.Invoices.IBANFinder();
        }

        /// <summary>
        /// Specifies the method for initiating a SF2.0 search for the IBAN field.
        /// </summary>
        /// <param name="SuperDoc">Super document containing the 'current' page and OCR..</param>
        public List<IRecoItem> DoSearch(Zendelor.AddIn.DCore.SuperDoc SuperDoc)
        {
            // Null document is forwarded as null.
            List<DContextEngine.Finders.IRecoItem> result = this.m_InternalCOMObject.DoSearch(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject);
            // A null engine result stays null; an empty list stays an empty list.
            if (result == null)
                return null;
            return result.ConvertAll<IRecoItem>(this.ConvertToProxyRecoItem);
        }

        /// <summary>
        /// Validates a table cell for being a VALID IBAN candidate.
        /// </summary>
        /// <param name="Candidate">The candidate string.</param>
        /// <param name="FormattedIBAN">The output formatted IBAN if the candidate is valid (otherwise not modified).</param>
        /// <returns><c>true</c> if the IBAN is structurally valid; otherwise, <c>false</c>.</returns>
        public bool ValidateIBAN(string Candidate, out string FormattedIBAN)
        {
            // FormattedIBAN is only meaningful when this returns true.
            return this.m_InternalCOMObject.ValidateIBAN(Candidate, out FormattedIBAN);
        }

        private IRecoItem ConvertToProxyRecoItem(DContextEngine.Finders.IRecoItem recoItem)
        {
            return new RecoItem(recoItem);
        }
    }

}
