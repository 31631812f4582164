/*
 * Wraps native engine objects in managed classes. Each *Handle class reinterprets the inherited
 * handle value as a typed pointer to its matching TextEngine or global structure. The class
 * derived from it adds a constructor and overloads that supply default arguments to calls defined
 * in its other part. DbBase also holds a clamped cache size limit, and its Ptr can return its own
 * stored pointer instead of the handle. Rexp0_It can be tested as a bool and advanced with ++, so
 * it can drive a loop. Str reports zero length once disposed.
 */
using System.Runtime;

using System.Resources;


using System.Runtime.CompilerServices;




using System;

using BRAROZO.X4D.CAT;
using Internal=BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Internal
{
  public class RunLenItHandle: Hndl
  {
    /// <summary>
    /// This is a plain cast of the raw handle; nothing checks that the handle is set or still
    /// valid.
    /// </summary>
    unsafe public TextEngine.RunLen_It* Ref()
    {
      TextEngine.RunLen_It* Result = (TextEngine.RunLen_It*)(void*)handle;
      return Result;
    }

  } //class RunLenItHandle
  
  public partial class RunLenIt: RunLenItHandle
  {
    public RunLenIt()
     {
      
      ;
     }

  } //class RunLenIt
  
  public class DbBaseHandle: Hndl
  {
    unsafe public TextEngine.Database.Base* Ptr()
    {
      TextEngine.Database.Base* Result = (TextEngine.Database.Base*)(void*)handle;
      return Result;
    }

  } //class DbBaseHandle
  
  public partial class DbBase: DbBaseHandle
  {
    /// <summary>
    /// The cache limit in bytes, written only by SetCacheSize.
    /// </summary>
    private long _iMaxMem;
    /// <summary>
    /// Optional pointer that takes precedence over the handle in Ptr; the constructor starts it at
    /// null.
    /// </summary>
    private unsafe TextEngine.Database.Base* m_pBase;

    public unsafe DbBase()
    {
      // The same guard as Data's constructor: the handle is disposed if the body throws.
      bool bSucc = false;
      try
        {
        _iMaxMem = 0;
        m_pBase = null;
        bSucc = true;
      }
      finally
      {
        if (!bSucc)
          base.Dispose(true);
      } //finally
    }
    
    public void SetCacheSize(string sMemSize)
    {
      
      long iSize = OutputHub.MemStrToSize(sMemSize);
      SetCacheSize(iSize);
    }
    
    /// <summary>
    /// Clamps the requested size in three steps: negatives become 0, a build that is not 64-bit
    /// caps it at 1 GiB, and every build caps it at a third of total RAM.
    /// </summary>
    public void SetCacheSize(long i)
    {
      
      if (i < 0L)
        i = 0L;
      // 1024L * 1048576L = 1,073,741,824 bytes, which is 1 GiB; the L suffixes keep the product in
      // long arithmetic.
      if (!OutputHub.Version.Size64 && (i > 1024L * 1048576L))
        i = 1024L * 1048576L;

      // For example, with 12 GiB of RAM, iMax is 4 GiB, so a 64-bit request of 6 GiB is stored as
      // 4 GiB.
      long iMax = OutputHub.TotalRam / 3L;
      if (i > iMax)
        i = iMax;
      _iMaxMem = i;
    }
    
    /// <summary>
    /// Marked new, so it hides the base Ptr: it returns m_pBase when set and the handle pointer
    /// otherwise. Calls made through a DbBaseHandle reference still reach the base version.
    /// </summary>
    unsafe public new TextEngine.Database.Base* Ptr()
    {
      
      TextEngine.Database.Base* Result;
      if (m_pBase != null)
        Result = m_pBase;
      else
        Result = base.Ptr();
      return Result;
    }
    
    unsafe public TextEngine.Database.Base* Ref()
    {
      
      TextEngine.Database.Base* pRef = Ptr();
      TextEngine.Database.Base* Result = pRef;
      return Result;
    }

  } //class DbBase
  
  public class PagesHandle: Hndl
  {
    unsafe public TextEngine.Pages* Ref()
    {
      TextEngine.Pages* Result = (TextEngine.Pages*)(void*)handle;
      return Result;
    }

  } //class PagesHandle
  
  public partial class Pages: PagesHandle
  {
    /// <summary>
    /// Converts both ints to uint for aux.FtxtRegion, then casts the result back to int.
    /// </summary>
    static public int PageBeg(int iPageBeg, int iPageCnt)
    {
      
      return (int)aux.FtxtRegion((uint)iPageBeg, (uint)iPageCnt);
    }
    
    static public int PageEnd(int iPageEnd, int iPageCnt)
    {
      
      return (int)aux.FtxtRegionEnd((uint)iPageEnd, (uint)iPageCnt);
    }
    /// <summary>
    /// These overloads pass false as the second argument.
    /// </summary>
    public void Load(System.IO.Stream pStream) 
    {
      Load(pStream, false);
    }
    public void Dump(System.IO.Stream pStream) 
    {
      Dump(pStream, false);
    }

    public Pages()
     {
      
      ;
     }
  } //class Pages
  
  public class MatchInfoArrHandle: Hndl
  {
    unsafe public TextEngine.PageState* Ref()
    {
      TextEngine.PageState* Result = (TextEngine.PageState*)(void*)handle;
      return Result;
    }

  } //class MatchInfoArrHandle
  
  public partial class MatchInfoArr: MatchInfoArrHandle
  {
    /// <summary>
    /// Recomputed through Count() on each read rather than stored.
    /// </summary>
    public int Length
    {
      get 
      {
        
        return Count();
      }
    }

    public MatchInfoArr()
     {
      
      ;
     }

  } //class MatchInfoArr

  public class FtxtHandle: Hndl
  {
    /// <summary>
    /// Ptr and Ref perform the same cast of the handle.
    /// </summary>
    unsafe public global::Ftxt* Ptr()
    {
      
      global::Ftxt* Result = (global::Ftxt*)(void*)handle;
      return Result;
    }
    
    unsafe public global::Ftxt* Ref()
    {
      
      global::Ftxt* Result = (global::Ftxt*)(void*)handle;
      return Result;
    }

  } //class FtxtHandle

  public partial class Ftxt: FtxtHandle
  {
    public Ftxt()
     {
      
      ;
     }
    
    /// <summary>
    /// In the Pages-based overloads, arguments that are left out become null, and the id defaults
    /// to 1.
    /// </summary>
    public void      Init(Pages pPages, Data pData, int iId)
    {
      Init(pPages, null, pData, iId);
    }

    public void      Init(Pages pPages, string pReco, int iId)
    {
      Init(pPages, pReco, null, iId);
    }

    public void      Init(Pages pPages, string pReco, Data pData)
    {
      Init(pPages, pReco, pData, 1);
    }

    public void      Init(Pages pPages, int iId)
    {
      Init(pPages, null, null, iId);
    }

    public void      Init(Pages pPages, Data pData)
    {
      Init(pPages, null, pData, 1);
    }

    public void      Init(Pages pPages, string pReco)
    {
      Init(pPages, pReco, null, 1);
    }

    public void      Init(Pages pPages)
    {
      Init(pPages, null, null, 1);
    }
    
    /// <summary>
    /// In the string-based overloads, the id defaults to 0 rather than the 1 used by the Pages
    /// overloads.
    /// </summary>
    public void      Init(string pStr)
    {
      Init(pStr, null, 0);
    }
    
    public void      Init(string pStr, Data pData)
    {
      Init(pStr, pData, 0);
    }
    
    public void      Init(string pStr, int iId)
    {
      Init(pStr, null, iId);
    }
    
    /// <summary>
    /// Forwards the fixed arguments 0, -1 and 0 to the three-argument ToString.
    /// </summary>
    public override string ToString()
    {
      return ToString(0, -1, 0);
    }
    
    /// <summary>
    /// A static property, so the reject symbol is read and written through GetReject and SetReject
    /// for all instances together.
    /// </summary>
    static public string RejectSymbol { get { 
      return GetReject();
      } set {SetReject (value); }}
    
    /// <summary>
    /// Passes -1 as the fourth argument.
    /// </summary>
    static public bool CheckVerticalLines(Ftxt[] pFtxtArr, MatchInfoArr pMatchArr, int iMaxLines)
    {
      
      return CheckVerticalLines(pFtxtArr, pMatchArr, iMaxLines, -1);
    }

  } //class Ftxt
  
  public class FtxtSetHandle: Hndl
  {
    unsafe public TextEngine.DvState* Ref()
    {
      TextEngine.DvState* Result = (TextEngine.DvState*)(void*)handle;
      return Result;
    }

  } //class FtxtSetHandle
  
  public partial class FtxtSet: FtxtSetHandle
  {
    public FtxtSet()
     {
      
      ;
     }

  } //class FtxtSet
  
  public class FuzStrHandle: Hndl
  {
    unsafe public TextEngine.Fuz.Txt* Ref()
    {
      TextEngine.Fuz.Txt* Result = (TextEngine.Fuz.Txt*)(void*)handle;
      return Result;
    }

  } //class FuzStrHandle
  
  public class FuzStr: FuzStrHandle
  {
    public FuzStr()
     {
      
      ;
     }

  } //class FuzStr
  
  public class KeyMatchItHandle: Hndl
  {
    unsafe public TextEngine.Database.KeyMatchItNew* Ref()
    {
      TextEngine.Database.KeyMatchItNew* Result = (TextEngine.Database.KeyMatchItNew*)(void*)handle;
      return Result;
    }

  } //class KeyMatchItHandle
  
  public partial class KeyMatchIt: KeyMatchItHandle
  {
    public KeyMatchIt()
     {
      
      ;
     }

  } //class KeyMatchIt
  
  public class Rexp0Handle: Hndl
  {
    unsafe public TextEngine.Rexp0* Ref()
    {
      TextEngine.Rexp0* Result = (TextEngine.Rexp0*)(void*)handle;
      return Result;
    }

  } //class Rexp0Handle
  
  public partial class Rexp0: Rexp0Handle
  {
    public Rexp0()
     {
      
      ;
     }

  } //class Rexp0
  
  public class Rexp0MatchDetailsHandle: Hndl
  {
    unsafe public TextEngine.Rexp0_MatchDetails* Ref()
    {
      TextEngine.Rexp0_MatchDetails* Result = (TextEngine.Rexp0_MatchDetails*)(void*)handle;
      return Result;
    }

  } //class Rexp0MatchDetailsHandle
  
  public partial class Rexp0_MatchDetails: Rexp0MatchDetailsHandle
  {
    public CorrInfo[] Captures(int iGroup)
    {
      
      return Captures(iGroup, false);
    }

    public Rexp0_MatchDetails()
     {
      
      ;
     }
  } //class Rexp0_MatchDetails
  
  public class Rexp0ItHandle: Hndl
  {
    unsafe public TextEngine.Rexp0_It* Ref()
    {
      TextEngine.Rexp0_It* Result = (TextEngine.Rexp0_It*)(void*)handle;
      return Result;
    }

  } //class Rexp0ItHandle
  
  public partial class Rexp0_It: Rexp0ItHandle
  {
    /// <summary>
    /// Allows `while (it)` style tests by calling Valid().
    /// </summary>
    public static implicit operator bool(Rexp0_It o)
    {
      
      return o.Valid();
    }
    
    /// <summary>
    /// Advances the same object in place and returns it. Because the iterator is a reference type,
    /// `it++` and `++it` both leave `it` pointing at the one advanced iterator.
    /// </summary>
    static public Rexp0_It operator++(Rexp0_It o)
    {
      
      o.Next();
      return o;
    }

    public Rexp0_It()
     {
      
      ;
     }
  } //class Rexp0_It
  
  public class StrHandle: Hndl
  {
    unsafe public TextEngine.Str* Ptr()
    {
      TextEngine.Str* Result = (TextEngine.Str*)(void*)handle;
      return Result;
    }

    unsafe public TextEngine.Str* Ref()
    {
      TextEngine.Str* Result = (TextEngine.Str*)(void*)handle;
      return Result;
    }

  } //class StrHandle
  
  public partial class Str: StrHandle
  {
    /// <summary>
    /// Hides the base Length; the native string is reached only while the object is not disposed.
    /// </summary>
    public new int Length
    {
      get 
      {
        
        int Result;
        // Returning 0 after disposal keeps Length from dereferencing a released pointer.
        if (Disposed) 
          Result = 0; 
        else
          unsafe 
          {
            Result = (int)aux.StrLength(aux.StrText(Ptr()));
          }
        return Result;
      }
    }
    /// <summary>
    /// Uses Unicode composition form C when no form is given.
    /// </summary>
    public void Normalize() 
    {
      Normalize(System.Text.NormalizationForm.FormC);
    }

    public Str()
     {
      
      ;
     }
  } //class Str
  
  public class TabMatchHandle: Hndl
  {
    unsafe public TextEngine.Database.TabMatch* Ref()
    {
      TextEngine.Database.TabMatch* Result = (TextEngine.Database.TabMatch*)(void*)handle;
      return Result;
    }

  } //class TabMatchHandle
  
  public partial class TabMatch: TabMatchHandle
  {
    public TabMatch()
     {
      
      ;
     }

  } //class TabMatch

} //namespace BRAROZO.X4D.CAT.Internal
