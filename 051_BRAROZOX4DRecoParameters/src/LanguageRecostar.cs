/*
 * Names languages by fixed int codes, several sharing name and value with LanguageKadmos, such as
 * RUSSIAN at 26.
 */
namespace BRAROZO.X4D.RecoParameters 
{
    public enum LanguageRecostar : int
    {
        ENGLISH = 0,
        GERMAN = 1,
        FRENCH = 2,
        SPANISH = 3,
        ITALIAN = 4,
        BRITISH = 5,
        SWEDISH = 6,
        DUTCH = 9,
        HUNGARIAN = 16,
        RUSSIAN = 26,
        BELGIAN = 500,
    }
}
