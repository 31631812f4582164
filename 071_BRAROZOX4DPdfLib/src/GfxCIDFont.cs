/*
 * Builds a composite (Type 0) font from its dictionary and its first descendant font: the
 * character collection, a Unicode map, the CMap, an optional CID-to-glyph table, and horizontal
 * and vertical metric tables. Each structural failure logs a syntax error and returns early
 * without setting ok, which leaves later fields at their initial defaults. getNextChar then
 * decodes one variable-length code at a time through the CMap. It maps to Unicode by char code or
 * by CID, depending on where ctu came from, and finds metrics by binary search over the sorted
 * exception arrays.
 */
using System;
using System.Linq;
using System.Text;
using BRAROZO.X4D.DOCText;

namespace BRAROZO.X4D.PdfLib
{
	/// <summary>
	///   This class represent GfxCIDFont.
	/// </summary>
	[Serializable]
	internal class GfxCIDFont:GfxFont
	{

		//------------------------------------------------------------------------
		// GfxCIDFont
		//------------------------------------------------------------------------

		public GfxCIDFont(XRef xref,string tagA,PdfObject.Ref idA,string nameA,
			GfxFontType typeA,PdfObject.Ref embFontIDA,
			Dict fontDict):base(tagA,idA,nameA,typeA,embFontIDA)
		{
			Dict dict;
			PdfObject obj1=new PdfObject(),obj2=new PdfObject(),obj3=new PdfObject();
			PdfObject obj4=new PdfObject(),obj5=new PdfObject(),obj6=new PdfObject();
			PdfObject obj7=new PdfObject();

			// These defaults stand until DW and DW2 replace them: defWidth 1 is 1000 units,
			// defHeight is -1, and defVY is 0.88.
			ascent=0.95;
			descent=-0.35;
			fontBBox[0]=fontBBox[1]=fontBBox[2]=fontBBox[3]=0;
			collection=null;
			cMap=null;
			ctu=null;
			ctuUsesCharCode=true;
			widths.defWidth=1;
			widths.defHeight=-1;
			widths.defVY=0.880;
			widths.exceps=null;
			widths.nExceps=0;
			widths.excepsV=null;
			widths.nExcepsV=0;
			cidToGID=null;
			cidToGIDLen=0;

			// get the descendant font
			if(!fontDict.lookup("DescendantFonts",obj1).isArray()||
				obj1.arrayGetLength()==0)
			{
				Error.error(Error.ErrorCategory.errSyntaxError,-1,"Missing or empty DescendantFonts entry in Type 0 font");
				obj1.Free();
				return;
			}
			// Only the first descendant is used. obj2 owns dict, so it is freed on every exit path
			// below.
			if(!obj1.arrayGet(0,obj2).isDict())
			{
				Error.error(Error.ErrorCategory.errSyntaxError,-1,"Bad descendant font in Type 0 font");
				obj1.Free();
				obj2.Free();
				return;
			}
			obj1.Free();
			dict=obj2.getDict();

			// get info from font descriptor
			readFontDescriptor(xref,dict);

			// get character collection
			if(!dict.lookup("CIDSystemInfo",obj1).isDict())
			{
				Error.error(Error.ErrorCategory.errSyntaxError,-1,"Missing CIDSystemInfo dictionary in Type 0 descendant font");
				obj1.Free();
				obj2.Free();
				return;
			}
			obj1.dictLookup("Registry",obj3);
			obj1.dictLookup("Ordering",obj4);
			if(!obj3.isString()||!obj4.isString())
			{
				Error.error(Error.ErrorCategory.errSyntaxError,-1,"Invalid CIDSystemInfo dictionary in Type 0 descendant font");
				obj4.Free();
				obj3.Free();
				obj1.Free();
				obj2.Free();
				return;
			}
			// The collection is Registry-Ordering, for example "Adobe-Japan1".
			collection=System.Text.Encoding.ASCII.GetString(obj3.getString())+"-"+System.Text.Encoding.ASCII.GetString(obj4.getString());
			obj4.Free();
			obj3.Free();
			obj1.Free();

			// look for a ToUnicode CMap
			if((ctu=readToUnicodeCMap(fontDict,16,null))==null)
			{
				ctuUsesCharCode=false;
				if(collection.CompareTo("Adobe-Identity")==0||
					collection.CompareTo("Adobe-UCS")==0)
				{
					ctu=CharCodeToUnicode.makeIdentityMapping();
				} else if((ctu=GlobalParams.globalParams.getCIDToUnicode(collection))==null
				)
				{
					Error.error(Error.ErrorCategory.errSyntaxError,-1,"Unknown character collection '{0:t}'",collection);
				}
			}

			// apply a configured Unicode-to-Unicode map, or use it as the mapping
			if(name!=null)
			{
				CharCodeToUnicode toUnicodeA;
				// Remaps each entry's first Unicode value in place. If no map exists at all, the
				// configured table itself becomes ctu.
				if((toUnicodeA=GlobalParams.globalParams.getUnicodeToUnicode(this.name))!=null)
				{
					if(ctu!=null)
					{
						var uBuf=new int[8];
						for(int a=0;a<ctu.getLength();++a)
						{
							int n=ctu.mapToUnicode(a,uBuf,8);
							if(n>=1)
							{
								n=toUnicodeA.mapToUnicode(uBuf[0],uBuf,8);
								if(n>=1)
								{
									ctu.setMapping(a,uBuf,n);
								}
							}
						}
					} else
					{
						ctu=toUnicodeA;
					}
				}
			}

			// encoding (i.e., CMap)
			if(fontDict.lookup("Encoding",obj1).isNull())
			{
				Error.error(Error.ErrorCategory.errSyntaxError,-1,"Missing Encoding entry in Type 0 font");
				obj1.Free();
				obj2.Free();
				return;
			}
			// If parsing fails, cMap stays null, and getNextChar then returns code 0 while
			// consuming one byte.
			if((cMap=CMap.parse((CMapCache)null,collection,obj1))==null)
			{
				obj1.Free();
				obj2.Free();
				return;
			}
			obj1.Free();

			// CIDToGIDMap (for embedded TrueType fonts)
			if(type==GfxFontType.fontCIDType2||
				type==GfxFontType.fontCIDType0COT)
			{
				// The stream holds big-endian 16-bit glyph indices indexed by CID, so bytes 0x01
				// 0x2C at entry n map CID n to 300. Capacity starts at 64 and doubles, and a
				// trailing odd byte is ignored. Identity or a missing entry leaves cidToGID null.
				dict.lookup("CIDToGIDMap",obj1);
				if(obj1.isStream())
				{
					cidToGIDLen=0;
					int i,j,k=64;
					cidToGID=new int[k];
					obj1.streamReset();
					while(((i=obj1.streamGetChar())!=-1)&&(j=obj1.streamGetChar())!=-1)
					{
						if(cidToGIDLen==k)
						{
							k*=2;
							Array.Resize(ref cidToGID,k);
						}
						cidToGID[cidToGIDLen++]=(i<<8)+j;
					}
				} else if(!obj1.isName("Identity")&&!obj1.isNull())
				{
					Error.error(Error.ErrorCategory.errSyntaxError,-1,"Invalid CIDToGIDMap entry in int font");
				}
				obj1.Free();
			}

			// DW (default char width)
			if(dict.lookup("DW",obj1).isInt())
			{
				// DW is in 1/1000 units, so 500 becomes 0.5.
				widths.defWidth=obj1.getInt()*0.001;
			}
			obj1.Free();

			// W (char width list)
			if(dict.lookup("W",obj1).isArray())
			{
				int wMax=0;
				// W mixes two forms: "first last w" ranges, and "c [w1 w2 ...]" lists that give
				// consecutive CIDs one width each. For example, [1 [500 600] 10 20 250] gives CID
				// 1 0.5, CID 2 0.6, and CIDs 10 to 20 0.25. The index skips the consumed operands.
				for(int i=0;(i+1)<obj1.arrayGetLength();++i)
				{
					obj1.arrayGet(i,obj3);
					obj1.arrayGet(i+1,obj4);
					if(obj3.isInt()&&obj4.isInt()&&(i+2)<obj1.arrayGetLength())
					{
						if(obj1.arrayGet(i+2,obj5).isNum())
						{
							if(widths.nExceps==wMax)
							{
								wMax+=16;
								ArrayInit<GfxFontCIDWidthExcep>.Resize(ref widths.exceps,wMax);
							}
							widths.exceps[widths.nExceps].first=obj3.getInt();
							widths.exceps[widths.nExceps].last=obj4.getInt();
							widths.exceps[widths.nExceps].width=obj5.getNum()*0.001;
							++(widths.nExceps);
						} else
						{
							Error.error(Error.ErrorCategory.errSyntaxError,-1,"Bad widths array in Type 0 font");
						}
						obj5.Free();
						i+=2;
					} else if(obj3.isInt()&&obj4.isArray())
					{
						if((widths.nExceps+obj4.arrayGetLength())>wMax)
						{
							// Capacity is rounded up to a multiple of 16: 5 existing plus 20 new
							// gives 32.
							wMax=(widths.nExceps+obj4.arrayGetLength()+15)&~15;
							ArrayInit<GfxFontCIDWidthExcep>.Resize(ref widths.exceps,wMax);
							for(int j=-1;++j<wMax;)
							{
								if(widths.exceps[j]==null)
								{
									widths.exceps[j]=new GfxFontCIDWidthExcep();
								}
							}
						}
						int n=obj3.getInt();
						for(int j=0;j<obj4.arrayGetLength();++j)
						{
							if(obj4.arrayGet(j,obj5).isNum())
							{
								widths.exceps[widths.nExceps].first=n;
								widths.exceps[widths.nExceps].last=n;
								widths.exceps[widths.nExceps].width=obj5.getNum()*0.001;
								++n;
								++(widths.nExceps);
							} else
							{
								Error.error(Error.ErrorCategory.errSyntaxError,-1,"Bad widths array in Type 0 font");
							}
							obj5.Free();
						}
						++i;
					} else
					{
						Error.error(Error.ErrorCategory.errSyntaxError,-1,"Bad widths array in Type 0 font");
					}
					obj4.Free();
					obj3.Free();
				}
				// Trimmed to the used count and sorted with cmpWidthExcep. getNextChar's binary
				// search on first needs the entries in ascending first order.
				Array.Resize(ref widths.exceps,widths.nExceps);
				Array.Sort(widths.exceps,GlobalMembersGfxFont.cmpWidthExcep);
			}
			obj1.Free();

			// DW2 (default vertical metrics)
			if(dict.lookup("DW2",obj1).isArray()&&
				obj1.arrayGetLength()==2)
			{
				// DW2 is [vy w1y], so [880 -1000] gives defVY 0.88 and defHeight -1.
				if(obj1.arrayGet(0,obj3).isNum())
				{
					widths.defVY=obj3.getNum()*0.001;
				}
				obj3.Free();
				if(obj1.arrayGet(1,obj3).isNum())
				{
					widths.defHeight=obj3.getNum()*0.001;
				}
				obj3.Free();
			}
			obj1.Free();

			// W2 (vertical metrics for specific chars)
			if(dict.lookup("W2",obj1).isArray())
			{
				int wMax=0;
				// W2 uses "first last w1y vx vy" ranges, or "c [w1y vx vy ...]" lists taken in
				// triples, all in 1/1000 units.
				for(int i=0;(i+1)<obj1.arrayGetLength();++i)
				{
					obj1.arrayGet(i,obj3);
					obj1.arrayGet(i+1,obj4);
					if(obj3.isInt()&&obj4.isInt()&&(i+4)<obj1.arrayGetLength())
					{
						if(obj1.arrayGet(i+2,obj5).isNum()&&
							obj1.arrayGet(i+3,obj6).isNum()&&
							obj1.arrayGet(i+4,obj7).isNum())
						{
							if(widths.nExcepsV==wMax)
							{
								wMax+=16;
								ArrayInit<GfxFontCIDWidthExcepV>.Resize(ref widths.excepsV,wMax);
							}
							widths.excepsV[widths.nExcepsV].first=obj3.getInt();
							widths.excepsV[widths.nExcepsV].last=obj4.getInt();
							widths.excepsV[widths.nExcepsV].height=obj5.getNum()*0.001;
							widths.excepsV[widths.nExcepsV].vx=obj6.getNum()*0.001;
							widths.excepsV[widths.nExcepsV].vy=obj7.getNum()*0.001;
							++(widths.nExcepsV);
						} else
						{
							Error.error(Error.ErrorCategory.errSyntaxError,-1,"Bad widths (W2) array in Type 0 font");
						}
						obj7.Free();
						obj6.Free();
						obj5.Free();
						i+=4;
					} else if(obj3.isInt()&&obj4.isArray())
					{
						// Capacity here counts whole triples, so a 9-element list needs 3 entries.
						if((widths.nExcepsV+obj4.arrayGetLength()/3)>wMax)
						{
							wMax=((widths.nExcepsV+obj4.arrayGetLength()/3)+15)&~15;
							ArrayInit<GfxFontCIDWidthExcepV>.Resize(ref widths.excepsV,wMax);
						}
						int n=obj3.getInt();
						for(int j=0;j<obj4.arrayGetLength();j+=3)
						{
							if(obj4.arrayGet(j,obj5).isNum()&&
								obj4.arrayGet(j+1,obj6).isNum()&&
								obj4.arrayGet(j+2,obj7).isNum())
							{
								widths.excepsV[widths.nExcepsV].first=n;
								widths.excepsV[widths.nExcepsV].last=n;
								widths.excepsV[widths.nExcepsV].height=obj5.getNum()*0.001;
								widths.excepsV[widths.nExcepsV].vx=obj6.getNum()*0.001;
								widths.excepsV[widths.nExcepsV].vy=obj7.getNum()*0.001;
								++n;
								++(widths.nExcepsV);
							} else
							{
								Error.error(Error.ErrorCategory.errSyntaxError,-1,"Bad widths (W2) array in Type 0 font");
							}
							obj7.Free();
							obj6.Free();
							obj5.Free();
						}
						++i;
					} else
					{
						Error.error(Error.ErrorCategory.errSyntaxError,-1,"Bad widths (W2) array in Type 0 font");
					}
					obj4.Free();
					obj3.Free();
				}
				Array.Resize(ref widths.excepsV,widths.nExcepsV);
				Array.Sort(widths.excepsV,GlobalMembersGfxFont.cmpWidthExcepV);
			}
			obj1.Free();

			obj2.Free();
			// ok is set only after every table has been read.
			ok=true;
		}

