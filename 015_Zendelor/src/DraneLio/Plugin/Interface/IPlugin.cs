/*
 * Defines a named plugin that builds an annotation list from an untyped argument.
 */
using System;

namespace Zendelor.DraneLio.Plugin.Interface 
{
    public interface IPlugin
    {
        Zendelor.DraneLioUserControl.DGraphics.AnnotationList CreateAnnotationList(Object par);
        String Name { get; }
    }
}
