/*
 * Declares an empty internal class with no members in this namespace.
 */
namespace Zendelor.Imaging.Utils
{
    class Tools
    {
    }
}