		public override bool isCIDFont()
		{
			return true;
		}

		/// <summary>
		/// Returns the number of bytes the CMap consumed. The code returned is the CID, not the raw
		/// bytes.
		/// </summary>
		public override int getNextChar(byte[] s,int offset,int len,out int code,
			int[] u,int uSize,out int uLen,
			out double dx,out double dy,
			out double ox,out double oy)
		{
			int cid,i,j;

			if(cMap==null)
			{
				code=0;
				uLen=0;
				ox=oy=dx=dy=0;
				return 1;
			}
			// charCode is the raw code used with a ToUnicode CMap, while cid selects both the
			// Unicode and the metrics otherwise.
			code=cid=cMap.getCID(s,offset,len,out int charCode,out int nUsed);
			if(ctu!=null)
			{
				uLen=ctu.mapToUnicode(ctuUsesCharCode?charCode:cid,u,uSize);
			} else
			{
				uLen=0;
			}
			// When enabled, an unmapped code falls back to the CID itself as its Unicode value.
			if((uLen==0)&&uSize>=1&&GlobalParams.globalParams.getMapUnknownCharNames())
			{
				u[0]=code;
				uLen=1;
			}
			// The search finds the last exception whose first is at or below cid, and it hits only
			// if cid is within that exception's last. With ranges (1,1), (2,2) and (10,20), CID 15
			// lands on (10,20), while CID 5 lands on (2,2) and keeps the default.
			if(cMap.getWMode()==0)
			{
				dx=widths.defWidth;
				dy=ox=oy=0;
				if((widths.nExceps>0)&&(cid>=widths.exceps[0].first))
				{
					i=0;
					j=widths.nExceps;
					while((j-i)>1)
					{
						int k=(i+j)/2;
						if(widths.exceps[k].first<=cid)
						{
							i=k;
						} else
						{
							j=k;
						}
					}
					if(cid<=widths.exceps[i].last)
					{
						dx=widths.exceps[i].width;
					}
				}
			} else
			{
				// In vertical mode, the default origin is half the default width across and defVY
				// up, and the advance is defHeight.
				dx=0;
				dy=widths.defHeight;
				ox=widths.defWidth/2;
				oy=widths.defVY;
				if((widths.nExcepsV>0)&&(cid>=widths.excepsV[0].first))
				{
					i=0;
					j=widths.nExcepsV;
					while((j-i)>1)
					{
						int k=(i+j)/2;
						// This search compares first, like the horizontal
						// search above.
						if(widths.excepsV[k].first<=cid)
						{
							i=k;
						} else
						{
							j=k;
						}
					}
					if(cid<=widths.excepsV[i].last)
					{
						dy=widths.excepsV[i].height;
						ox=widths.excepsV[i].vx;
						oy=widths.excepsV[i].vy;
					}
				}
			}
			return nUsed;
		}
		/// <summary>
		/// 0 means horizontal writing and 1 vertical; a font without a CMap reports 0.
		/// </summary>
		public override int WMode { get { return (cMap==null)?0:cMap.getWMode(); } }

		public CharCodeToUnicode ToUnicode { get { return ctu; } }

		/// <summary>
		/// Reads the collection from the CMap instead of the collection field, so it is null when
		/// parsing failed.
		/// </summary>
		public string getCollection() { return (cMap==null)?null:cMap.getCollection(); }

		/// <summary>
		/// cidToGID is null unless a stream was read. Only the first CIDToGIDLen entries are valid,
		/// because the array keeps its grown capacity.
		/// </summary>
		public int[] CIDToGID { get { return cidToGID; } }

		public int CIDToGIDLen { get { return cidToGIDLen; } }

		private string collection;
		private CMap cMap;
		private CharCodeToUnicode ctu;
		private bool ctuUsesCharCode;
		private GfxFontCIDWidths widths=new GfxFontCIDWidths();
		private int[] cidToGID;
		private int cidToGIDLen;
	}
}
