namespace Zendelor.AddIn
{
    /// <summary>
    /// Visual Basic variant type codes (VarType) that Converter maps to and from .NET types.
    /// </summary>
    internal enum EVBVariant
    {
        ZeroValue = 0,
        Numeric32BitInteger = 3,
        SinglePrecisionFloatingpoint = 4,
        DoublePrecisionFloatingpoint = 5,
        Currency = 6,
        DateOrTime = 7,
        Text = 8,
        FalseOrTrue = 11,
        Byte = 17,
        Numeric64BitInteger = 20
    }
}
