/*
 * Static facade over the scripting-support training class. Each method unwraps field, document and
 * result wrappers to their COM objects and forwards the call, returning the engine's value where
 * there is one. Alignment arguments are cast from this layer's enum to the engine's enum.
 * ForVerifyOnly creates one shared instance on first read, and that instance's methods call a
 * separate verify-side Training class without passing arguments.
 */
using BRAROZO.X4D.ScriptingSupport.Context;
using BRAROZOTrain = BRAROZO.X4D.ScriptingSupport.Verify.Context.Training;
using System.ComponentModel;

namespace Zendelor.AddIn.DContext
{
    public static class Training
    {

        #region Private Fields
        /// <summary>
        /// Static, so all callers share one instance once it has been created. It stays null until
        /// ForVerifyOnly is first read.
        /// </summary>
        static VerifyOnly _ForVerifyOnly = null;
        #endregion

        #region Training Methods

        /// <summary>
        /// Read-only, because this class defines no setter for the anchor.
        /// </summary>
        public static string Anchor
        {
            get { return BRAROZO.X4D.ScriptingSupport.Context.Training.Anchor; }
        }

        /// <summary>
        /// The three delete methods differ in what they pass. This one sends the field and the
        /// sheet document, while the next two send only the field's derived COM object.
        /// </summary>
        public static void DeleteFieldTraining(DRID.Field field, DCore.SuperDoc SheetSuperDoc)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Training.DeleteFieldTraining(field.m_InternalDerivedCOMObject, SheetSuperDoc.m_InternalCOMObject);
        }

        public static void DeleteFieldTrainings(DRID.Field field)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Training.DeleteFieldTrainings(field.m_InternalDerivedCOMObject);
        }

        public static void DeleteAllTrainingsOfField(DRID.Field field)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Training.DeleteAllTrainingsOfField(field.m_InternalDerivedCOMObject);
        }

        public static string DeleteLeadingZeros(string value)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.DeleteLeadingZeros(value);
        }

        public static string[] GetTrainedFields(DCore.SuperDoc SuperDoc, DRID.RID Result)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.GetTrainedFields(SuperDoc.m_InternalCOMObject,
                                                                               Result.m_InternalDerivedCOMObject);
        }

        /// <summary>
        /// The two IsFieldTrained overloads return different types. This one returns a string from
        /// a field and a sheet document; the next returns a bool from a field name and an anchor.
        /// </summary>
        public static string IsFieldTrained(DRID.Field Field, bool strict1, DCore.SuperDoc SheetSuperDoc)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.IsFieldTrained(Field.m_InternalDerivedCOMObject, strict1, SheetSuperDoc.m_InternalCOMObject);
        }

        public static bool IsFieldTrained(string FieldName, string TrainingAnchor, bool Strict)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.IsFieldTrained(FieldName, TrainingAnchor, Strict);   
        }

        public static void ReloadTrainings(DCore.SuperDoc DocSuperDoc, DRID.RID Result, string TrainingAnchor)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Training.ReloadTrainings(DocSuperDoc.m_InternalCOMObject,
                                                                       Result.m_InternalDerivedCOMObject, TrainingAnchor);
        }

        /// <summary>
        /// This is a separate engine overload from the void one above. Only this one takes a
        /// ReloadMode and returns a string.
        /// </summary>
        public static string ReloadTrainings(DCore.SuperDoc DocSuperDoc, DRID.RID Result, string TrainingAnchor, Context.ETrainingReloadMode ReloadMode)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.ReloadTrainings(DocSuperDoc.m_InternalCOMObject, Result.m_InternalDerivedCOMObject, TrainingAnchor, ReloadMode);
        }

        public static void Reset(string Anchor)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Training.Reset(Anchor);
        }

        public static void ResetSuperDoc(DCore.SuperDoc DocSuperDoc)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Training.ResetSuperDoc(DocSuperDoc.m_InternalCOMObject);
        }

        /// <summary>
        /// The TrainField overloads without a field or document pass only the regexp switch and the
        /// relative field name, plus the alignment in the second form.
        /// </summary>
        public static string TrainField(bool bregexp, string RelativeField)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.TrainField(bregexp, RelativeField);
        }

        public static string TrainField(bool bregexp, string RelativeField, Context.Alignments Alignment)
        {
            // The enum cast maps by number, not by name. An Alignments value n becomes the engine
            // member whose value is n, or an unnamed value if there is none.
            return BRAROZO.X4D.ScriptingSupport.Context.Training.TrainField(bregexp, RelativeField, (DContextEngine.Alignments)Alignment);
        }

        public static string TrainField(DRID.Field field, bool bregexp, string RelativeField, DCore.SuperDoc SheetSuperDoc)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.TrainField(field.m_InternalDerivedCOMObject, bregexp, RelativeField, SheetSuperDoc.m_InternalCOMObject);
        }
        public static string TrainField(DRID.Field field, bool bregexp, string RelativeField, DCore.SuperDoc SheetSuperDoc, Context.Alignments Alignment)
        {
            return BRAROZO.X4D.ScriptingSupport.Context.Training.TrainField(field.m_InternalDerivedCOMObject, bregexp, RelativeField, SheetSuperDoc.m_InternalCOMObject, (DContextEngine.Alignments)Alignment);
        }

        #endregion

        public static VerifyOnly ForVerifyOnly
        {
            get
            {
                // Created on first read and reused afterwards, so every caller gets the same
                // object.
                if (_ForVerifyOnly == null)
                {
                    _ForVerifyOnly = new VerifyOnly();
                }
                return _ForVerifyOnly;
            }
        }

        /// <summary>
        /// Hidden from editor completion. Its instance methods hold no state and take no arguments;
        /// each one forwards to the verify-side Training class.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public class VerifyOnly
        {
            public void DeleteFieldTraining()
            {
                BRAROZOTrain.DeleteFieldTraining();
            }
            public void DeleteFieldTrainings()
            {
                BRAROZOTrain.DeleteFieldTrainings();
            }
            public void ReloadTrainings()
            {
                BRAROZOTrain.ReloadTrainings();
            }
        }
    }
}
