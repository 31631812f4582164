/*
 * Exposes blank page detection to COM: a caller sets a binary configuration and an image, then
 * IsBlankPage asks one BPDEngine per enabled definition. Setting either input clears the cached
 * answer, and a new configuration also drops the engine list so it is rebuilt lazily on the next
 * query. The input image is owned here and disposed when replaced, while engines receive a
 * reference to it before every evaluation.
 */
namespace Zendelor.BlankPageDetection
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.IO;
    using System.Runtime.InteropServices;


    /// <summary>
    /// Blank Page Detection
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [ProgId("Zendelor.BlankPageDetection")]
    [Guid("2F0C217F-B715-4fe7-9EC0-F6FF34F7DECD")]
    public class BlankPageDetection : IBlankPageDetection
    {
        #region Protected/private members

        private BlankPagesPar _blankPagesPar;
        private Bitmap _inputImage;
        /// <summary>
        /// Built lazily by GetEngineList and kept across images, so each engine's decoded mask is
        /// reused until the configuration changes.
        /// </summary>
        private List<BPDEngine> _engineList;
        /// <summary>
        /// _calculated and _isBlankPage cache the last IsBlankPage answer; every setter clears them
        /// through ResetResults.
        /// </summary>
        private bool _calculated;
        private bool _isBlankPage;

        private void ResetResults()
        {
            _calculated = false;
            _isBlankPage = false;
        }
        #endregion Protected/private members

        // IBlankPageDetection
        void IBlankPageDetection.SetConfiguration(object arrayConfig)
        {
            byte[] byteArray = arrayConfig as byte[];
            MemoryStream stream = new MemoryStream(byteArray);
            _blankPagesPar = new BlankPagesPar();
            _blankPagesPar.Deserialize(stream);
            // Dropping the engines forces GetEngineList to rebuild them from the new definitions;
            // the current input image is kept.
            _engineList = null;

            // Reset latest results
            ResetResults();
        }

        void IBlankPageDetection.SetImageFile(string fileName)
        {
            // The new bitmap is created before the old one is disposed, so a file that fails to
            // load leaves the previous image in place.
            Bitmap newImage = new Bitmap(fileName);
            if (_inputImage != null)
            {
                _inputImage.Dispose();
            }
            _inputImage = newImage;

            // Reset latest results
            ResetResults();
        }

        void IBlankPageDetection.SetImage(object arrayImage)
        {
            // Normal byte[] array seems not to work. It gives an System.Runtime.InteropServices.COMException -> "Unknown error (0x80004005 (E_FAIL))"
            byte[] byteArray = arrayImage as byte[];

            // The as cast yields null for any value that is not a byte array, which is rejected
            // here with an argument error.
            if (byteArray == null)
            {
                throw new ArgumentException("Array of bytes expected", "arrayImage");
            }

            if (byteArray.Length == 0)
            {
                throw new ArgumentException("A non-empty array of bytes as image expected", "arrayImage");
            }
            MemoryStream stream = new MemoryStream(byteArray);
            Bitmap newImage = new Bitmap(stream);
            if (_inputImage != null)
            {
                _inputImage.Dispose();
            }
            _inputImage = newImage;

            // Reset latest results
            ResetResults();
        }

        bool IBlankPageDetection.NoBlankPagesDefined()
        {
            if (_blankPagesPar == null)
            {
                throw new Exception("Invalid Blank Page Detection parameters.");
            }

            // Returns true both for an empty list and for one whose definitions are all disabled.
            foreach (BlankPagePar p in _blankPagesPar.blankPageParList)
            {
                if (p.enabled == true)
                {
                    return false;
                }
            }

            return true;
        }

        bool IBlankPageDetection.IsBlankPage()
        {
            // Return results if already calculated
            if (_calculated == true)
            {
                return _isBlankPage;
            }

            // Get a list of engines
            List<BPDEngine> engineList = GetEngineList();
            if (engineList == null)
            {
                throw new Exception("Invalid Blank Page Detection engines.");
            }

            if (_inputImage == null)
            {
                throw new Exception("Invalid input image.");
            }

            // Setup input image for all engines
            foreach (BPDEngine e in engineList)
            {
                // Setting the image on each engine also resets its cached result, so engines reuse
                // their masks but never an answer from an earlier image.
                e.SetImage(_inputImage);
            }

            // With no enabled definitions the loop does not run and the page counts as not blank.
            _isBlankPage = false;

            // Ask each engine
            foreach (BPDEngine e in engineList)
            {
                // The result is an OR in list order; e.g. with enabled definitions B and C, if B
                // reports blank, C is never evaluated.
                _isBlankPage = e.IsBlankPage();

                // We stop at the first positive result
                if (_isBlankPage == true)
                {
                    break;
                }
            }

            _calculated = true;

            return _isBlankPage;
        }

        // Returns a list of enabled engines from the Blank Page Parameters
        private List<BPDEngine> GetEngineList()
        {
            // Return the list if already created
            if (_engineList != null)
            {
                return _engineList;
            }

            if (_blankPagesPar == null)
            {
                throw new Exception("Invalid Blank Page Detection parameters.");
            }

            // Create again for this configuration
            _engineList = new List<BPDEngine>();

            // Disabled definitions get no engine, so the list may be empty; its order follows the
            // configuration list and sets the order engines are asked in.
            foreach (BlankPagePar p in _blankPagesPar.blankPageParList)
            {
                // Only create engines for enabled definitions
                if (p.enabled == false)
                {
                    continue;
                }
                BPDEngine engine = new BPDEngine();
                // Add to the list
                _engineList.Add(engine);

                // Provide the engine with the parameters
                engine.SetBlankPagePar(p);
            }

            return _engineList;
        }
    }
}
