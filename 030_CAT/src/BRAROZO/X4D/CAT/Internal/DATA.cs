/*
 * Adds XML loading, typed child readers and writers, and text-based read helpers to Data, all
 * built on node-stepping calls that live in the other part of the class. Each typed reader moves
 * to a named child with SetToSucc, reads its value, and moves back with SetToPred. When the child
 * is absent, the reader returns the caller's fallback without moving. Each writer makes a child
 * with SetToNewSucc, sets its value and attributes, then moves back the same way. Data_Type gives
 * fixed integer codes for value kinds.
 */
using System.Runtime;

using System.Resources;


using System.Runtime.CompilerServices;





using BRAROZO.X4D.CAT;
using Internal=BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Internal
{
  public partial class Data: DataHandle
  {
    /// <summary>
    /// Builds a Data object directly from XML text.
    /// </summary>
    public Data(string sXML)
    {
      
      // The flag stays false if loading throws, which lets the finally block tell success from
      // failure without catching the exception.
      bool bSucc = false;
      try
        {
        LoadFromXMLString(sXML);
        bSucc = true;
      }
      finally
      {
        // On a failed load the base handle is disposed before the exception propagates, so the
        // caller never receives a half-built object.
        if (!bSucc)
          base.Dispose(true);
      } //finally
    }

    public Data()
     {
      
      ;
     }

    public void LoadFromXMLFile(string s)
    {
      
      LoadFromXMLFile(s, 0);
    }

    public void LoadFromXMLString(string s)
    {
      
      LoadFromXMLString(s, 0);
    }
    
    public override string ToString()
    {
      return ToXMLString(128);
    }
    
    /// <summary>
    /// Passes 0 as the second argument; SetToNewSucc and GetValStr read whatever node this step
    /// lands on.
    /// </summary>
    public bool SetToSucc(string sName)
    {
      
      return SetToSucc(sName, 0);
    }
    
    /// <summary>
    /// Returns the named child's text, or v if there is no such child. For example, with no "Name"
    /// child, GetChildValStr("Name", "x") returns "x" and never calls SetToPred, because SetToSucc
    /// did not move.
    /// </summary>
    public string GetChildValStr(string sName, string v)
    {
      
      string Result;
      string val = null;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        val = GetValStr();
        // The value is taken before stepping back, since GetValStr reads the node that SetToSucc
        // moved to.
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    public bool GetChildValBool(string sName, bool v)
    {
      
      bool Result;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        var val = GetValBool();
        SetToPred();
        Result = val;
      }
      return Result;
    }

    public byte GetChildValByte(string sName, byte v)
    {
      
      byte Result;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        var val = GetValByte();
        SetToPred();
        Result = val;
      }
      return Result;
    }

    public int GetChildValInt(string sName, int v)
    {
      
      int Result;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        int val = GetValInt();
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    public long GetChildValLng(string sName, long v)
    {
      
      long Result;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        long val = GetValLng();
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    /// <summary>
    /// Despite returning double, this reads through GetValFlt, not GetValDbl as GetChildValDbl
    /// does.
    /// </summary>
    public double GetChildValFlt(string sName, double v)
    {
      
      double Result;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        double val = GetValFlt();
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    public double GetChildValDbl(string sName, double v)
    {
      
      double Result;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        double val = GetValDbl();
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    public string GetChildValDate(string sName, string v)
    {
      
      string Result;
      string val = null;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        val = GetValDate();
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    public byte[] GetChildValBin(string sName, byte[] v)
    {
      
      byte[] Result;
      byte[] val = null;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        val = GetValBin();
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    public uint[] GetChildValQuad(string sName, uint[] v)
    {
      
      uint[] Result;
      uint[] val = null;
      if (!SetToSucc(sName))
        Result = v;
      else
      {
        val = GetValQuad();
        SetToPred();
        Result = val;
      }
      return Result;
    }
    
    public void CreateChildStr(string sChild, string v)
    {
      
      CreateChildStr(sChild, v, null);
    }

    /// <summary>
    /// The order matters: SetValStr and AddAttributes act on the new child, and SetToPred then
    /// returns to the parent so further children are added beside it rather than beneath it. The
    /// two-argument overload passes null for the attributes.
    /// </summary>
    public void CreateChildStr(string sChild, string v, StrPair[] pAttArr)
    {
      
      SetToNewSucc(sChild);
      SetValStr(v);
      AddAttributes(pAttArr);
      SetToPred();
    }
    
    public void CreateChildBool(string sChild, bool v)
    {
      
      CreateChildBool(sChild, v, null);
    }
    
    public void CreateChildBool(string sChild, bool v, StrPair[] pAttArr)
    {
      
      SetToNewSucc(sChild);
      SetValBool(v);
      AddAttributes(pAttArr);
      SetToPred();
    }
    
    public void CreateChildInt(string sChild, int v)
    {
      
      CreateChildInt(sChild, v, null);
    }
    
    public void CreateChildInt(string sChild, int v, StrPair[] pAttArr)
    {
      
      SetToNewSucc(sChild);
      SetValInt(v);
      AddAttributes(pAttArr);
      SetToPred();
    }
    
    public void CreateChildLng(string sChild, long v)
    {
      
      CreateChildLng(sChild, v, null);
    }
    
    public void CreateChildLng(string sChild, long v, StrPair[] pAttArr)
    {
      
      SetToNewSucc(sChild);
      SetValLng(v);
      AddAttributes(pAttArr);
      SetToPred();
    }
    
    public void CreateChildDbl(string sChild, double v)
    {
      
      CreateChildDbl(sChild, v, null);
    }
    
    public void CreateChildDbl(string sChild, double v, StrPair[] pAttArr)
    {
      
      SetToNewSucc(sChild);
      SetValDbl(v);
      AddAttributes(pAttArr);
      SetToPred();
    }
    
    public void CreateChildBin(string sChild, byte[] v)
    {
      
      CreateChildBin(sChild, v, null);
    }
    
    public void CreateChildBin(string sChild, byte[] v, StrPair[] pAttArr)
    {
      
      SetToNewSucc(sChild);
      SetValBin(v);
      AddAttributes(pAttArr);
      SetToPred();
    }
    
    /// <summary>
    /// The default is turned into text so that GetChildValStr can return it when the child is
    /// missing; the text is then parsed back.
    /// </summary>
    static public bool ReadChildBool(Data pData, string sName, bool val)
    {
      
      bool Result;
      bool o = val;
      // A missing child yields "True" or "False" from bool.ToString, which bool.Parse accepts.
      // Child text that is not a boolean makes bool.Parse throw a FormatException.
      Result = bool.Parse(pData.GetChildValStr(sName, o.ToString()));
      return Result;
    }
    
    static public int ReadChildInt(Data pData, string sName, int val)
    {
      
      int Result;
      int o = val;
      // int.Parse and int.ToString both use the current culture, so a missing child round-trips to
      // val; non-numeric child text throws.
      Result = int.Parse(pData.GetChildValStr(sName, o.ToString()));
      return Result;
    }
    
    static public double ReadChildDbl(Data pData, string sName, double val)
    {
      
      double Result;
      double o = val;
      // The default is formatted with Aux.NumFmt and parsed by Aux.StrToDbl, so the child's text
      // is expected in that same format.
      Result = Aux.StrToDbl(pData.GetChildValStr(sName, o.ToString(Aux.NumFmt)));
      return Result;
    }
    
    static public string ReadChildStr(Data pData, string sName, string val)
    {
      
      return pData.GetChildValStr(sName, val);
    }

  } //class Data

  /// <summary>
  /// The values are explicit, so adding or reordering members cannot change existing codes.
  /// </summary>
  public enum Data_Type : int
  {
    eEmptyType = 0,
    eBoolType = 1,
    eIntType = 2,
    eCharType = 3,
    eFltType = 4,
    eDblType = 5,
    eDateType = 6,
    eStrType = 7,
    eBinType = 8,
    eLngType = 9,
    eQuadType = 10,
    /// <summary>
    /// No member has value 11.
    /// </summary>
    eLinkType = 12,
    eTreeType = 13,
  } //enum Data_Type

} //namespace BRAROZO.X4D.CAT.Internal
