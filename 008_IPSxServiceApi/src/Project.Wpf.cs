// The missing part of the partial class Project that the designer's Save-As dialog (026) calls: the check of a project name.
using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
    public partial class Project
    {
        /// <summary>A project name names its folder: it must not be blank nor hold a character a file name cannot.</summary>
        public static bool IsValidName(string name, out string errorMessage)
        {
            errorMessage = null;
            if (string.IsNullOrWhiteSpace(name))
                errorMessage = Babl.GetString("EmptyName");
            else if (name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0)
                errorMessage = Babl.GetString("ErrNameInvalidCharacters");
            return errorMessage == null;
        }
    }
}
