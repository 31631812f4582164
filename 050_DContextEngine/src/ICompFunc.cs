/// <summary>
/// Compares two values of one type, returning an int ordering them.
/// </summary>
interface ICompFunc<TYPE>
{
    int Compare(TYPE x, TYPE y);
}
