/*
 * Wraps found dates as recognition items and orders them. CompDate sorts items by their Value read
 * as a date, latest first, and on equal dates by Bottom, smallest first. DateClass builds an item
 * from either a DateSearch Capture or an ITxtBox. It copies page, line, box and quality, works out
 * the character offset of the date in its line and whether the date starts or ends a segment, and
 * stores the date text shifted by CalendarShift years when that shift is non-zero.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Zendelor.DRecoResult.Interop;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;

namespace DContextEngine.Finders
{
    internal class CompDate : IComparer<IRecoItem>
    {
        /// <summary>
        /// Example: values 2021-05-01 and 2020-01-01 give -1, so the later date sorts first. A
        /// value Convert.ToDateTime cannot read throws a FormatException, which is rethrown to the
        /// sort.
        /// </summary>
        public int Compare(IRecoItem x, IRecoItem y)
        {
            try
            {
                if (Convert.ToDateTime(x.Value) < Convert.ToDateTime(y.Value)) return 1;
                if (Convert.ToDateTime(x.Value) > Convert.ToDateTime(y.Value)) return -1;

                // Equal dates are ordered by Bottom, so the item with the smaller Bottom comes
                // first.
                if (x.Bottom > y.Bottom) return 1;
                if (x.Bottom < y.Bottom) return -1;

                return 0;
            }
            catch (Exception Ex)
            {
                String s = Ex.StackTrace;
                throw;
            }
        }
    }

    // Container for dates
    class DateClass : RecoItemClass
    {
        // Construction from X4D.CAT
        public DateClass(BRAROZO.X4D.CAT.Extended.Capture Source, int CalendarShift, CFreeText Ft)
            : base()
        {
            _PageNo = Source.PageIndex;
            _LineNo = Source.CommonLineIndex;
            _Box = Source.BoundingBox;
            _Quality = Source.Probability;
            // The offset counts from the start of the local line, e.g. capture CharIndex 57 on a
            // line starting at 50 gives 7; the line is looked up by LocalLineIndex, while _LineNo
            // stores CommonLineIndex.
            _Index = Source.CharIndex - Ft.Pages[Source.PageIndex].Lines[Source.LocalLineIndex].CharIndex;
            _IsSegmentStart = Source.StartsAtSegment;
            _IsSegmentEnd = Source.EndsAtSegment;

            Int32 Left = Source.BoundingBox.Left;
            Int32 Right = Source.BoundingBox.Right;
            // A non-zero shift re-parses the text, adds the years and rewrites it as yyyy-MM-dd,
            // e.g. 2020-03-01 with shift 2 becomes 2022-03-01; with shift 0 the text is kept
            // unchanged.
            if (CalendarShift == 0) _Value = Source.Result;
            else _Value = Convert.ToDateTime(Source.Result).AddYears(CalendarShift).ToString("yyyy-MM-dd");
        }

        // Construction from DFTFinder
        public DateClass(ITxtBox Source, int CalendarShift, CFreeText Ft)
            : base()
        {
            _PageNo = Source.Page;
            _LineNo = Source.Line;
            _Box = Rectangle(Source.Box);
            _Quality = Source.Probability;
            // -1 marks the offset as unknown until the segment search below sets it, and it stays
            // -1 if nothing matches.
            _Index = -1;
            _IsSegmentStart = false;
            _IsSegmentEnd = false;

            Int32 Left = Source.Box.GetLeft();
            Int32 Right = Source.Box.GetRight();

            try
            {
                // The first segment that starts at or right of the box's Left decides the offset;
                // segments starting left of it are skipped.
                if (Ft.Pages[Source.Page].Lines.Count > Source.Line)
                {
                    foreach (var segment in Ft.Pages[Source.Page].Lines[Source.Line].Segments)
                    {
                        Int32 CharIndex = segment.CharIndex;
                        Int32 SL = segment.BoundingBox.Left;
                        Int32 SR = segment.BoundingBox.Right;

                        if (SR < Left) continue;
                        if (SL < Left) continue;
                        if (SL == Left) // segment starts with the found box
                        {
                            _Index = segment.CharIndex - Ft.Pages[Source.Page].Lines[Source.Line].Segments[0].CharIndex;
                            _IsSegmentStart = true;
                        }
                        // Here the date begins inside the previous segment, so its characters are
                        // taken as equally wide and the last one starting at or before Left is
                        // chosen. E.g. a previous segment with Left 100, width 80 and length 8
                        // gives 10 per character, and Left 135 picks character 3, which starts at
                        // 130.
                        if (_Index < 0)
                        {
                            if (segment.Index > 0)
                            {
                                Segment Last = Ft.Pages[Source.Page].Lines[Source.Line].Segments[segment.Index - 1];
                                if (Last.Length > 0)
                                {
                                    Int32 Width = (Last.BoundingBox.Width) / (Last.Length);
                                    Int32 DetailLeft = Last.BoundingBox.Left;
                                    for (int Detail = Last.Length - 1; Detail >= 0; Detail--)
                                    {
                                        Int32 DLeft = DetailLeft + (Width * Detail);
                                        if (DLeft > Left) continue;
                                        _Index = Last.CharIndex - Ft.Pages[Source.Page].Lines[Source.Line].Segments[0].CharIndex + Detail;
                                        break;
                                    }

                                }
                            }
                        }
                        break;
                    }
                }
                // If no segment starts at or after Left, the date lies in the last segment and the
                // same width estimate runs there.
                if (Ft.Pages[Source.Page].Lines.Count > Source.Line)
                {
                    if (_Index < 0)
                    {
                        if (Ft.Pages[Source.Page].Lines[Source.Line].Segments.Count > 0)
                        {
                            Int32 LastSegmentIndex = Ft.Pages[Source.Page].Lines[Source.Line].Segments.Count - 1;
                            Segment Last = Ft.Pages[Source.Page].Lines[Source.Line].Segments[LastSegmentIndex];
                            if (Last.Length > 0)
                            {
                                Int32 Width = (Last.BoundingBox.Width) / (Last.Length);
                                Int32 DetailLeft = Last.BoundingBox.Left;
                                for (int Detail = Last.Length - 1; Detail >= 0; Detail--)
                                {
                                    Int32 DLeft = DetailLeft + (Width * Detail);
                                    if (DLeft > Left) continue;
                                    _Index = Last.CharIndex - Ft.Pages[Source.Page].Lines[Source.Line].Segments[0].CharIndex + Detail;
                                    break;
                                }

                            }
                        }
                    }
                }

                // The first segment that ends at or right of the box's Right is checked, and only
                // an exact match of the right edges marks the date as ending a segment.
                if (Ft.Pages[Source.Page].Lines.Count > Source.Line)
                {
                    foreach (var segment in Ft.Pages[Source.Page].Lines[Source.Line].Segments)
                    {
                        Int32 CharIndex = segment.CharIndex;
                        Int32 SL = segment.BoundingBox.Left;
                        Int32 SR = segment.BoundingBox.Right;
                        if (SR < Right) continue;

                        // Segment found
                        if (SR == Right) // segment ends with the found box
                        {
                            _IsSegmentEnd = true;
                        }

                        break;
                    }
                }
            }
            catch (Exception Ex)
            {
                String s = Ex.Message;
            }
            if (CalendarShift == 0) _Value = Source.InternalFormat;
            else _Value = Convert.ToDateTime(Source.InternalFormat).AddYears(CalendarShift).ToString("yyyy-MM-dd");

        }
    }
}
