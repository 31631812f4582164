/*
 * Wraps the XClassify classifier for callers that pass DCore objects as raw COM pointers. Each
 * classify method rejects a zero pointer, releases one reference on it, turns it into a DCore
 * interface through Marshal.GetObjectForIUnknown and forwards it to the classifier. The Ex
 * variants flatten the classifier's match list into strings that join class name, confidence and
 * engine name with a fixed separator. Dispose disposes the classifier and clears the field, after
 * which calls that reach the classifier throw NullReferenceException.
 */
using System;
using Zendelor.DCore.Interop;
using System.Runtime.InteropServices;
using System.Collections.Generic;

namespace Zendelor.AddIn
{
    namespace XClassify
    {
        /// <summary>
        /// Holds a VSTA classifier and exposes pointer-based classify calls for documents and
        /// sheets.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(false), CLSCompliant(true)]
        public class Classifier
        {
            #region Member Variablen

            internal Zendelor.XClassify.VSTA.Classifier m_InternalCOMObject;
            #endregion


            #region Konstruktoren
            [CLSCompliant(false)]
            public Classifier(Zendelor.XClassify.VSTA.Classifier value)
            {
                
                m_InternalCOMObject = value;
            }

            #endregion


            /// <summary>
            /// Calling Dispose twice throws NullReferenceException, because the field is already
            /// null on the second call.
            /// </summary>
            public void Dispose()
            {
                this.m_InternalCOMObject.Dispose();
                m_InternalCOMObject = null;
            }

            /// <summary>
            /// A zero pointer throws InvalidComObjectException before anything is released. One
            /// reference is released before the pointer is wrapped, while the runtime wrapper from
            /// GetObjectForIUnknown holds its own reference. So the caller's reference is consumed
            /// here, and the caller should not release it again. A pointer to an object that is not
            /// a DCore Controller fails the cast with InvalidCastException.
            /// </summary>
            internal void Initialize(IntPtr coreController)
            {
                if (coreController == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                
                Marshal.Release(coreController);               
                var core = (Zendelor.DCore.Interop.Controller)Marshal.GetObjectForIUnknown(coreController);


                this.m_InternalCOMObject.Initialize(core);
            }

            /// <summary>
            /// Copies the classifier's class names into a new array. An empty list gives an empty
            /// array, and a null result makes the List constructor throw ArgumentNullException.
            /// </summary>
            public string[] GetClassList()
            {
                var converted = new List<string>(m_InternalCOMObject.GetClassList());
                return converted.ToArray();
            }


            /// <summary>
            /// Uses the same check, release and wrap steps as Initialize, but with a DCore
            /// SuperDoc. The classifier's string is returned as is.
            /// </summary>
            public string ClassifyDocumentByFingerprints(IntPtr sdDoc)
            {
                if (sdDoc == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdDoc);
                var doc = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(sdDoc);
                return m_InternalCOMObject.ClassifyDocumentByFingerprints(doc);
            }
            /// <summary>
            /// Sheet counterpart of ClassifyDocumentByFingerprints, with identical pointer
            /// handling.
            /// </summary>
            public string ClassifySheetByFingerprints(IntPtr sdSheet)
            {
                if (sdSheet == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdSheet);
                var sheet = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(sdSheet);
                return m_InternalCOMObject.ClassifySheetByFingerprints(sheet);
            }

            /// <summary>
            /// Freetext counterpart of ClassifyDocumentByFingerprints, with identical pointer
            /// handling.
            /// </summary>
            public string ClassifyDocumentByFreetext(IntPtr sdDoc)
            {
                if (sdDoc == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdDoc);
                var doc = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(sdDoc);
                return m_InternalCOMObject.ClassifyDocumentByFreetext(doc);
            }
            public string ClassifySheetByFreetext(IntPtr sdSheet)
            {
                if (sdSheet == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdSheet);
                var sheet = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(sdSheet);
                return m_InternalCOMObject.ClassifySheetByFreetext(sheet);
            }

            /// <summary>
            /// Returns one string per match, in the classifier's order, packed by
            /// ConvertResultToMatchTemList.
            /// </summary>
            public string[] ClassifyDocumentByFingerprintsEx(IntPtr sdDoc)
            {
                if (sdDoc == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdDoc);
                var doc = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(sdDoc);
                return ConvertResultToMatchTemList(m_InternalCOMObject.ClassifyDocumentByFingerprintsEx(doc));
            }
            public string[] ClassifySheetByFingerprintsEx(IntPtr sdSheet)
            {
                if (sdSheet == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdSheet);
                var sheet = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(sdSheet);
                return ConvertResultToMatchTemList(m_InternalCOMObject.ClassifySheetByFingerprintsEx(sheet));
            }

            public string[] ClassifyDocumentByFreetextEx(IntPtr sdDoc)
            {
                if (sdDoc == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdDoc);
                var doc = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(sdDoc);
                return ConvertResultToMatchTemList(m_InternalCOMObject.ClassifyDocumentByFreetextEx(doc));
            }
            public string[] ClassifySheetByFreetextEx(IntPtr sdSheet)
            {
                if (sdSheet == IntPtr.Zero)
                {
                    throw new InvalidComObjectException();
                }
                Marshal.Release(sdSheet);
                // Uses the SuperDoc brought in by the using directive, the same DCore type the
                // other methods name in full.
                var sheet = (SuperDoc)Marshal.GetObjectForIUnknown(sdSheet);
                return ConvertResultToMatchTemList(m_InternalCOMObject.ClassifySheetByFreetextEx(sheet));
            }

            /// <summary>
            /// Joins each match's ClassName, Confidence and EngineName with "#@!!@#" between them.
            /// For example, class Letter with confidence 0.5 and engine A gives
            /// "Letter#@!!@#0.5#@!!@#A". Confidence is formatted with the current culture, so the
            /// decimal mark may be a comma. An empty list yields an empty array, and a null list
            /// throws NullReferenceException in the foreach.
            /// </summary>
            private string[] ConvertResultToMatchTemList(List<Zendelor.XClassify.VSTA.MatchItem> res)
            {
                var resList = new List<string>();
                foreach (var item in res)
                {
                    resList.Add(item.ClassName + "#@!!@#" + item.Confidence + "#@!!@#" + item.EngineName);
                }
                return resList.ToArray();
            }

            
        }

        /// <summary>
        /// Read-only view of one classifier match, holding the same three values that
        /// ConvertResultToMatchTemList packs into a string.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(false), CLSCompliant(true)]
        public class MatchItem
        {
            #region Member Variablen

            internal Zendelor.XClassify.VSTA.MatchItem m_InternalCOMObject;
            #endregion


            #region Konstruktoren
            [CLSCompliant(false)]
            public MatchItem(Zendelor.XClassify.VSTA.MatchItem value)
            {
                
                m_InternalCOMObject = value;
            }

            #endregion


            public string ClassName
            {
                get { return m_InternalCOMObject.ClassName; }
            }
            
            public double Confidence
            {
                get { return m_InternalCOMObject.Confidence; }
            }
            
            public string EngineName
            {
                get { return m_InternalCOMObject.EngineName; }

            }

        }
    }
}
