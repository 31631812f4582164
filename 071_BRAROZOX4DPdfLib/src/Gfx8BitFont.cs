/*
 * Builds the metrics, the code-to-glyph-name table, the Unicode map and the widths of a simple
 * one-byte font from its PDF font dictionary, and does all of this in the constructor, which sets
 * ok only at its end. The constructor first matches the font name against the base-14 map to get
 * default metrics, then reads the font descriptor and the font matrix. It then builds the name
 * table in layers: a named base encoding, else the embedded Type 1 or Type 1C file's own encoding,
 * else a default table, with Differences applied on top. The resulting enc table drives the
 * Unicode map, the built-in width lookup, getCodeToGIDMap and getCharProc. getNextChar consumes
 * one byte per call and returns that byte's width and Unicode values.
 */
using System;
using BRAROZO.X4D.DOCText;

namespace BRAROZO.X4D.PdfLib
{
	/// <summary>
	///   This represent an 8-bit gfx font.
	/// </summary>
	[Serializable]
	internal class Gfx8BitFont:GfxFont
	{

		//------------------------------------------------------------------------
		// Gfx8BitFont
		//------------------------------------------------------------------------

		// base-14 font entry matching the font name, or null
		public Base14FontMapEntry base14;

		/// <summary>
		/// Runs every setup step in a fixed order, because later steps read earlier results: the
		/// widths lookup needs enc, and it also needs the flags that readFontDescriptor sets.
		/// </summary>
		public Gfx8BitFont(XRef xref,string tagA,PdfObject.Ref idA,string nameA,GfxFontType typeA,PdfObject.Ref embFontIDA,Dict fontDict):base(tagA,idA,nameA,typeA,embFontIDA)
		{
			PdfObject obj1=new PdfObject();
			PdfObject obj2=new PdfObject();
			PdfObject obj3=new PdfObject();

			ctu=null;

			// do font name lookup
			base14=null;
			if(name!=null)
			{
				// Spaces are removed before the lookup, so "Times New Roman" is compared as
				// "TimesNewRoman".
				var normalizedFontName=name.Replace(" ","");
				// Binary search over base14FontMap, which must be sorted by altName under the same
				// String.CompareTo order. The index a ends at the last entry whose altName is less
				// than or equal to the name, so one equality test at a decides the match. With 5
				// entries, a=0 and b=5 probe c=2, then 3 or 1, and so on.
				int a=0,b=GlobalMembersGfxFont.base14FontMap.Length;
				while(b-a>1)
				{
					int c=(a+b)/2;
					if(normalizedFontName.CompareTo(GlobalMembersGfxFont.base14FontMap[c].altName)>=0)
					{
						a=c;
					} else
					{
						b=c;
					}
				}
				if(normalizedFontName.CompareTo(GlobalMembersGfxFont.base14FontMap[a].altName)==0)
				{
					base14=GlobalMembersGfxFont.base14FontMap[a];
				}
			}
			BuiltinFont builtinFont=null;
			if(base14!=null)
			{
				// Only the first 14 builtinFonts entries are searched for the matched base14Name.
				for(int i=0;i<14;++i)
				{
					if(base14.base14Name==BuiltinFontTables.builtinFonts[i].name)
					{
						builtinFont=BuiltinFontTables.builtinFonts[i];
						break;
					}
				}
			}
			if(builtinFont!=null)
			{
				// Built-in metrics are in 1/1000 text-space units, so an ascent of 718 becomes
				// 0.718.
				ascent=0.001*builtinFont.ascent;
				descent=0.001*builtinFont.descent;
				fontBBox[0]=0.001*builtinFont.bbox[0];
				fontBBox[1]=0.001*builtinFont.bbox[1];
				fontBBox[2]=0.001*builtinFont.bbox[2];
				fontBBox[3]=0.001*builtinFont.bbox[3];
			} else
			{
				// this should be independent of the PDF viewer, but that's
				// what everyone seems to do
				ascent=0.95;
				descent=-0.35;
				fontBBox[0]=fontBBox[1]=fontBBox[2]=fontBBox[3]=0;
			}

			// get info from font descriptor
			readFontDescriptor(xref,fontDict);

			// for a non-embedded built-in font, the built-in metrics
			// take precedence over the font descriptor
			if(builtinFont!=null&&(embFontID.num<0))
			{
				// These metrics are applied again because readFontDescriptor may have overwritten
				// ascent, descent and fontBBox. A negative embFontID.num means no font program is
				// embedded.
				ascent=0.001*builtinFont.ascent;
				descent=0.001*builtinFont.descent;
				fontBBox[0]=0.001*builtinFont.bbox[0];
				fontBBox[1]=0.001*builtinFont.bbox[1];
				fontBBox[2]=0.001*builtinFont.bbox[2];
				fontBBox[3]=0.001*builtinFont.bbox[3];
			}

			// get font matrix
			fontMat[0]=fontMat[3]=1;
			// The default is the identity matrix [1 0 0 1 0 0]. Any FontMatrix entry that is
			// missing or not a number keeps its default.
			fontMat[1]=fontMat[2]=fontMat[4]=fontMat[5]=0;
			if(fontDict.lookup("FontMatrix",obj1).isArray())
			{
				for(int i=0;i<6;++i)
				{
					if(i<obj1.arrayGetLength())
					{
						if(obj1.arrayGet(i,obj2).isNum())
						{
							fontMat[i]=obj2.getNum();
						}
						obj2.Free();
					}
				}
			}
			obj1.Free();

			// get Type 3 bounding box, font definition dictionary, and
			// resources dictionary
			if(type==GfxFontType.fontType3)
			{
				// The Type 3 FontBBox is stored unscaled, in glyph space, and replaces whatever
				// the descriptor supplied.
				if(fontDict.lookup("FontBBox",obj1).isArray())
				{
					for(int i=0;i<4;++i)
					{
						if(i<obj1.arrayGetLength())
						{
							if(obj1.arrayGet(i,obj2).isNum())
							{
								fontBBox[i]=obj2.getNum();
							}
							obj2.Free();
						}
					}
				}
				obj1.Free();
				// charProcs and resources stay in fields for getCharProc, CharProcs and
				// getResources. Each of these tests isDict before use, so a freed or invalid entry
				// yields null.
				if(!fontDict.lookup("CharProcs",charProcs).isDict())
				{
					Error.error(Error.ErrorCategory.errSyntaxError,-1,"Missing or invalid CharProcs dictionary in Type 3 font");
					charProcs.Free();
				}

				if(!fontDict.lookup("Resources",resources).isDict())
				{
					resources.Free();
				}
			}

			// get character set information
			hasEncoding=false;
			usesMacRomanEnc=false;
			// builtinEncoding is the base name table. builtinEncodingUsed is set only when that
			// table came from the embedded font file.
			string[] builtinEncoding=null;
			var builtinEncodingUsed=false;
			// obj1 keeps the Encoding entry until the Differences merge further down, and it is
			// freed only after that.
			fontDict.lookup("Encoding",obj1);
			if(obj1.isDict())
			{
				obj1.dictLookup("BaseEncoding",obj2);
				if(obj2.isName("MacRomanEncoding"))
				{
					hasEncoding=true;
					usesMacRomanEnc=true;
					builtinEncoding=FontEncodingTables.macRomanEncoding;
				} else if(obj2.isName("MacExpertEncoding"))
				{
					hasEncoding=true;
					builtinEncoding=FontEncodingTables.macExpertEncoding;
				} else if(obj2.isName("WinAnsiEncoding"))
				{
					hasEncoding=true;
					builtinEncoding=FontEncodingTables.winAnsiEncoding;
				}
				obj2.Free();
			} else if(obj1.isName("MacRomanEncoding"))
			{
				hasEncoding=true;
				usesMacRomanEnc=true;
				builtinEncoding=FontEncodingTables.macRomanEncoding;
			} else if(obj1.isName("MacExpertEncoding"))
			{
				hasEncoding=true;
				builtinEncoding=FontEncodingTables.macExpertEncoding;
			} else if(obj1.isName("WinAnsiEncoding"))
			{
				hasEncoding=true;
				builtinEncoding=FontEncodingTables.winAnsiEncoding;
			}

			// get info from embedded font file
			FoFiType1 ff1=null;
			FoFiType1C ff1c=null;
			byte[] fileData=null;
			int fileDataLen=0;
			// The embedded file's encoding is used only when no named base encoding was found. The
			// embedded font's own name is recorded whenever the file parses.
			if((type==GfxFontType.fontType1)&&(embFontID.num>=0)&&(fileData=readEmbFontFile(xref,out fileDataLen))!=null)
			{

				if((ff1=FoFiType1.make(fileData,0,fileDataLen))!=null)
				{
					if(ff1.getName()!=null)
					{
						embFontName=ff1.getName();
					}
					if(builtinEncoding==null)
					{
						builtinEncoding=ff1.getEncoding();
						builtinEncodingUsed=true;
					}
				}
			} else if((type==GfxFontType.fontType1C)&&(embFontID.num>=0)&&(fileData=readEmbFontFile(xref,out fileDataLen))!=null)
			{

				if((ff1c=FoFiType1C.make(fileData,0,fileDataLen))!=null)
				{
					if(ff1c.getName()!=null)
					{
						embFontName=ff1c.getName();
					}
					if(builtinEncoding==null)
					{
						builtinEncoding=ff1c.getEncoding();
						builtinEncodingUsed=true;
					}
				}
			}
			// Fallback order: a non-embedded base-14 font uses its default encoding and counts as
			// having an encoding. TrueType falls back to WinAnsi, and everything else falls back
			// to Standard.
			if(builtinEncoding==null)
			{
				if((builtinFont!=null)&&(embFontID.num<0))
				{
					builtinEncoding=builtinFont.defaultBaseEnc;
					hasEncoding=true;
				} else if(type==GfxFontType.fontTrueType)
				{
					builtinEncoding=FontEncodingTables.winAnsiEncoding;
				} else
				{
					builtinEncoding=FontEncodingTables.standardEncoding;
				}
			}
			for(int i=0;i<256;++i)
			{
				enc[i]=builtinEncoding[i];
				if((encFree[i]=builtinEncodingUsed)&&(enc[i]!=null))
				{
					enc[i]=builtinEncoding[i];
				}
			}


			// some Type 1C font files have empty encodings, which can break the
			// T1C->T1 conversion (since the 'seac' operator depends on having
			// the accents in the encoding), so we fill in any holes from the
			// standard encoding
			if((type==GfxFontType.fontType1C)&&(embFontID.num>=0))
			{
				// Slots filled from the static Standard table are marked encFree false.
				if(builtinEncodingUsed)
				{
					for(int i=0;i<256;++i)
					{
						if((enc[i]==null)&&(FontEncodingTables.standardEncoding[i]!=null))
						{
							enc[i]=FontEncodingTables.standardEncoding[i];
							encFree[i]=false;
						}
					}
				}
			}


			// merge differences into encoding
			if(obj1.isDict())
			{
				obj1.dictLookup("Differences",obj2);
				if(obj2.isArray())
				{
					hasEncoding=true;
					// Differences is a flat array such as [39 /quotesingle 96 /grave /a]. An
					// integer sets the current code, and each name takes that code and then
					// advances it, so this example assigns codes 39, 96 and 97. Names falling
					// outside 0..255 are skipped, but the code still advances.
					int key=0;
					for(int i=0;i<obj2.arrayGetLength();++i)
					{
						obj2.arrayGet(i,obj3);
						if(obj3.isInt())
						{
							key=obj3.getInt();
						} else if(obj3.isName())
						{
							if((key>=0)&&(key<256))
							{
								enc[key]=string.Copy(obj3.getName());
								encFree[key]=true;
							}
							++key;
						} else
						{
							Error.error(Error.ErrorCategory.errSyntaxError,-1,"Wrong type in font encoding resource differences ({0:s})",obj3.getTypeName());
						}
						obj3.Free();
					}
				}
				obj2.Free();
			}
			obj1.Free();

			// construct char code -> Unicode mapping object
			bool nameKeyed=false,charKeyed=false;
			// Holds one Unicode value per code, where 0 means unmapped.
			var toUnicode=new int[256];
			for(int i=0;i<256;++i)
			{
				string charName;
				if((charName=enc[i])!=null)
				{
					// nameKeyed records that some name other than .notdef is unknown to the name
					// table. charKeyed records that at least one such name looks hex-coded and
					// contains a letter a-f, for example "Gc2" or "3f". That flag switches the
					// second pass to hex parsing.
					if((toUnicode[i]=GlobalParams.globalParams.mapNameToUnicode(charName))==0)
					{
						if(charName!=".notdef")
						{
							// if it wasn't in the name->Unicode table, check for a
							// name that looks like 'Axx' or 'xx', where 'x' is a hex digit
							if((charName.Length==3&&
								System.Char.IsLetter(charName[0])&&
								Statics.IsXDigit(charName[1])&&Statics.IsXDigit(charName[2])&&
								((charName[1]>='a'&&charName[1]<='f')||(charName[1]>='A'&&charName[1]<='F')||(charName[2]>='a'&&charName[2]<='f')||(charName[2]>='A'&&charName[2]<='F')))||
								(charName.Length==2&&Statics.IsXDigit(charName[0])&&Statics.IsXDigit(charName[1])&&((charName[0]>='a'&&charName[0]<='f')||(charName[0]>='A'&&charName[0]<='F')||(charName[1]>='a'&&charName[1]<='f')||(charName[1]>='A'&&charName[1]<='F')))
							)
							{
								charKeyed=true;
							}
							nameKeyed=true;
						}
					}
				} else
				{
					toUnicode[i]=0;
				}
			}

			// Second pass: tries to read a number out of each unknown name. The hex forms apply
			// only when charKeyed is set, and the 2-4 digit decimal form only when it is not. Next
			// come names with one or two leading non-digit characters followed by decimals, then
			// "uni" followed by hex digits. For example, "g65" without charKeyed fails the first
			// branches and gives parseLeadingDigits("65")=65. Results above 0xffff are dropped.
			if(nameKeyed&&GlobalParams.globalParams.getMapNumericCharNames())
			{
				for(int i=0;i<256;++i)
				{
					var name=enc[i];
					int u;
					if((name!=null)&&(toUnicode[i]==0)&&(name!=".notdef"))
					{
						if((name.Length==3)&&(System.Char.IsLetter(name[0])&&Statics.IsXDigit(name[1])&&Statics.IsXDigit(name[2]))&&charKeyed
						)
						{
							Statics.ScanToUint(name.Substring(1),out u);
						} else if((name.Length==2)&&(Statics.IsXDigit(name[0])&&Statics.IsXDigit(name[1]))&&charKeyed
						)
						{
							Statics.ScanToUint(name,out u);
						} else if((name.Length>=2&&name.Length<=4)&&(System.Char.IsDigit(name[0])&&System.Char.IsDigit(name[1]))&&!charKeyed
						)
						{
							u=parseLeadingDigits(name);
						} else if((name.Length>=3&&name.Length<=5)&&(System.Char.IsDigit(name[1])&&System.Char.IsDigit(name[2]))
						)
						{
							u=parseLeadingDigits(name.Substring(1));
						} else if((name.Length>=4&&name.Length<=6)&&System.Char.IsDigit(name[2])&&System.Char.IsDigit(name[3])
						 )
						{
							u=parseLeadingDigits(name.Substring(2));
						} else if((name.Length>=7)&&name[0]=='u'&&name[1]=='n'&&name[2]=='i'&&Statics.IsXDigit(name[3])&&Statics.IsXDigit(name[4])&&Statics.IsXDigit(name[5])&&Statics.IsXDigit(name[6])
						)
						{
							Statics.ScanToUint(name.Substring(3),out u);
						} else
						{
							u=0;
						}
						if((u>=0x0000)&&(u<=0xffff))
						{
							toUnicode[i]=u;
						}
					}
				}
			} else if(nameKeyed&&GlobalParams.globalParams.getMapUnknownCharNames())
			{
				for(int i=0;i<256;++i)
				{
					if(toUnicode[i]==0)
					{
						toUnicode[i]=i;
					}
				}
			}
			ctu=CharCodeToUnicode.make8BitToUnicode(toUnicode);

			// merge in ToUnicode
			readToUnicodeCMap(fontDict,8,ctu);

			// apply a configured Unicode-to-Unicode remapping for this font name
			if(name!=null)
			{
				CharCodeToUnicode toUnicodeA;
				// When a remapping is configured for this font name, the first Unicode value of
				// each code in ctu is passed through it, and the result is stored in a fresh
				// table. toUnicode is zeroed so that table starts empty, and any code that either
				// map misses ends up unmapped.
				if((toUnicodeA=GlobalParams.globalParams.getUnicodeToUnicode(this.name))!=null)
				{
					for(int i=0;i<256;++i)
					{
						toUnicode[i]=0;
					}
					var toUnicodeB=CharCodeToUnicode.make8BitToUnicode(toUnicode);
					var uBuf=new int[8];
					for(int i=0;i<256;++i)
					{
						int n=ctu.mapToUnicode(i,uBuf,8);
						if(n>=1)
						{
							n=toUnicodeA.mapToUnicode(uBuf[0],uBuf,8);
							if(n>=1)
							{
								toUnicodeB.setMapping(i,uBuf,n);
							}
						}
					}
					ctu=toUnicodeB;
				}
			}

			// get default char widths from PDF font
			for(int i=0;i<256;++i)
			{
				// Every code starts at the descriptor's missing width, converted from 1/1000
				// units.
				widths[i]=missingWidth*0.001;
			}
			fontDict.lookup("FirstChar",obj1);
			// FirstChar and LastChar default to 0 and 255, and are reset to those values when
			// outside 0..255.
			int firstChar=obj1.isInt()?obj1.getInt():0;
			obj1.Free();
			if((firstChar<0)||(firstChar>255))
			{
				firstChar=0;
			}
			fontDict.lookup("LastChar",obj1);
			int lastChar=obj1.isInt()?obj1.getInt():255;
			obj1.Free();
			if((lastChar<0)||(lastChar>255))
			{
				lastChar=255;
			}

			// widths defined in PDF font
			var scale=type==GfxFontType.fontType3?fontMat[0]:0.001;
			fontDict.lookup("Widths",obj1);
			if(obj1.isArray())
			{
				// The fixed-width flag is set first and cleared as soon as any width differs from
				// the width at firstChar by more than 1e-5.
				flags|=fontFixedWidth;
				// A short Widths array trims lastChar: with FirstChar 32, LastChar 126 and 10
				// entries, lastChar becomes 41.
				if(obj1.arrayGetLength()<(lastChar-firstChar)+1)
				{
					lastChar=firstChar+obj1.arrayGetLength()-1;
				}
				for(int i=firstChar;i<=lastChar;++i)
				{
					obj1.arrayGet(i-firstChar,obj2);
					if(obj2.isNum())
					{
						widths[i]=obj2.getNum()*scale;
						if(System.Math.Abs(widths[i]-widths[firstChar])>0.00001)
						{
							flags&=~fontFixedWidth;
						}
					}
					obj2.Free();
				}
				// use widths from built-in font
			} else if(builtinFont!=null)
			{
				// this is a kludge for broken PDF files that encode char 32
				// as .notdef
				if(builtinFont.widths.getWidth("space",out ushort w))
				{
					widths[32]=0.001*w;
				}
				// Built-in widths are found by glyph name, so they depend on the enc table built
				// above.
				for(int i=0;i<256;++i)
				{
					if((enc[i]!=null)&&builtinFont.widths.getWidth(enc[i],out w))
					{
						widths[i]=0.001*w;
					}
				}
				// couldn't find widths -- use defaults
			} else
			{
				// Picks a substitute font index: 0 for fixed width, 4 for sans, 8 for serif, plus
				// 2 for bold and plus 1 for italic. A bold italic serif font gives 11.
				int baseFont;
				if(isFixedWidth())
				{
					baseFont=0;
				} else if(isSerif())
				{
					baseFont=8;
				} else
				{
					baseFont=4;
				}
				if(isBold())
				{
					baseFont+=2;
				}
				if(isItalic())
				{
					++baseFont;
				}
				builtinFont=BuiltinFontTables.builtinFontSubst[baseFont];


				// this is a kludge for broken PDF files that encode char 32
				// as .notdef
				if(builtinFont.widths.getWidth("space",out ushort w))
				{
					widths[32]=0.001*w;
				}
				for(int i=0;i<256;++i)
				{
					if((enc[i]!=null)&&builtinFont.widths.getWidth(enc[i],out w))
					{
						widths[i]=0.001*w;
					}
				}
			}
			obj1.Free();

			// ok is set only when the constructor runs to completion.
			ok=true;
		}

