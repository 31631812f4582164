using System;

using BRAROZO.X4D.Serializer;


namespace BRAROZO.X4D.LineDetection
{
  public partial class AnchorPointDetection
  {
    #region ReadValues

    /// <summary>
    /// reads values from a given node tag
    /// </summary>
    /// <param name="node">source node</param>
    public void ReadValues(Node node)
    {
      // A failing read is only traced, so the current list may stay partly filled and callers get
      // no error.
      try
      {
        Node tmpNode;

        // the connected lines...
        node.TryGetSubnode("ConnectedLinesList", out tmpNode);

        // source ...
        _ConnectedLinesList.ReadValues(tmpNode);
      }
      catch (Exception error)
      {
        // Exceptions are swallowed here; the method returns normally even when nothing was read.
        safeTrace("ReadValues(Node)", "exception occurs\r\n" + error.ToString());
      }
    }

    #endregion


    #region WriteValues

    /// <summary>
    /// writes values to a given node tag
    /// </summary>
    /// <param name="node">target node</param>
    public void WriteValues(Node node)
    {
      try
      {
        // The subnode name must match the one ReadValues looks up, or a written state cannot be
        // read back.
        Node tmpNode = node.AddSubnode("ConnectedLinesList");

        // the connected lines...
        _ConnectedLinesList.WriteValues(tmpNode);
      }
      catch (Exception error)
      {
        // Write failures are only traced, so the target node may hold an empty or partial subnode.
        safeTrace("WriteValues(Node)", "exception occurs\r\n" + error.ToString());
      }
    }

    #endregion
  }
}
