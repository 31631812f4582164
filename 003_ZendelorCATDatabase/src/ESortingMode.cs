/*
 * Enumerates five sorting modes for a caller to choose between.
 */
namespace Zendelor.CAT.Database
{
    public enum ESortingMode { Ignore, AsKey, AsInteger, AsFloat, NoCase, }
}
