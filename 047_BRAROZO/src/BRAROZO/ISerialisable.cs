/*
 * Implementers read their state from a Node and write it back into one.
 */
namespace BRAROZO
{
    namespace X4D
    {
        namespace Serializer
        {
            public interface ISerialisable
            {
                void ReadValues(Node node);
                void WriteValues(Node node);
            }
        }
    }
}
