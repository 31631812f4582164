/*
 * Two print kinds by int code; an unset field holds MachinePrint, value 0.
 */
namespace BRAROZO.X4D.RecoParameters 
{
    public enum PrintType : int
    {
        MachinePrint = 0,
        Barcode = 1,
    }
}
