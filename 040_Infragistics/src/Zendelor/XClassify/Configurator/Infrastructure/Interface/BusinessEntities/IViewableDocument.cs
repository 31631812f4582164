/*
 * Minimal document contract: a writable Name, plus a read-only image path and Key.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities
{
    public interface IViewableDocument
    {
        string Name { get; set; }
        string AbsoluteImagePath { get; }
        string Key { get; }
    }
}
