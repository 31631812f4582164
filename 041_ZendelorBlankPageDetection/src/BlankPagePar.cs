using System;

namespace Zendelor.BlankPageDetection
{
    /// <summary>
    /// Parameter für BlankPageTest
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [Serializable]
    public class BlankPagePar
    {
        public int id { get { return _id; } set { _id = value; } }
        public string name { get { return _name; } set { _name = value; } }
        public bool enabled { get { return _enabled; } set { _enabled = value; } }
        /// <summary>
        /// Maske gepackt TiffG4
        /// </summary>
        public byte[] maskTiffG4 { get { return _maskTiffG4;} set { _maskTiffG4 = value; } }
        /// <summary>
        /// Schwelle für Leerseitenerkennung (max. zulässiger Schwarzanteil in Prozent)
        /// </summary>
        public decimal threshold { get { return _threshold; } set { _threshold = value; } }
        /// <summary>
        /// Luminance von Pixel ab dem als schwarz angenommen wird
        /// </summary>
        public byte luminanceThreshold { get { return _luminanceThreshold; } set { _luminanceThreshold = value; } }
        /// <summary>
        /// Auszählverfahren
        /// </summary>
        public DetectionMethod method { get { return _method; } set { _method = value; } }
        /// <summary>
        /// Gleiche Geometrie
        /// </summary>
        public DetectionGeometry detectionGeometry
        {
            get { return _detectionGeometry; }
            set { _detectionGeometry = value; }
        }

        /// <summary>
        /// A value of -1 means no id has been assigned yet; GetDisplayName then shows "-1" when the
        /// name is empty.
        /// </summary>
        private int _id = -1;
        private string _name = "";
        private bool _enabled = true;
        private byte[] _maskTiffG4;
        /// <summary>
        /// Percentage of dark pixels up to which a page still counts as blank; the engine compares
        /// with &lt;=, so exactly 5.00 is blank.
        /// </summary>
        private decimal _threshold = 5.00M;
        /// <summary>
        /// Pixels at or past this luminance are counted as dark; 128 sits mid-range of a byte.
        /// </summary>
        private byte _luminanceThreshold = 128; // mittel
        private DetectionMethod _method = DetectionMethod.IgnoreMaskedPixel;
        private DetectionGeometry _detectionGeometry = DetectionGeometry.ApplyOnlyOnSameGeometry;

        /// <summary>
        /// Gibt den Namen bzw. ID der BlankPage zurück
        /// </summary>
        /// <returns></returns>
        public string GetDisplayName()
        {
            // A null or empty name falls back to the id, so the display text is never empty.
            if (name != null && name.Length > 0)
            {
                return name;
            }
            return id.ToString();
        }
    }
}
