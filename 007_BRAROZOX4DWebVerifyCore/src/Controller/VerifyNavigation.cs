/*
 * Finds the next field after the current one that still needs checking and reports it as a "Field"
 * XML element on a response. The public method reads the current document and field from the
 * controller and hands both to the private search by reference. The search walks the fields of
 * each document in job order, skips documents that aren't visible, and overwrites both references
 * with what it found.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using BRAROZO.X4D.WebVerify.Core.Data;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
  public class VerifyNavigation
  {
    #region Attribute

    private VerifyController _verifyController;

    #endregion

    #region Construction

    internal VerifyNavigation(VerifyController ctrl)
    {
      _verifyController = ctrl;
    }

    #endregion

    #region Überprüfung

    public void GetNextErroneousField(Response respo)
    {
      // All work runs inside Platform.Invoke; without a current document, nothing is added to the
      // response.
      _verifyController.Platform.Invoke(() =>
      {
        if (_verifyController.CurrentDocument != null)
        {
          string docIdx = _verifyController.CurrentDocument.SuperDoc.Id;
          VerifyField vfield = _verifyController.CurrentDocument.CurrentField;

          // Afterwards vfield is null when the search stopped at an unevaluated document or found
          // nothing.
          GetNextErroneousField(ref vfield, ref docIdx);

          XmlElement el = respo.CreateXMLElement("Field");
          el.SetAttribute("DocId", docIdx);
          if (vfield != null)
          {
            el.SetAttribute("FieldName", vfield.Name);

            if (vfield.IsTableCell)
            {
              el.SetAttribute("IsTableCell", "1");
              el.SetAttribute("Row", vfield.RowIndex.ToString());
              el.SetAttribute("TableName", vfield.Region.Parent.Name);
            }
            else
              el.SetAttribute("IsTableCell", "0");

            el.SetAttribute("IsTable", vfield.IsTable ? "1" : "0");
          }
        }
      });
    }

    private void GetNextErroneousField(ref VerifyField field, ref string docIdx)
    {
      VerifyField tempField = field;
      VerifyDocument tvDoc = _verifyController.JobController.GetVerifyDocumentById(docIdx);
      // Without a current field, half of int.MaxValue makes the first increment exceed any field
      // count without overflowing, which forces a move to the next document.
      int fIdx = field != null ? field.Index : int.MaxValue / 2;
      List<string> docIds = _verifyController.JobController.GetDocumentIds();
      int docIndex = docIds.IndexOf(docIdx);

      // This return comes before the references are cleared, so the caller reports the starting
      // field again.
      if (tvDoc.Result == null)
        return;

      field = null;
      docIdx = null;

      do
      {
        fIdx++;

        // Zum letzten Feld gekommen?
        if (fIdx >= tvDoc.Fields.Count)
        {
          // For example, with four fields and a start at index 3, fIdx becomes 4, which is not
          // below 4, so the search moves to the next document.
          fIdx = 0;

          // nächstes sichtbares Dokument finden
          do
          {
            docIndex++;
            tvDoc = docIndex < docIds.Count ?
              _verifyController.JobController.GetVerifyDocumentById(docIds[docIndex]) : null;
          } while (docIndex < docIds.Count &&
            !_verifyController.JobController.IsSuperDocVisible(tvDoc.SuperDoc));

          // Kein weiteres Dokument gefunden -> Abbruch
          if (docIndex >= docIds.Count)
            return; // Suche beenden - es wurde nichts gefunden
          else
          {
            // Dokument wurde noch nicht ausgewertet
            if (tvDoc.Result == null ||
              tvDoc.VerifyGroups == null || 
              tvDoc.VerifyGroups.Count == 0)
            {
              // An unevaluated document ends the search with its id and no field.
              docIdx = tvDoc.SuperDoc.Id;
              return; // Suche beenden - es wurde soweit kein Fehler gefunden
            }
          }
        }

        tempField = tvDoc.Fields[fIdx];
      }
      // Because && binds tighter than ||, a field is skipped if its region state is 5 or more, if
      // it is read-only, or if it is a table that has rows.
      while (((int)tempField.Region.State >= 5) ||
             (tempField.ReadOnly || tempField.IsTable && tempField.Rows.Count > 0));

      field = tempField;
      docIdx = tvDoc.SuperDoc.Id;
    }

    #endregion
  }
}
