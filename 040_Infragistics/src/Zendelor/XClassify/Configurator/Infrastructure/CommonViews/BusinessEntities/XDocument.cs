/*
 * Holds a multi-page document image and the overlay boxes drawn on its pages: recognized words,
 * token hits and custom regions. LoadFromTiffFile copies the source into a private temp file,
 * loads it and creates one XPage per frame. LoadFreetext can instead build pages on a blank bitmap
 * sized from the recognition result. Once pages exist, the loaders walk page indices 0 to Count-1
 * and add XWord boxes for items whose page number matches. The recognition result and its id are
 * kept so that GetWord and GetXWord can query words at a point, and Reset clears all of this
 * state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using Zendelor.DRecoResult.Interop;
using Zendelor.XClassify.CLIX.Config;
using TokenMatchInfo = Zendelor.XClassify.CLIX.Config.TokenMatchInfo;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities
{
	public class XDocument : IDisposable
	{
		/// <summary>
		/// Guards the cleanup in Dispose so a second call does not dispose the image or delete the
		/// temp file again.
		/// </summary>
		private bool _disposed;
		/// <summary>
		/// Shared by every page that LoadFromTiffFile creates, and disposed by Reset,
		/// LoadFromTiffFile and Dispose.
		/// </summary>
		private Image _Image;
		private bool _freetextLoaded = false;
		private string _freetextId;
		/// <summary>
		/// Result from the last LoadFreetext that passed the shortcut; getRecoIndex, GetWord and
		/// GetXWord query it, and Reset and Dispose set it to null.
		/// </summary>
		private Pages _ftResult;
		private bool _WordsLoaded = false;
		private bool _XTokensLoaded = false;
		/// <summary>
		/// Path of the private copy of the loaded image; it is created in the constructor,
		/// overwritten by LoadFromTiffFile and deleted by Dispose.
		/// </summary>
		private string _tempTiffFile;

        [DllImport("kernel32.dll")]
        private static extern void OutputDebugString(string lpOutputString);

		public XDocument()
		{
			// Path.GetTempFileName creates a zero-byte file, so a file exists on disk from
			// construction until Dispose.
			_tempTiffFile = Path.GetTempFileName();
			safeTrace("ctor: use temp file " + _tempTiffFile);
		}

		/// <summary>
		/// Keyed by zero-based page index; the loaders read _Pages[i] for i from 0 to Count-1,
		/// which relies on both page-creating methods adding keys contiguously from 0.
		/// </summary>
		private Dictionary<int, XPage> _Pages = new Dictionary<int, XPage>();

		/// <summary>
		/// Cleans up the same way whatever disposing is; a failed delete of the temp file is only
		/// traced, so Dispose does not throw for IO or access errors.
		/// </summary>
		private void Dispose(bool disposing)
		{
			_ftResult = null;
			safeTrace("Dispose", "disposing=" + disposing);

			if (!_disposed)
			{
				if (_Image != null)
				{
					_Image.Dispose();
				}
				try
				{
					File.Delete(_tempTiffFile);
				}
				catch (IOException ex)
				{
					safeTrace("Dispose", "temp file not deleted: " + ex.Message);
				}
				catch (UnauthorizedAccessException ex)
				{
					safeTrace("Dispose", "temp file not deleted: " + ex.Message);
				}
				_Pages = null;
			}
			_disposed = true;
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Returns to the unloaded state but keeps _tempTiffFile, which the next LoadFromTiffFile
		/// reuses; each page is cleared before the dictionary is emptied.
		/// </summary>
		public void Reset()
		{
			_ftResult = null;
			_freetextLoaded = false;
			_freetextId = string.Empty;
			_WordsLoaded = false;
			_XTokensLoaded = false;
			using (var enumerator = _Pages.Values.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					enumerator.Current.Clear();
				}
			}
			_Pages.Clear();
			if (_Image != null)
			{
				_Image.Dispose();
				_Image = null;
			}
		}

		public void ResetPageImages(bool showOriginalImage)
		{
			using (var enumerator = _Pages.Values.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					XPage page = enumerator.Current;
					page.ResetImage(showOriginalImage);
				}
			}
		}

		public bool FreetextLoaded
		{
			get
			{
				return _freetextLoaded;
			}
		}
		public string FreetextId
		{
			get
			{
				return _freetextId;
			}
		}
		public bool WordsLoaded
		{
			get
			{
				return _WordsLoaded;
			}
		}

		public bool XTokensLoaded
		{
			get
			{
				return _XTokensLoaded;
			}
		}

		public int PageCount
		{
			get
			{
				return _Pages.Count;
			}
		}

		/// <summary>
		/// Returns null for an out-of-range index or a missing key instead of throwing as the
		/// dictionary indexer would.
		/// </summary>
		public XPage GetPage(int index)
		{
			if (index >= 0 && index < _Pages.Count)
			{
				XPage result;
				if (_Pages.TryGetValue(index, out result))
				{
					return result;
				}
			}
			return null;
		}

		/// <summary>
		/// Rebuilds each page's WordTokens from the tokens whose word has exactly one bounding box
		/// on that page; words with zero or several boxes are skipped. The work is pages times
		/// tokens, and the method always returns true.
		/// </summary>
		public bool LoadXTokenUniverseWords(List<TokenHitInfo> tokenList)
		{
			_WordsLoaded = true;
			for (int i = 0; i <= _Pages.Count - 1; i++)
			{
				XPage page = _Pages[i];
				page.WordTokens.Clear();
				using (List<TokenHitInfo>.Enumerator enumerator = tokenList.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						TokenHitInfo tokenHit = enumerator.Current;
						TokenMatchInfo.WordToken wordToken = tokenHit.WordToken;
						if (wordToken.BoundingBoxCollection.Count == 1)
						{
							TokenMatchInfo.BoundingBox boundingBox = wordToken.BoundingBoxCollection[0];
							if (boundingBox.Page == i)
							{
								XWord word = new XWord();
								// Right and Bottom are treated as inclusive, hence the +1: Left 10
								// and Right 19 give width 10, and Inflate(2, 2) then makes x 8 and
								// width 14.
								Rectangle bounds = new Rectangle(boundingBox.Left, boundingBox.Top, boundingBox.Right - boundingBox.Left + 1, boundingBox.Bottom - boundingBox.Top + 1);
								bounds.Inflate(2, 2);
								word.BoundingBox = bounds;
								word.Text = wordToken.Word;
								page.WordTokens.Add(word);
							}
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Appends to page.XTokens without clearing it, so calls for different type ids accumulate.
		/// A match with no Word adds one box per fragment on the page; a match with a Word adds one
		/// combined box.
		/// </summary>
		public bool LoadXTokens(List<TokenHitInfo> tokenList, int xtokenTypeId)
		{
			_XTokensLoaded = true;
			for (int i = 0; i <= _Pages.Count - 1; i++)
			{
				XPage page = _Pages[i];
				using (List<TokenHitInfo>.Enumerator enumerator = tokenList.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						TokenHitInfo tokenHit = enumerator.Current;
						// Counts the highlights added for this token on the current page; it is
						// traced after each match, so the traced figure is a running total.
						int matchCount = 0;
						TokenMatchInfo.XToken xToken = tokenHit.XToken;
						XWord lastWord = null;
						foreach (TokenMatchInfo.Match match in xToken.MatchCollection)
						{
							if (match.MatchFragmentCollection.Count > 0)
							{
								if (string.IsNullOrEmpty(match.Word))
								{
									foreach (TokenMatchInfo.MatchFragment fragment in match.MatchFragmentCollection)
									{
										if (fragment.Page == i)
										{
											TokenMatchInfo.BoundingBox boundingBox = fragment;
											// FromLTRB treats Right and Bottom as exclusive,
											// unlike the +1 construction in the other loaders:
											// Left 10 and Right 19 give width 9.
											Rectangle bounds = Rectangle.FromLTRB(boundingBox.Left, boundingBox.Top, boundingBox.Right, boundingBox.Bottom);
											bounds.Inflate(2, 2);
											XWord word = new XWord();
											word.BoundingBox = bounds;
											word.Text = fragment.Text;
											word.XTokenName = tokenHit.Name;
											word.XTokenTypeId = xtokenTypeId;
											page.XTokens.Add(word);
											matchCount++;
										}
									}
								}
								else
								{
									// The combined box starts as the first fragment's box and
									// grows by union with each fragment that overlaps the first
									// fragment's line, so fragments on later lines are left out.
									Rectangle all_bounds = Rectangle.Empty;
									TokenMatchInfo.BoundingBox firstFragmentBox = match.MatchFragmentCollection[0];
									all_bounds = Rectangle.FromLTRB(firstFragmentBox.Left, firstFragmentBox.Top, firstFragmentBox.Right, firstFragmentBox.Bottom);

									foreach (TokenMatchInfo.MatchFragment fragment in match.MatchFragmentCollection)
									{
										// Spans x 0 to 1000 over the first fragment's rows. With
										// the first fragment at Top 100 and Bottom 120, a fragment
										// at 110 to 130 joins the box but one at 125 to 140 does
										// not, nor does one lying wholly right of x 1000.
										Rectangle first_line_bounds = Rectangle.FromLTRB(0, firstFragmentBox.Top, 1000, firstFragmentBox.Bottom);
										TokenMatchInfo.BoundingBox fragmentBox = fragment;
										Rectangle fragment_bounds = Rectangle.FromLTRB(fragmentBox.Left, fragmentBox.Top, fragmentBox.Right, fragmentBox.Bottom);

										if (fragment_bounds.IntersectsWith(first_line_bounds))
										{
											all_bounds = Rectangle.Union(all_bounds, fragment_bounds);
										}
									}

									// lastWord is the last highlight added for this token on this
									// page; a match whose combined box overlaps it is skipped, so
									// overlapping matches of one token do not stack.
									if (lastWord != null)
									{
										if (all_bounds.IntersectsWith(lastWord.BoundingBox))
										{
											//an overlapping token highlight already exists, ignore this token
											safeTrace("LoadXTokens", "  ignore match " + match.Word + " due overlapping");
											continue;
										}
									}

									// The combined box is added only when at least one fragment of
									// the match lies on page i.
									foreach (TokenMatchInfo.MatchFragment fragment in match.MatchFragmentCollection)
									{
										if (fragment.Page == i)
										{
											// The overlap test is repeated here because lastWord
											// changes after the first fragment on this page is
											// added, so a match with several fragments on the page
											// adds only one highlight.
											if (lastWord == null || !all_bounds.IntersectsWith(lastWord.BoundingBox))
											{
												Rectangle bounds = all_bounds;
												bounds.Inflate(2, 2);

												XWord word = new XWord();
												word.BoundingBox = bounds;
												word.Text = match.Word;
												word.XTokenName = tokenHit.Name;
												if (!string.IsNullOrEmpty(match.FullType))
												{
													// For example, name Amount and full type Currency
													// give the name "Amount 'Currency'".
													word.XTokenName += " '" + match.FullType + "'";
												}

												word.XTokenTypeId = xtokenTypeId;
												page.XTokens.Add(word);
												matchCount++;

												safeTrace("LoadXTokens", "  add match " + match.Word + " " + bounds.ToString());

												lastWord = word;
											}
										}
									}
								}
							}
							safeTrace("LoadXTokens", matchCount.ToString() + " matches created for " + tokenHit.Name);
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Empties CustomRegions on every page.
		/// </summary>
		public void ClearCustomRegions(int xtokenTypeId)
		{
			for (int i = 0; i <= _Pages.Count - 1; i++)
			{
				XPage page = _Pages[i];
				page.CustomRegions.Clear();
			}
		}

		/// <summary>
		/// Replaces each page's CustomRegions with the regions whose PageIndex matches; regions
		/// outside 0 to Count-1 are dropped. It also sets _XTokensLoaded, so XTokensLoaded is true
		/// after this call even if LoadXTokens never ran.
		/// </summary>
		public void LoadCustomRegions(DocImageViewEventArgs.DocumentRegionCollection regionColl, int xtokenTypeId)
		{
			_XTokensLoaded = true;
			for (int i = 0; i <= _Pages.Count - 1; i++)
			{
				XPage page = _Pages[i];
				page.CustomRegions.Clear();
				using (IEnumerator<DocImageViewEventArgs.DocumentRegion> enumerator = regionColl.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						DocImageViewEventArgs.DocumentRegion region = enumerator.Current;
						if (region.PageIndex == i)
						{
							Rectangle boundingBox = region.BoundingBox;
							XWord word = new XWord();
							// The same inclusive +1 and 2-pixel inflate as
							// LoadXTokenUniverseWords; the region's TooltipText becomes the
							// XTokenName.
							Rectangle bounds = new Rectangle(boundingBox.Left, boundingBox.Top, boundingBox.Right - boundingBox.Left + 1, boundingBox.Bottom - boundingBox.Top + 1);
							bounds.Inflate(2, 2);
							word.BoundingBox = bounds;
							word.Text = region.Text;
							word.XTokenTypeId = xtokenTypeId;
							word.XTokenName = region.TooltipText;
							page.CustomRegions.Add(word);
						}
					}
				}
			}
		}

		/// <summary>
		/// The shortcut only fires after a loadStruct call has set _freetextLoaded, so calls with
		/// loadStruct false always run in full. Without loadStruct only the view settings are
		/// applied; with it, each page that has a reco index gets its Words rebuilt.
		/// </summary>
		public bool LoadFreetext(Pages ftResult, string freetextId, bool showOriginalImage, bool loadStruct)
		{
			//strategy: 
			//if _freetextId has changed or _freetextLoaded is false then reload all; 
			//else nothing to do
			if (_freetextLoaded && _freetextId == freetextId)
			{
				return true;
			}

			// These are stored before the loop because getRecoIndex reads the fields, not the
			// parameters.
			_ftResult = ftResult;
			_freetextId = freetextId;

			if (_Image == null && _Pages.Count < 1)
			{
				safeTrace("LoadFreetext: missing image");

				// Every page created here shares one blank bitmap sized from page 0, and that
				// bitmap is not kept in _Image.
				int width = 2500;
				int height = 3500;

				if (ftResult.GetPageCount() > 0)
				{
					width = ftResult.GetPageWidth(0);
					height = ftResult.GetPageHeight(0);
				}

				Image image = new Bitmap(width, height);

				for (int pageIndex = 0; pageIndex < ftResult.GetPageCount(); ++pageIndex)
				{
					XPage page = new XPage(image, pageIndex);
					_Pages.Add(pageIndex, page);
				}
			}

			safeTrace("LoadFreetext:");

			for (int pageIndex = 0; pageIndex < _Pages.Count; ++pageIndex)
			{
				XPage page = _Pages[pageIndex];
				int recoIndex = getRecoIndex(pageIndex);
				int lines = ftResult.GetLineCount(pageIndex, recoIndex);

				if (!loadStruct)
				{
					page.ShowOriginalImage = showOriginalImage;
					page.RotationAngleFromFreeText = (float)ftResult.GetPageRotation(pageIndex);
				}
				else if (recoIndex >= 0)
				{
					page.Words.Clear();
					for (int line = 0; line < lines; ++line)
					{
						// The handle array comes back as object[], and its bounds are read with
						// GetLowerBound and GetUpperBound instead of assuming they start at 0.
						System.Array wordIndices = (object[])ftResult.GetLine(pageIndex, recoIndex, line);
						for (int wordHandleIndex = wordIndices.GetLowerBound(0); wordHandleIndex <= wordIndices.GetUpperBound(0); wordHandleIndex++)
						{
							XWord word = new XWord();
							Box box = ftResult.GetWordBox(pageIndex, recoIndex, (int)wordIndices.GetValue(wordHandleIndex));

							// Right-(Left-1) is the inclusive width, so Left 50 and Right 59 give
							// 10; unlike the token overlays, these boxes are not inflated.
							word.BoundingBox = new Rectangle(box.GetLeft(), box.GetTop(), box.GetRight() - (box.GetLeft() - 1), box.GetBottom() - (box.GetTop() - 1));
							word.Text = getFreeTextWord(ftResult, pageIndex, recoIndex, (int)wordIndices.GetValue(wordHandleIndex));

							page.Words.Add(word);
							// Releases the runtime wrapper's reference to each Box as soon as it
							// is used instead of waiting for garbage collection.
							if (System.Runtime.InteropServices.Marshal.IsComObject(box)) System.Runtime.InteropServices.Marshal.ReleaseComObject(box);
							box = null;
						}
					}
					// Set as soon as one page with a reco index has been loaded.
					_freetextLoaded = true;
				}
			}

			safeTrace("LoadFreetext: done");
			return true;
		}

		/// <summary>
		/// Returns -1 when no result or no id is stored; GetWord and LoadFreetext treat a negative
		/// value as no recognition for that page.
		/// </summary>
		private int getRecoIndex(int pageIndex)
		{
			if (_ftResult == null || String.IsNullOrEmpty(_freetextId))
			{
				return -1;
			}

			return _ftResult.GetRecoIndex(pageIndex, _freetextId);
		}

		private string getFreeTextWord(Pages ftResult, int pageIndex, int recoIndex, int wordIndex)
		{
			// Any character code 1 in the returned text is replaced with '@'.
			string text = ftResult.GetWordText(pageIndex, recoIndex, wordIndex, 1);
			if (!string.IsNullOrEmpty(text))
			{
				text = text.Replace((char)1, '@');
			}
			return text;
		}

		/// <summary>
		/// Queries with a zero-size rectangle at the point and joins all touching words with
		/// newlines; it returns an empty string when nothing is loaded or touched.
		/// </summary>
		public string GetWord(int pageIndex, Point ptNeededCoord)
		{
			string word = string.Empty;

			if (_ftResult != null)
			{
				int recoIndex = getRecoIndex(pageIndex);
				if (recoIndex >= 0)
				{
					object[] words = _ftResult.GetTouchingWords(pageIndex, recoIndex, ptNeededCoord.X, ptNeededCoord.Y, ptNeededCoord.X, ptNeededCoord.Y);
					if (words != null)
					{
						for (int i = 0; i < words.Length; ++i)
						{
							if (word.Length > 0) word += System.Environment.NewLine;
							word += getFreeTextWord(_ftResult, pageIndex, recoIndex, (int)words[i]);
						}
					}
				}
			}
			return word;
		}

		/// <summary>
		/// Returns the first touching word with non-empty text, with an inclusive box as in
		/// LoadFreetext, or null when there is none.
		/// </summary>
		public XWord GetXWord(int pageIndex, Point ptNeededCoord)
		{
			if (_ftResult != null)
			{
				int recoIndex = getRecoIndex(pageIndex);
				object[] words = _ftResult.GetTouchingWords(pageIndex, recoIndex, ptNeededCoord.X, ptNeededCoord.Y, ptNeededCoord.X, ptNeededCoord.Y);

				if (words != null)
				{
					for (int i = 0; i < words.Length; ++i)
					{
						XWord word = new XWord();
						word.Text = getFreeTextWord(_ftResult, pageIndex, recoIndex, (int)words[i]);
						if (!string.IsNullOrEmpty(word.Text))
						{
							Box box = _ftResult.GetWordBox(pageIndex, recoIndex, (int)words[i]);
							word.BoundingBox = new Rectangle(box.GetLeft(), box.GetTop(), box.GetRight() - (box.GetLeft() - 1), box.GetBottom() - (box.GetTop() - 1));
							return word;
						}
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Loads a copy rather than the source, because Image.FromFile keeps its file locked while
		/// the image lives. The read-only flag is cleared so the old copy can be deleted, and
		/// access errors are traced and rethrown.
		/// </summary>
		public bool LoadFromTiffFile(string path)
		{
			Reset();
			if (_Image != null)
			{
				_Image.Dispose();
				_Image = null;
			}
			if (!File.Exists(path))
			{
				return false;
			}
			try
			{
				if (File.Exists(_tempTiffFile))
				{
					FileInfo fileinfo = new FileInfo(_tempTiffFile);
					if (fileinfo.IsReadOnly)
					{
						fileinfo.IsReadOnly = false;
					}
					fileinfo.Delete();
				}
				File.Copy(path, _tempTiffFile, true);
			}
			catch (UnauthorizedAccessException ex)
			{
				safeTrace("LoadFromTiffFile failed: " + ex.ToString());
				throw;
			}
			
			_Image = Image.FromFile(_tempTiffFile);
			
			if (_Image == null)
			{
				return false;
			}
			// Counts the frames of a multi-page TIFF; each frame becomes an XPage sharing _Image.
			int frameCount = _Image.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page);
			for (int i = 0; i < frameCount; ++i)
			{
				XPage page = new XPage(_Image, i);
				_Pages.Add(i, page);
			}
			return true;
		}

		/// <summary>
		/// Sends the prefixed text to an attached debugger through OutputDebugString.
		/// </summary>
		private void safeTrace(string source)
		{
            OutputDebugString("SolutionDesigner::CommonViews::XDocument::" + source + System.Environment.NewLine);
		}

		private void safeTrace(string source, string message)
		{
            OutputDebugString("SolutionDesigner::CommonViews::XDocument::" + source + ": " + message + System.Environment.NewLine);
		}
	}
}
