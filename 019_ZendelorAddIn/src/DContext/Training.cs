using System;

using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCore;
using BRAROZO.X4D.Context;

namespace Zendelor.AddIn.DContext
{

    /// <summary>
    /// Bietet Methoden an, um mit Trainings verschiedenster Art umzugehen.
    /// </summary>
    /// <remarks>
    /// Zusätzlich stellt diese Klasse Funktionen bereit, um nicht-mehr-gültige Trainings ausfindig zu machen, im RID <see cref="T:Zendelor.AddIn.DRID.RID">RID</see> festzuhalten
    /// bzw. aus diesem zu löschen oder Felder aus diesem zu extrahieren.
    /// </remarks>
    public static class Training
    {

        #region Properties ...
        /// <summary>
        /// Gibt die ID des bekannten Trainingsankers zurück.
        /// </summary>
        public static string Anchor
        {
            // Read on every access; the value is not cached here.
            get { return DContextEngine.Training.Anchor; }
        }
        #endregion

        #region Methods ...
        /// <summary>
        /// Löscht bei der Training des gegebenen Feldes die Musterdatei und die Trainingsdatei für ein Trainingsszenario, das ein Muster eines Feldcharakters einer Spalte einer Tabelle benutzt.
        /// </summary>
        /// <param name="field"></param>
        /// <param name="SheetSuperDoc"></param>
        public static void DeleteFieldTraining(Zendelor.AddIn.DRID.Field field, Zendelor.AddIn.DCore.SuperDoc SheetSuperDoc)
        {
            // Null arguments are passed on as null; no check is made here.
            DContextEngine.Training.DeleteFieldTraining(field == null ? null : field.m_InternalDerivedCOMObject, SheetSuperDoc == null ? null : SheetSuperDoc.m_InternalCOMObject);
        }

        /// <summary>
        /// Löscht bei der Trainings des gegebenen Feldes die Musterdatei und die Trainingsdatei für ein Trainingsszenario, das ein Muster eines Feldes einer Spalte einer Tabelle benutzt.
        /// </summary>
        /// <param name="field"></param>
        public static void DeleteFieldTrainings(Zendelor.AddIn.DRID.Field field)
        {
            DContextEngine.Training.DeleteFieldTrainings(field == null ? null : field.m_InternalDerivedCOMObject);
        }

        /// <summary>
        /// Löscht bei der Trainings des gegebenen Feldes die Musterdatei, die Trainingsdatei für ein Trainingsszenario, das ein Muster eines Feldcharakter einer Spalte einer Tabelle benutzt
        /// und die Trainingsdateien für ein Trainingsszenario.
        /// </summary>
        /// <param name="field"></param>
        public static void DeleteAllTrainingsOfField(Zendelor.AddIn.DRID.Field field)
        {
            DContextEngine.Training.DeleteAllTrainingsOfField(field == null ? null : field.m_InternalDerivedCOMObject);
        }

        /// <summary>
        /// Entfernt alle führenden Nullen aus einer Reihe von Ziffern.
        /// </summary>
        /// <param name="value">Numerische Eingabe.</param>
        public static string DeleteLeadingZeros(string value)
        {
            return DContextEngine.Training.DeleteLeadingZeros(value);
        }

        /// <summary>
        /// Durchsucht im gegebenen Ergebnis und den Seiten (in diesem Index) im gegebenen Dokument nach den trainierten Feldern.
        /// </summary>
        /// <param name="SuperDoc">Das Dokument</param>
        /// <param name="Result">Das Ergebnis</param>
        public static string[] GetTrainedFields(Zendelor.AddIn.DCore.SuperDoc SuperDoc, Zendelor.AddIn.DRID.RID Result)
        {
            return DContextEngine.Training.GetTrainedFields(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject, Result == null ? null : Result.m_InternalDerivedCOMObject);
        }

        /// <summary>
        /// Prüft fuer einen bestimmten Wert aus dem leeren Feld, ob Sie trainiert wurden (basierend auf Existenz von Muster-und Trainingsdateien).
        /// </summary>
        /// <param name="Field">Das Feld</param>
        /// <param name="strict1">Matching strikt</param>
        /// <param name="SheetSuperDoc">Das Dokument</param>
        public static string IsFieldTrained(Zendelor.AddIn.DRID.Field Field, bool strict1, Zendelor.AddIn.DCore.SuperDoc SheetSuperDoc)
        {
            return DContextEngine.Training.IsFieldTrained(Field == null ? null : Field.m_InternalDerivedCOMObject, strict1, SheetSuperDoc == null ? null : SheetSuperDoc.m_InternalCOMObject);
        }

        /// <summary>
        /// Prüft für einen bestimmten Wert ob Trainings verfügbar sind (Vorhandensein von Muster-und Trainingsdateien).
        /// </summary>
        /// <param name="FieldName">Name des Feldes</param>
        /// <param name="TrainingAnchor">Die Trainings-ID</param>
        /// <param name="Strict">Matching strikt</param>
        public static bool IsFieldTrained(String FieldName, String TrainingAnchor, bool Strict)
        {
            return DContextEngine.Training.IsFieldTrained(FieldName, TrainingAnchor, Strict);
        }

