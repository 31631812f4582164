/*
 * Three preprocessing options coded 0 to 2, so default(Preprocessing) is Despeckle.
 */
namespace BRAROZO.X4D.RecoParameters 
{
    public enum Preprocessing : int
    {
        Despeckle = 0,
        HorizontalLineRemoval = 1,
        VerticalLineRemoval = 2,
    }
}
