namespace DContextEngine
{
    /// <summary>
    /// Reading order of fields: by sheet, then by line (tops closer than Linedist count as one
    /// line), then from left to right.
    /// </summary>
    internal class CompFields : ICompFunc<@field>
    {
        public int Linedist;

        public int Compare(@field x, @field y)
        {
            if (x.SheetIndex != y.SheetIndex) return x.SheetIndex.CompareTo(y.SheetIndex);
            if (System.Math.Abs(x.Top - y.Top) > Linedist) return x.Top.CompareTo(y.Top);
            return x.Left.CompareTo(y.Left);
        }
    }

    /// <summary>By sheet, left border, then top.</summary>
    internal class CompFieldsLeft : ICompFunc<@field>
    {
        public int Compare(@field x, @field y)
        {
            if (x.SheetIndex != y.SheetIndex) return x.SheetIndex.CompareTo(y.SheetIndex);
            if (x.Left != y.Left) return x.Left.CompareTo(y.Left);
            return x.Top.CompareTo(y.Top);
        }
    }

    /// <summary>By sheet, right border, left border, then top.</summary>
    internal class CompFieldsRight : ICompFunc<@field>
    {
        public int Compare(@field x, @field y)
        {
            if (x.SheetIndex != y.SheetIndex) return x.SheetIndex.CompareTo(y.SheetIndex);
            if (x.Right != y.Right) return x.Right.CompareTo(y.Right);
            if (x.Left != y.Left) return x.Left.CompareTo(y.Left);
            return x.Top.CompareTo(y.Top);
        }
    }

    /// <summary>By the amount the value reads as, smallest first.</summary>
    internal class CompFieldsBetrag : ICompFunc<@field>
    {
        public int Compare(@field x, @field y)
        {
            return modBase.tDblVal(x.value).CompareTo(modBase.tDblVal(y.value));
        }
    }
}