		/// <summary>
		/// Consumes exactly one byte: the code is that byte, the advance is its stored width, and
		/// the vertical advance and origin offsets are zero. len is not consulted.
		/// </summary>
		public override int getNextChar(byte[] s,int offset,int len,out int code,
			int[] u,int uSize,out int uLen,
			out double dx,out double dy,
			out double ox,out double oy)
		{
			code=s[offset]&0xff;
			uLen=ctu.mapToUnicode(code,u,uSize);
			dx=widths[code];
			dy=ox=oy=0;
			return 1;
		}
		public string[] Encoding { get { return enc; } }
		public CharCodeToUnicode ToUnicode { get { return ctu; } }
		public string getCharName(int code) { return enc[code]; }
		public bool HasEncoding { get { return hasEncoding; } }
		public bool UsesMacRomanEnc { get { return usesMacRomanEnc; } }
		public double getWidth(byte c) { return widths[c]; }

		// Reads the leading ASCII decimal digits of s, or 0 if there are none.
		private static int parseLeadingDigits(string s)
		{
			int n=0;
			while(n<s.Length&&s[n]>='0'&&s[n]<='9')
			{
				++n;
			}
			// Only the leading digit run is converted, so "12x" gives 12 and "x12" gives 0.
			return n>0?Convert.ToInt32(s.Substring(0,n)):0;
		}