        /// <summary>
        /// Liest die Trainingsdateien zum nachträglichen Zufügen neuer Trainings.
        /// </summary>
        /// <param name="DocSuperDoc">Das Dokument</param>
        /// <param name="Result">Das Ergebnis</param>
        /// <param name="TrainingAnchor">Die Trainings-ID</param>
        public static void ReloadTrainings(Zendelor.AddIn.DCore.SuperDoc DocSuperDoc, Zendelor.AddIn.DRID.RID Result, string TrainingAnchor)
        {
            DContextEngine.Training.ReloadTrainings(DocSuperDoc == null ? null : DocSuperDoc.m_InternalCOMObject, Result == null ? null : Result.m_InternalDerivedCOMObject, TrainingAnchor);
        }

        /// <summary>
        /// Liest die Trainingsdateien zum nachträglichen Zufügen neuer Trainings.
        /// </summary>
        /// <param name="DocSuperDoc">Das Dokument</param>
        /// <param name="Result">Das Ergebnis</param>
        /// <param name="TrainingAnchor">Die Trainings-ID</param>
        /// <param name="ReloadMode">Der Modus (<see cref="ETrainingReloadMode">ETrainingReloadMode</see>)</param>
        public static string ReloadTrainings(Zendelor.AddIn.DCore.SuperDoc DocSuperDoc, Zendelor.AddIn.DRID.RID Result, string TrainingAnchor, Context.ETrainingReloadMode ReloadMode)
        {
            return DContextEngine.Training.ReloadTrainings(DocSuperDoc == null ? null : DocSuperDoc.m_InternalCOMObject, Result == null ? null : Result.m_InternalDerivedCOMObject, TrainingAnchor, (DContextEngine.Context.ETrainingReloadMode)ReloadMode);
        }

        /// <summary>
        /// Setzt die bereits geladenen Trainings zurück.
        /// </summary>
        /// <param name="Anchor">Der Ankername</param>
        public static void Reset(String Anchor)
        {
            DContextEngine.Training.Reset(Anchor);
        }

        /// <summary>
        /// Setzt die bereits geladenen Trainings für ein bestimmtes Dokument zurück.
        /// </summary>
        /// <param name="DocSuperDoc">Das Superdoc</param>
        public static void ResetSuperDoc(Zendelor.AddIn.DCore.SuperDoc DocSuperDoc)
        {
            DContextEngine.Training.ResetSuperDoc(DocSuperDoc == null ? null : DocSuperDoc.m_InternalCOMObject);
        }

        /// <summary>
        /// Ruft das Trainings-Skript für ein bestimmtes Feld auf, übergibt das aktive Feld und einen bestimmten Ausrichtungsparameter.
        /// </summary>
        /// <param name="bregexp">Normalerweise true, außer bei einem schwierigen Feld wie einer Matrix</param>
        /// <param name="RelativeField">Feldname, in Bezug zu einem anderen Feld, für das das Dokument bereits trainiert wurde.</param>
        public static string TrainField(bool bregexp, String RelativeField)
        {
            return DContextEngine.Training.TrainField(bregexp, RelativeField);
        }

        /// <summary>
        /// Ruft das Trainings-Skript für ein bestimmtes Feld auf, übergibt das aktive Feld und einen bestimmten Ausrichtungsparameter.
        /// </summary>
        /// <param name="bregexp">Normalerweise = true, außer bei einem schwierigen Feld wie einer Matrix</param>
        /// <param name="RelativeField">Feldname, in Bezug zu einem anderen Feld, für das das Dokument bereits trainiert wurde</param>
        /// <param name="Alignment">Ein bestimmter Ausrichtungsparameter (<see cref="Alignments">Alignments</see>)</param>
        public static string TrainField(bool bregexp, String RelativeField, Context.Alignments Alignment)
        {
            return DContextEngine.Training.TrainField(bregexp, RelativeField, (DContextEngine.Alignments)Alignment);
        }

        /// <summary>
        /// Ruft das Trainings-Skript für ein bestimmtes Feld auf, übergibt das aktive Feld und einen bestimmten Ausrichtungsparameter.
        /// </summary>
        /// <param name="field">Angegebenes Feld zur Trainierung</param>
        /// <param name="bregexp">True, falls Originalwort verwendet wird, andernfalls False</param>
        /// <param name="RelativeField">Name des Feldes, relativ zu dem auch bereits trainiertem anderen Feld trainiert wird.</param>
        /// <param name="SheetSuperDoc">Blatt-SuperDoc bzw. Dokument, in welchem Training ausgeführt werden soll.</param>
        public static string TrainField(Zendelor.AddIn.DRID.Field field, bool bregexp, string RelativeField, Zendelor.AddIn.DCore.SuperDoc SheetSuperDoc)
        {
            // Always uses Alignments.Default; call the five-argument overload to choose another
            // alignment.
            return DContextEngine.Training.TrainField(field == null ? null : field.m_InternalDerivedCOMObject, bregexp, RelativeField, SheetSuperDoc == null ? null : SheetSuperDoc.m_InternalCOMObject, DContextEngine.Alignments.Default);
        }

