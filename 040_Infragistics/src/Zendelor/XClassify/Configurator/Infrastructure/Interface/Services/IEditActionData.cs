/*
 * Marks edit action data as one of three kinds, text, file list or custom, and adds a string tag.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public enum EditActionDataType
    {
        Text,
        FileList,
        Custom
    }

    public interface IEditActionData
    {
        EditActionDataType Type { get; }
        string Tag { get; }
    }
}
