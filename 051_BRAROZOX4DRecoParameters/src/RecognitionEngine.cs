/*
 * Chooses among three engines by int code; an unset field holds IDRS, value 0.
 */
namespace BRAROZO.X4D.RecoParameters 
{
    public enum RecognitionEngine : int
    {
        IDRS = 0,
        Kadmos = 1,
        Recostar = 2,
    }
}
