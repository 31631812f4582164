// The CAT engine's version as the viewer asks for it (BRAROZO.X4D.CAT.Version), declared in no folder:
// the version of the CAT assembly that reads the free text.
namespace BRAROZO.X4D.CAT
{
    public static class Version
    {
        static System.Version Current => typeof(BRAROZO.X4D.CAT.FreeText.FreeText).Assembly.GetName().Version;
        public static int Build => Current.Build;
        public static new string ToString() => Current.ToString();
    }
}
