/*
 * Exception with the usual empty, message, and message-plus-inner constructors, each passing
 * straight to Exception; marked Serializable.
 */
using System;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    [Serializable]
    public class EntityTranslatorException : Exception
    {
        public EntityTranslatorException()
        { }
        public EntityTranslatorException(string message)
            : base(message)
        { }
        public EntityTranslatorException(string message, Exception innerException)
            : base(message, innerException)
        { }
    }
}
