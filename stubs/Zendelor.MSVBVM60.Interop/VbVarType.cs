// Stand-in for VbVarType of the Visual Basic 6 run-time COM interop assembly: the variant type codes.
namespace Zendelor.MSVBVM60.Interop
{
    public enum VbVarType
    {
        vbEmpty = 0,
        vbNull = 1,
        vbInteger = 2,
        vbLong = 3,
        vbSingle = 4,
        vbDouble = 5,
        vbCurrency = 6,
        vbDate = 7,
        vbString = 8,
        vbObject = 9,
        vbError = 10,
        vbBoolean = 11,
        vbVariant = 12,
        vbDataObject = 13,
        vbDecimal = 14,
        vbByte = 17,
        vbUserDefinedType = 36,
        vbArray = 8192,
    }
}
