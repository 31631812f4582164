/*
 * Names languages by fixed int codes; the codes skip numbers, so casting an unlisted int gives an
 * unnamed value.
 */
namespace BRAROZO.X4D.RecoParameters 
{
    public enum LanguageKadmos : int
    {
        ENGLISH = 0,
        GERMAN = 1,
        FRENCH = 2,
        SPANISH = 3,
        ITALIAN = 4,
        BRITISH = 5,
        SWEDISH = 6,
        DANISH = 7,
        NORWEGIAN = 8,
        DUTCH = 9,
        PORTUGUESE = 10,
        FINNISH = 24,       
        RUSSIAN = 26,
        SWISS_GERMAN = 132,
    }
}