		/// <summary>
		/// Maps each of the 256 codes to a glyph index in a TrueType font. It first chooses a cmap
		/// from the font's encoding state, then looks codes up through it, and finally falls back
		/// to glyph names for codes still at 0 or -1.
		/// </summary>
		public int[] getCodeToGIDMap(FoFiTrueType ff)
		{
			int cmapPlatform,cmapEncoding;
			int unicode=0;
			int n,code,cmap,unicodeCmap,macRomanCmap,msSymbolCmap,i;
			bool useMacRoman=false,useUnicode=false;
			string charName;

			var map=new int[256];
			for(i=0;i<256;++i)
			{
				map[i]=0;
			}
			n=ff.getNumCmaps();
			unicodeCmap=macRomanCmap=msSymbolCmap=-1;
			for(i=0;i<n;++i)
			{
				cmapPlatform=ff.getCmapPlatform(i);
				cmapEncoding=ff.getCmapEncoding(i);
				// For each kind, the last matching cmap wins: (3,1) or any platform-0 table counts
				// as Unicode, (1,0) as Mac Roman, and (3,0) as symbol.
				if((cmapPlatform==3&&cmapEncoding==1)||cmapPlatform==0)
				{
					unicodeCmap=i;
				} else if(cmapPlatform==1&&cmapEncoding==0)
				{
					macRomanCmap=i;
				} else if(cmapPlatform==3&&cmapEncoding==0)
				{
					msSymbolCmap=i;
				}
			}
			cmap=0;
			// With an encoding, the order is: Mac Roman when the font uses it, then Unicode for
			// non-symbolic or non-embedded fonts, then symbol, then Mac Roman. Without an
			// encoding, symbol is preferred, then Mac Roman, and otherwise the first cmap.
			if(hasEncoding)
			{
				if(usesMacRomanEnc&&macRomanCmap>=0)
				{
					cmap=macRomanCmap;
					useMacRoman=true;
				} else if((((flags&fontSymbolic)==0)||(embFontID.num<0))&&unicodeCmap>=0)
				{
					cmap=unicodeCmap;
					useUnicode=true;
				} else if((flags&fontSymbolic)!=0&&msSymbolCmap>=0)
				{
					cmap=msSymbolCmap;
				} else if((flags&fontSymbolic)!=0&&macRomanCmap>=0)
				{
					cmap=macRomanCmap;
				} else if(macRomanCmap>=0)
				{
					cmap=macRomanCmap;
					useMacRoman=true;
				}
			} else if(msSymbolCmap>=0)
			{
				cmap=msSymbolCmap;
			} else if(macRomanCmap>=0)
			{
				cmap=macRomanCmap;
			}

			// Glyph names are converted to Mac Roman codes. A code of 0 leaves the glyph index at
			// 0, and codes with no name get -1.
			if(useMacRoman)
			{
				for(i=0;i<256;++i)
				{
					if((charName=enc[i])!=null)
					{
						if((code=GlobalParams.globalParams.getMacRomanCharCode(charName))!=0)
						{
							map[i]=ff.mapCodeToGID(cmap,code);
						}
					} else
					{
						map[i]=-1;
					}
				}
			} else if(useUnicode)
			{
				for(i=0;i<256;++i)
				{
					// The Unicode value comes from the glyph name table, else from ctu. Codes that
					// neither source maps get -1.
					if((charName=enc[i])==null||(unicode=GlobalParams.globalParams.mapNameToUnicode(charName))==0)
					{
						var uBuf=new int[] { unicode };
						if(ctu.mapToUnicode(i,uBuf,1)==0)
						{
							map[i]=-1;
							continue;
						}
						unicode=uBuf[0];
					}
					map[i]=ff.mapCodeToGID(cmap,unicode);
				}
			} else
			{
				for(i=0;i<256;++i)
				{
					// Raw codes are tried first; a miss retries at 0xf000 plus the code, so code
					// 0x41 becomes 0xF041.
					if((map[i]=ff.mapCodeToGID(cmap,i))==0)
					{
						// some (non-embedded) fonts don't use the standard encodings
						// but have an otherwise reasonable encoding (over 0xf000)
						map[i]=ff.mapCodeToGID(cmap,0xf000+i);
					}
				}
			}

			// try the 'post' table if the font has glyph names
			for(i=0;i<256;++i)
			{
				// Entries at 0 or -1 are looked up by glyph name in the font's post table.
				if(map[i]<=0)
				{
					if((charName=enc[i])!=null)
					{
						map[i]=ff.mapNameToGID(charName);
					}
				}
			}

			return map;
		}

