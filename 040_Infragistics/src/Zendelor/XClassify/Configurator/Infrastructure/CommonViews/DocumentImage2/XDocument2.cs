/*
 * Holds a multi-page document image and its optional free-text recognition result for display, as
 * a map of XPage2 objects keyed by zero-based page index, onto which word, token and region
 * overlays are loaded. LoadFromTiffFile copies the source TIFF into a per-instance temp file,
 * reads it into an image collection and creates one page per image. LoadFreetext either sets
 * display flags and rotation on each page or rebuilds each page's word list, and creates blank
 * pages when no image is loaded. The overlay loaders walk keys 0 to Count-1 directly, so page keys
 * must be contiguous from zero. Point lookups query the stored free-text result through a reco
 * index derived from the stored free-text id.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;

using Zendelor.DraneLio2.Interop;
using Zendelor.DRecoResult.Interop;

using Zendelor.XClassify.Runtime;

using System.Drawing;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DocumentImage2
{
	public class XDocument2 : IDisposable
	{
		/// <summary>
		/// The Win32 OutputDebugString call sends the trace text to an attached debugger; both
		/// safeTrace overloads write through it.
		/// </summary>
		[DllImport("kernel32.dll", EntryPoint = "OutputDebugString")] private static extern void OutputDebugString(string lpOutputString);

		private bool					_disposed;
		/// <summary>
		/// Loops index this map with [pageIndex] for 0..Count-1, so a gap in the keys would throw
		/// KeyNotFoundException.
		/// </summary>
		private Dictionary<int, XPage2> _Pages = new Dictionary<int, XPage2>();
		/// <summary>
		/// Reset and LoadFromTiffFile set this to null, and LoadFreetext treats null together with
		/// an empty page map as a document with text but no image.
		/// </summary>
		private Images					_Images = new ImagesClass();
		private bool					_freetextLoaded = false;
		/// <summary>
		/// Kept with _freetextId for later point lookups; getRecoIndex returns -1 unless both are
		/// set.
		/// </summary>
		private Pages					_ftResult = null;
		private string					_freetextId = null;
		private bool					_WordsLoaded = false;
		private bool					_XTokensLoaded = false; 

		/// <summary>
		/// One temp path per instance, overwritten by every TIFF load and deleted on Dispose.
		/// </summary>
		private string _tempTiffFile = null;

		public XDocument2()
		{
            // Path.GetTempFileName creates an empty file on disk, so the temp file exists from
            // construction on.
            _tempTiffFile = Path.GetTempFileName();
            safeTrace("ctor: use temp file " + _tempTiffFile);
		}

		/// <summary>
		/// Drops the free-text result on every call, but clears images, the page map and the temp
		/// file only on the first call; IO and access errors while deleting are traced and
		/// swallowed so disposal does not throw for them.
		/// </summary>
		private void Dispose(bool disposing)
		{
			_ftResult = null;
			safeTrace("Dispose", "disposing=" + disposing);

			if (!this._disposed)
			{
				if (this._Images != null)
				{
					this._Images.Clear();
				}
				this._Pages = null;
				try
				{
					if ((_tempTiffFile != null)  &&  File.Exists(_tempTiffFile))
					{
						FileInfo fi = new FileInfo(_tempTiffFile);
						// Deleting a read-only file raises UnauthorizedAccessException, so the
						// flag is cleared first.
						if (fi.IsReadOnly)
						{
							fi.IsReadOnly = false;
						}
						fi.Delete();
					}
				}
				catch (IOException ex)
				{
					safeTrace("Dispose", "temp file not deleted: " + ex.Message);
				}
				catch (UnauthorizedAccessException ex)
				{
					safeTrace("Dispose", "temp file not deleted: " + ex.Message);
				}
			}
			this._disposed = true;
		}

		public void Dispose()
		{
		    Dispose(true);
		    // Take object off finalization queue
		    GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Returns to an empty state: the id becomes empty, which getRecoIndex treats as no free
		/// text, and _Images becomes null, so a later LoadFreetext without a TIFF builds blank
		/// pages. The temp file is kept for reuse.
		/// </summary>
		public void Reset()
		{
			_ftResult = null;
			_freetextLoaded = false;
			_freetextId = string.Empty;

			_WordsLoaded = false;
			_XTokensLoaded = false;
			
			foreach (XPage2 page in _Pages.Values)
			{
				page.Clear();
			}

			_Pages.Clear();

			if (_Images != null)
			{
				_Images.Clear();
				_Images = null;
			}
		}

		public void ResetPageImages(Boolean showOriginalImage)
		{
			foreach (XPage2 page in _Pages.Values)
			{
				page.ResetImage(showOriginalImage);
			}
		}

		public bool FreetextLoaded
		{
			get {return _freetextLoaded;}
		}

		public string FreetextId
		{
			get {return _freetextId;}
		}

		public bool WordsLoaded
		{
			get {return _WordsLoaded;}
		}

		public bool XTokensLoaded
		{
			get {return _XTokensLoaded;}
		}

		public int PageCount
		{
			get {return _Pages.Count;}
		}

		/// <summary>
		/// Returns null for an index out of range or without an entry; with 3 pages, -1 and 3 both
		/// give null.
		/// </summary>
		public XPage2 GetPage(int index)
		{
			if ((index >= 0)  &&  (index < _Pages.Count))
			{
				XPage2 page = null;

				if (_Pages.TryGetValue(index, out page))
				{
					return page;
				}
			}

			return null;
		}

		/// <summary>
		/// Replaces each page's WordTokens with the words whose token has exactly one bounding box
		/// on that page; words spanning several boxes are skipped. Box edges are inclusive, so Left
		/// 10 and Right 19 give width 10. Always returns true.
		/// </summary>
		public bool LoadXTokenUniverseWords(List<TokenHitInfo> tokenList)
		{
			_WordsLoaded = true;

			for (int pageIndex = 0; pageIndex <= _Pages.Count - 1; pageIndex ++)
			{
				XPage2 page = _Pages[pageIndex];
				page.WordTokens.Clear();

				foreach (TokenHitInfo hitInfo in tokenList)
				{
					TokenMatchInfo.WordToken wToken = hitInfo.WordToken;

					if (wToken.BoundingBoxCollection.Count == 1)
					{
						TokenMatchInfo.BoundingBox box = wToken.BoundingBoxCollection[0];
						if (box.Page == pageIndex)
						{
							XWord word = new XWord();
							Rectangle rc = new Rectangle(box.Left, box.Top, box.Right-box.Left+1, box.Bottom-box.Top+1);
							word.BoundingBox = rc;
							word.Text = wToken.Word;
							page.WordTokens.Add(word);
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Appends to each page's XTokens without clearing them. A match with no Word yields one
		/// XWord per fragment on the page; a match with a Word is merged into one rectangle per
		/// line band and skipped when it overlaps the word last added for the same token.
		/// </summary>
		public bool LoadXTokens(List<TokenHitInfo> tokenList, int xtokenTypeId)
		{
			_XTokensLoaded = true;

			for (int pageIndex = 0; pageIndex <= _Pages.Count - 1; pageIndex++)
			{
				XPage2 page = _Pages[pageIndex];

				foreach (TokenHitInfo hitInfo in tokenList)
				{
					int	  count = 0;

					TokenMatchInfo.XToken	xtoken = hitInfo.XToken;
					XWord addedXword = null;

					foreach (TokenMatchInfo.Match match in xtoken.MatchCollection)
					{
						if (match.MatchFragmentCollection.Count > 0)
						{
							if (string.IsNullOrEmpty(match.Word))
							{ 
								foreach (TokenMatchInfo.MatchFragment fragment in match.MatchFragmentCollection)
								{
									if (fragment.Page == pageIndex)
									{
										TokenMatchInfo.BoundingBox box = fragment;
										// FromLTRB makes Right exclusive here, unlike the +1
										// widths used by the word and region loaders.
										Rectangle rc = Rectangle.FromLTRB(box.Left, box.Top, box.Right, box.Bottom);
										XWord word = new XWord();
										word.BoundingBox = rc;
										word.Text = fragment.Text;
										word.XTokenName = hitInfo.Name;
										word.XTokenTypeId = xtokenTypeId;			// needed to color words by type
										page.XTokens.Add(word);
										count++;
									}
								}
							}
							else
							{
								Rectangle matchRc = Rectangle.Empty;
								TokenMatchInfo.BoundingBox box = match.MatchFragmentCollection[0];
								matchRc = Rectangle.FromLTRB(box.Left, box.Top, box.Right, box.Bottom);
								foreach (TokenMatchInfo.MatchFragment fragment in match.MatchFragmentCollection)
								{
									// Band test: the strip from x 0 to 1000 between the fragment's
									// top and bottom hits matchRc when their vertical ranges
									// overlap. First fragment (100,50)-(180,70) and a second at
									// (200,52)-(260,72) merge into (100,50)-(260,72); a fragment
									// at top 120 stays out. Fragments from every page are tested
									// here.
									Rectangle rcSame = Rectangle.FromLTRB(0, fragment.Top, 1000, fragment.Bottom);
									if (matchRc.IntersectsWith(rcSame))
									{
										matchRc = Rectangle.Union(matchRc, Rectangle.FromLTRB(fragment.Left, fragment.Top, fragment.Right, fragment.Bottom));
									}
								}

								// addedXword is reset per token hit but shared by its matches, so
								// a later match overlapping an earlier one is dropped.
								if ((addedXword != null)  &&  matchRc.IntersectsWith(addedXword.BoundingBox))
								{
									safeTrace("LoadXTokens", "  ignore match " + match.Word + " due overlapping");
									continue;
								}

								// Every fragment on the page would get the same matchRc, so once
								// one word is added, the next fragments intersect it and are
								// skipped when the rectangle is non-empty.
								foreach (TokenMatchInfo.MatchFragment fragment in match.MatchFragmentCollection)
								{
									if (fragment.Page == pageIndex)
									{
										box = fragment;
										if ((addedXword != null)  &&  matchRc.IntersectsWith(addedXword.BoundingBox))
										{
											continue;
										}
										Rectangle rc = matchRc;

										XWord word = new XWord();
										word.BoundingBox = rc;
										word.Text = match.Word;
										word.XTokenName = hitInfo.Name;
										if (!string.IsNullOrEmpty(match.FullType))
										{
											// With name Amount and full type T the name becomes
											// Amount 'T'.
											word.XTokenName += " '" + match.FullType + "'";
										}
										word.XTokenTypeId = xtokenTypeId;			// needed to color words by type
										page.XTokens.Add(word);
										count++;

										safeTrace("LoadXTokens", "  add match " + match.Word + " " + rc.ToString());
										addedXword = word;
									}
								}
							}
						}
						// Runs inside the match loop, so it logs the running count after each
						// match.
						safeTrace("LoadXTokens", count.ToString() + " matches created for " + hitInfo.Name);
					}
				}
			}
			return true;
		}

		public void ClearCustomRegions(int xtokenTypeId)
		{
			for (int pageIndex = 0; pageIndex <= _Pages.Count - 1; pageIndex++)
			{
				// Empties custom regions on every page, leaving words and tokens as they are.
				XPage2 page = _Pages[pageIndex];
				page.CustomRegions.Clear();
			}
		}

		/// <summary>
		/// Replaces each page's CustomRegions with the regions whose PageIndex matches it, taking
		/// the tooltip as the token name and setting the XTokensLoaded flag.
		/// </summary>
		public void LoadCustomRegions(DocImageViewEventArgs.DocumentRegionCollection regionColl, int xtokenTypeId)
		{
			_XTokensLoaded = true;

			for (int pageIndex = 0; pageIndex <= _Pages.Count - 1; pageIndex++)
			{
				XPage2 page = _Pages[pageIndex];
				page.CustomRegions.Clear();

				foreach (DocImageViewEventArgs.DocumentRegion region in regionColl)
				{
					if (region.PageIndex == pageIndex)
					{
						Rectangle hitRect = region.BoundingBox;
						XWord word = new XWord();
						Rectangle rc = new Rectangle(hitRect.Left, hitRect.Top, hitRect.Right-hitRect.Left+1, hitRect.Bottom-hitRect.Top+1);
						// Inclusive box (10,20)-(29,39) gives a 20x20 rectangle at (10,20), which
						// Inflate(2,2) grows to 24x24 at (8,18).
						rc.Inflate(2,2);
						word.BoundingBox = rc;
						word.Text = region.Text;
						word.XTokenTypeId = xtokenTypeId;			// needed to color words by type
						word.XTokenName = region.TooltipText;
						page.CustomRegions.Add(word);
					}
				}
			}
		}

		public bool LoadFreetext(Pages ftResult, string freetextId, bool showOriginalImage, bool loadStruct)
		{
			// _freetextLoaded is set only by a structural load with a valid reco index, so calls
			// with loadStruct false never cause this early return.
			if ((_freetextLoaded == true)  &&  (_freetextId == freetextId))
			{
				return true;
			}

			// Stored before the page loop because getRecoIndex reads these fields.
			_ftResult = ftResult;
			_freetextId = freetextId;

			// handle special case: project without image but FT only
			if ((_Images == null)  &&  (_Pages.Count < 1))
			{
				safeTrace("LoadFreetext: missing image");
				int imgWidth = 2500;
				int imgHeight = 3500;
				if (ftResult.GetPageCount() > 0)
				{
					imgWidth  = ftResult.GetPageWidth(0);
					imgHeight = ftResult.GetPageHeight(0);
				}

				// One empty image object is shared by all blank pages, one page per free-text
				// page.
				Zendelor.DraneLio2.Interop.Image dummyImage = new ImageClass();

				for (int pageIndex = 0; pageIndex < ftResult.GetPageCount(); pageIndex++)
				{
					XPage2 page = new XPage2(dummyImage, pageIndex);
					_Pages.Add(pageIndex, page);
				}
			}

			safeTrace("LoadFreetext:");

			for (int pageIndex = 0; pageIndex < _Pages.Count; pageIndex++)
			{
				XPage2 page = _Pages[pageIndex];
				int recoIndex = getRecoIndex(pageIndex);
				int numLines = ftResult.GetLineCount(pageIndex, recoIndex);
				
				// Without loadStruct only the display flag and the page rotation are set; with it,
				// the page's Words are rebuilt from every line when the reco index is valid, using
				// Right-Left widths without +1.
				if (!loadStruct)
				{
					page.ShowOriginalImage = showOriginalImage;
					page.RotationAngleFromFreeText = (float)ftResult.GetPageRotation(pageIndex);
				}
				else
				{
					if (recoIndex >= 0)
					{
						page.Words.Clear();
						for (int lineIndex = 0; lineIndex < numLines; lineIndex ++)
						{
							Array words =  (Array)ftResult.GetLine(pageIndex, recoIndex, lineIndex);
							// GetLine returns an array of word indexes whose lower bound is read
							// from the array rather than assumed to be zero.
							for (int wordIndex = words.GetLowerBound(0); wordIndex <= words.GetUpperBound(0); wordIndex ++)
							{
								XWord word = new XWord();
								Box freetextBox = ftResult.GetWordBox(pageIndex, recoIndex, ((int)words.GetValue(wordIndex)));
								Rectangle rc = new Rectangle(freetextBox.GetLeft(), freetextBox.GetTop(), freetextBox.GetRight() - freetextBox.GetLeft(), freetextBox.GetBottom() - freetextBox.GetTop());
								word.BoundingBox = new Rectangle(freetextBox.GetLeft(), freetextBox.GetTop(), freetextBox.GetRight() - freetextBox.GetLeft(), freetextBox.GetBottom() - freetextBox.GetTop());
								word.Text = getFreeTextWord(ftResult, pageIndex, recoIndex, ((int)words.GetValue(wordIndex)));

								page.Words.Add(word);
								// Releasing each box's COM wrapper right after use avoids holding
								// one per word until garbage collection.
								Marshal.ReleaseComObject(freetextBox);
								freetextBox = null;
							}
						}

						_freetextLoaded = true;
					}
				}
			}
			safeTrace("LoadFreetext: done");
			return true;
		}

		/// <summary>
		/// Gives -1 when no result is stored or the id is null or empty; otherwise the recognition
		/// result maps the page and id to its reco index.
		/// </summary>
		private int getRecoIndex(int pageIndex)
		{
			if ((_ftResult == null) || (string.IsNullOrEmpty(_freetextId)))
			{
				return -1;
			}
			else
			{
				return _ftResult.GetRecoIndex(pageIndex, _freetextId);
			}
		}

		/// <summary>
		/// Fetches the text at the maximum retrieval level; null or empty text is returned
		/// unchanged.
		/// </summary>
		private string getFreeTextWord(Pages ftResult, int pageIndex, int recoIndex, int wordIndex)
		{
			string ftWord = ftResult.GetWordText(pageIndex, recoIndex, wordIndex, FreeTextDataRetrievalLevel.MaximizeDataRetrieval);

			if (!string.IsNullOrEmpty(ftWord))
			{
				ftWord = ftWord.Replace((char)0x0001, '@');
			}

			return ftWord;
		}

		/// <summary>
		/// Queries a zero-size rectangle at the point and joins all touching words with newlines;
		/// returns an empty string when no result is stored, the reco index is negative or nothing
		/// touches the point.
		/// </summary>
		public string GetWord(int pageIndex, Point ptNeededCoord)
		{
			string ftWord = string.Empty;
			if (_ftResult != null)
			{
				int recoIndex = getRecoIndex(pageIndex);
				if (recoIndex >= 0)
				{
					Array outWords = (Array)_ftResult.GetTouchingWords(pageIndex, recoIndex, ptNeededCoord.X, ptNeededCoord.Y, ptNeededCoord.X, ptNeededCoord.Y);
					if (outWords != null)
					{
						for (int index = 0; index < outWords.Length; index++)
						{
							if (ftWord.Length > 0)
							{
								ftWord += Environment.NewLine;	
							}
							ftWord += getFreeTextWord(_ftResult, pageIndex, recoIndex, (int)outWords.GetValue(index));
						}
					}
				}
			}
			return ftWord;
		}

		/// <summary>
		/// Returns the first touching word with non-empty text, its box widened with +1 as
		/// inclusive edges, or null when none is found.
		/// </summary>
		public XWord GetXWord(int pageIndex, Point ptNeededCoord)
		{
			if (_ftResult != null)
			{
				int recoIndex = getRecoIndex(pageIndex);
				Array outWords = (Array)_ftResult.GetTouchingWords(pageIndex, recoIndex, ptNeededCoord.X, ptNeededCoord.Y, ptNeededCoord.X, ptNeededCoord.Y);
				if (outWords != null)
				{
					for (int index = 0; index < outWords.Length; index++)
					{
						XWord word = new XWord();
						word.Text = getFreeTextWord(_ftResult, pageIndex, recoIndex, (int)outWords.GetValue(index));
						if (!string.IsNullOrEmpty(word.Text))
						{
							Box ftWordBox = _ftResult.GetWordBox(pageIndex, recoIndex, (int)outWords.GetValue(index));
							word.BoundingBox = new Rectangle(ftWordBox.GetLeft(), ftWordBox.GetTop(), ftWordBox.GetRight()-ftWordBox.GetLeft()+1, ftWordBox.GetBottom()-ftWordBox.GetTop()+1);
							return word;
						}
					}
				}
			}

			return null;
		}

		/// <summary>
		/// Resets first, so a missing path returns false and leaves the document empty. The source
		/// is copied over the temp file and the images are read from that copy; an access error is
		/// traced and rethrown, and other exceptions propagate.
		/// </summary>
		public bool LoadFromTiffFile(string path)
		{
			Reset();

			if (_Images != null)
			{
				_Images.Clear();
				_Images = null;
			}

			if (!File.Exists(path))
			{
				return false;
			}
			try
			{
				if (File.Exists(_tempTiffFile))
				{
					FileInfo fi = new FileInfo(_tempTiffFile);
					if (fi.IsReadOnly)
					{
						fi.IsReadOnly = false;
					}
					fi.Delete();
				}
				File.Copy(path, _tempTiffFile, true);
			}
			catch (UnauthorizedAccessException ex)
			{
				safeTrace("LoadFromTiffFile failed: " + ex.ToString());
				throw;
			}
			_Images = new ImagesClass();
			_Images.ReadFromFile(_tempTiffFile);
			if (_Images == null)
			{
				return false;
			}

			int tiffPageCount = _Images.Count;

			// One page per image, keyed by its position, which keeps the keys contiguous from
			// zero.
			for (int index = 0; index < tiffPageCount; index++)
			{
				Zendelor.DraneLio2.Interop.Image myImage = new ImageClass();
				myImage = _Images[index];
				XPage2 page = new XPage2(myImage, index);
				_Pages.Add(index, page);
			}
			return true;
		}

		/// <summary>
		/// Prefixes a fixed tag and appends a newline so each trace appears as a separate debugger
		/// line.
		/// </summary>
		private void safeTrace(string source)
		{
			OutputDebugString("SolutionDesigner::CommonViews::XDocument::" + source + Environment.NewLine);
		}

		private void safeTrace(string source, string message)
		{
			OutputDebugString("SolutionDesigner::CommonViews::XDocument::" + source + ": " + message + Environment.NewLine);
		}
	}
}