        /// <summary>
        /// Ruft das Trainings-Skript für ein bestimmtes Feld auf, übergibt das aktive Feld und einen bestimmten Ausrichtungsparameter.
        /// </summary>
        /// <param name="field">Angegebenes Feld zur Trainierung</param>
        /// <param name="bregexp">True, falls Originalwort verwendet wird, andernfalls False</param>
        /// <param name="RelativeField">Name des Feldes, relativ zu dem auch bereits trainiertem anderen Feld trainiert wird.</param>
        /// <param name="SheetSuperDoc">Blatt-SuperDoc bzw. Dokument, in welchem Training ausgeführt werden soll.</param>
        /// <param name="Alignment">Ausrichtung des Feldes zur Musterung/Trainierung</param>
        public static string TrainField(Zendelor.AddIn.DRID.Field field, bool bregexp, string RelativeField, Zendelor.AddIn.DCore.SuperDoc SheetSuperDoc, Context.Alignments Alignment)
        {
            // Achtung: Der Polymorphismus kann hier nicht verwendet werden, da die Funktion TrainField beim COM-Server
            // mehrere Varianten hat, die sich dann nur im letzten Parameter unterscheiden.
            return DContextEngine.Training.TrainField(field == null ? null : field.m_InternalDerivedCOMObject, bregexp, RelativeField, SheetSuperDoc == null ? null : SheetSuperDoc.m_InternalCOMObject, (DContextEngine.Alignments)Alignment);
        }

        /// <summary>
        /// Ruft die Funktion CheckIfReloadFieldsAvailable auf, übergibt das aktive Feld und einen bestimmten Ausrichtungsparameter.
        /// </summary>
        /// <returns>Anzeigename des Feldes, fuer welches bereits trainiert wurde. Wenn nicht, geht die Funktion bei den übergeordneten Feldern entsprechend des Modus weiter und gibt den
        /// ersten gefundenen Fall zurück. Im erfolglosen Fall wird ein Leerstring zurückgegeben.</returns>
        /// <param name="superDoc">Dokument, welches für Kontext der Abfrage relevant ist.</param>
        /// <param name="result">Result, welches für Kontext der Abfrage relevant ist.</param>
        /// <param name="reloadMode">Der jeweilige Wert aus der Enum definiert den Modus bzw. die Art der Kontext-Suche.</param>
        public static String CheckIfReloadFieldsAvailableExt(SuperDoc superDoc, RID result, Context.ETrainingReloadMode reloadMode)
        {
            return DContextEngine.Training.CheckIfReloadFieldsAvailableExt(superDoc == null ? null : superDoc.m_InternalCOMObject, result == null ? null : result.m_InternalDerivedCOMObject, (DContextEngine.Context.ETrainingReloadMode)reloadMode);
        }

        #endregion

        #region Subklassen ...
        /// <summary>
        /// One shared instance for the whole AppDomain because Training is static.
        /// </summary>
        static VerifyOnly _ForVerifyOnly;

        /// <summary>
        /// Gibt einen Namensraum für VerifyOnly-Funktionen der Klasse Training.
        /// </summary>
        public static VerifyOnly ForVerifyOnly
        {
            get
            {
                // Not thread-safe, but VerifyOnly holds no state, so a duplicate instance is
                // harmless.
                if (_ForVerifyOnly == null)
                {
                    _ForVerifyOnly = new VerifyOnly();
                }
                return _ForVerifyOnly;
            }
        }

        /// <summary>
        /// Namensraum für VerifyOnly-Funktionen der Klasse Training.
        /// </summary>
        public class VerifyOnly
        {
            /// <summary>
            /// Internal constructor: scripts reach this only through ForVerifyOnly.
            /// </summary>
            internal VerifyOnly() { }

            /// <summary>
            /// Löscht für die gegebene Feldbezeichnung das Trainingsverzeichnis Standard nach nicht mehr benötigten Musterdateien.
            /// </summary>
            public void DeleteFieldTraining()
            {
                BRAROZO.X4D.ScriptingSupport.Verify.Context.Training.DeleteFieldTraining();
            }

            /// <summary>
            /// Löscht für die gegebene Feldbezeichnung die Trainingsdateien unabhängig von deren Inhalt.
            /// </summary>
            public void DeleteFieldTrainings()
            {
                BRAROZO.X4D.ScriptingSupport.Verify.Context.Training.DeleteFieldTrainings();
            }

            /// <summary>
            /// Liest die Trainingsdateien zum nachträglichen Zufügen neuer Trainings.
            /// </summary>
            public void ReloadTrainings()
            {
                BRAROZO.X4D.ScriptingSupport.Verify.Context.Training.ReloadTrainings();
            }
        }
        #endregion
    }

}
