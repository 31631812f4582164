using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

using BRAROZO.X4D.Serializer;

namespace BRAROZO.X4D.Design2.OMR
{
  public class SingleZoneList : List<SingleZone>, ISerialisable
  {
    #region private functions
    private void safeTrace(string source, string message)
    {
      Trace.WriteLine("----- BRAROZO.X4D.Design2.OMR::SingleZoneList: " + source + ": " + message + Environment.NewLine);
    }
    #endregion

    #region public indexer
    /// <summary>
    /// Returns the first zone whose Name matches exactly, or null for a null name or no match.
    /// </summary>
    public SingleZone this[string singleZoneName]
    {
      get
      {
        return GetItemByName(singleZoneName);
      }
    }
    #endregion

    #region public functions
    /// <summary>
    /// Provides a deep copy of that single zone list.
    /// </summary>
    /// <returns>A deep copy of that single zone list</returns>
    public SingleZoneList Copy()
    {
      SingleZone singleZone;
      SingleZoneList singleZoneListResult = new SingleZoneList();

      try
      {
        foreach (SingleZone singleZoneItem in this.ToList<SingleZone>())
        {
          singleZone = singleZoneItem.Copy();
          singleZoneListResult.Add(singleZone);
        }

        return singleZoneListResult;
      }
      catch (Exception ex)
      {
        safeTrace("Copy()", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }
    /// <summary>
    /// This function reads all the values, that corr. to the project, the page and the name of the GroupZone, which this zone belong to, from the project file. 
    /// Used for initalising the gorupZone with the correct informations.
    /// Each single zone of the grouoZone is read from an own sub tree from the project file.
    /// </summary>
    /// <param name="node">A node of the project file from which the information are read</param>
    public void ReadValues(Node node)
    {
      int nSingleZones;
      Node singleZoneNode = new Node();

      try
      {
        // Existing zones are dropped first, so a failure partway through leaves only the zones
        // read so far.
        Clear();

        nSingleZones = node.GetSubnodeCount("SingleZone");

        for (int i = 0; i < nSingleZones; i++)
        {
          node.TryGetSubnode("SingleZone", i, out singleZoneNode);

          SingleZone singleZone = new SingleZone();
          singleZone.ReadValues(singleZoneNode);

          Add(singleZone);
        }
      }
      catch (Exception ex)
      {
        safeTrace("ReadValues(Node)", "exception occurs\r\n" + ex.ToString());
      }
    }
    /// <summary>
    /// This function writes all the values, that corr. to the project, the page and the name of the GroupZone, which this zone belongs to, into the project file. 
    /// Each single zone of the grouoZone is written into an own sub tree from the project file.
    /// </summary>
    /// <param name="node">A node of the project file into which the information are written</param>
    public void WriteValues(Node node)
    {
      try
      {
        Node singleZoneNode;

        // Zones are written as repeated "SingleZone" subnodes in list order, and ReadValues reads
        // them back by index in that same order.
        foreach (SingleZone singleZone in this)
        {
          singleZoneNode = node.AddSubnode("SingleZone");
          singleZone.WriteValues(singleZoneNode);
        }
      }
      catch (Exception ex)
      {
        safeTrace("WriteValues(Node)", "exception occurs\r\n" + ex.ToString());
      }
    }
    #endregion

    #region private functions
    private SingleZone GetItemByName(string singleZoneName)
    {
      SingleZone result = null;

      try
      {
        if (singleZoneName == null)
          return null;

        for (int i = 0; i < this.Count; i++)
        {
          if (this[i].Name == singleZoneName)
          {
            result = this[i];
            break;
          }
        }

        return result;
      }
      catch (Exception ex)
      {
        safeTrace("GetItemByName(string)", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }
    #endregion
  }
}