		public Dict CharProcs { get { return charProcs.isDict()?charProcs.getDict():null; } }

		/// <summary>
		/// Fills proc with the Type 3 glyph stream named by enc[code], or with a null object when
		/// the code has no name or there is no CharProcs dictionary. It returns the same proc
		/// instance.
		/// </summary>
		public PdfObject getCharProc(int code,PdfObject proc)
		{
			if((enc[code]!=null)&&(charProcs.isDict()))
			{
				charProcs.dictLookup(enc[code],proc);
			} else
			{
				proc.initNull();
			}
			return proc;
		}

		public Dict getResources() { return resources.isDict()?resources.getDict():null; }

		private string[] enc=new string[256]; // char code --> char name
													 // (NULL for undefined glyphs)

		private bool[] encFree=new bool[256]; // true if the char name came from the
														//   embedded font file or the Differences array

		private bool hasEncoding;
		/// <summary>
		/// Set only when Encoding or its BaseEncoding names MacRomanEncoding. Together with
		/// hasEncoding it steers cmap selection in getCodeToGIDMap.
		/// </summary>
		private bool usesMacRomanEnc;

		private CharCodeToUnicode ctu; // char code --> Unicode

		private double[] widths=new double[256]; // character widths

		private PdfObject charProcs=new PdfObject(); // Type 3 content streams
		private PdfObject resources=new PdfObject(); // Type 3 resources
	}
}
