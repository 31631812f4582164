/*
 * Callback type mapping a long index to a value of TValue.
 */
namespace Zendelor.CAT.Database
{
    internal delegate TValue GetValDelegate<TValue>(long iIdx);
}
