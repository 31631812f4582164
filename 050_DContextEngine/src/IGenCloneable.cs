/*
 * Contract for types returning a typed copy of themselves through Clone.
 */
namespace DContextEngine
{
    interface IGenCloneable<TYPE>
    {
        TYPE Clone();
    }
}
