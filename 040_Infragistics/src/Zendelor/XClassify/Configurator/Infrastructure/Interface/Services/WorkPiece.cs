/*
 * Holds a name, key and arbitrary state object in readonly fields set once by the constructor.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public class WorkPiece
    {
        public readonly string Name;
        public readonly string Key;
        public readonly object State;

        public WorkPiece (string name, string key, object state)
        {
            Name = name;
            Key = key;
            State = state;
        }
    }
}
