/*
 * Holds a table region's bounds, reference line, line distance and count of similarly indented
 * lines, plus the list of Line objects added to it, with indexed access and copying.
 */
using System;

namespace DContextEngine
{
  internal class TextTable : IGenCloneable<TextTable>
  {
    public int Top;
    public int Bottom;
    public int Left;
    public int Right;
    public int refline;
    /// <summary>
    /// Lines in the order Add appended them; read through the indexer and Count.
    /// </summary>
    private VarArray<Line> tablines;
    public double Linedist;
    /// <summary>
    /// In the table: number of lines with similar number of starting whitespaces.
    /// </summary>
    public int goodlines;
    public TextTable()
    {
      tablines = new VarArray<Line>();
    }

    /// <summary>
    /// Copies every field and fills a new list with each line's Clone, so adding lines to the copy
    /// leaves this table's list unchanged.
    /// </summary>
    public TextTable Clone()
    {
      try
      {
        TextTable local = new TextTable();
        local.Top = Top;
        local.Bottom = Bottom;
        local.Left = Left;
        local.Right = Right;
        local.refline = refline;
        local.Linedist = Linedist;
        local.goodlines = goodlines;
        local.tablines = new VarArray<Line>();
        for (int idx = 0; idx <= tablines.Count - 1; idx++)
        {
          Line result;
          Line source = tablines[idx];
          result = source.Clone();
          local.tablines.Add(result);
        }
        return local;
      }
      catch (Exception e)
      {
        var m = e.StackTrace;
        throw;

      }
    }

    public void Add(Line NewLine)
    {
      tablines.Add(NewLine);
    }

    public Line this[int Index]
    {
      get
      {
        return tablines[Index];
      }
    }

    public int Count
    {
      get
      {
        return tablines.Count;
      }
    }
  }
}
