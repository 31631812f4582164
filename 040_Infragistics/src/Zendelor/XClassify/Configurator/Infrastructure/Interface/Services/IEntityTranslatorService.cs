using System;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    /// <summary>
    /// This service can be used to translate one entity to another dynamically at runtime. This is typically
    /// used when a service returns a private entity that potentially cannot be understood by its caller. A 
    /// caller needing the entity to be translated should use this service. The service in turn uses "Translators"
    /// that a consuming entity can provide to handle the actual translation.
    /// </summary>
    public interface IEntityTranslatorService
    {
        /// <summary>
        /// Indicates whether a given target type can be translated from a given source type.
        /// </summary>
        /// <param name="targetType">The type to translate to.</param>
        /// <param name="sourceType">The type to translate from.</param>
        /// <returns>True if the indicated translation is supported</returns>
        bool CanTranslate(Type targetType, Type sourceType);

        /// <summary>
        /// Indicates whether a given target type can be translated from a given source type.
        /// </summary>
        /// <typeparam name="TTarget">The type to translate to.</typeparam>
        /// <typeparam name="TSource">The type to translate from.</typeparam>
        /// <returns>True if the indicated translation is supported</returns>
        bool CanTranslate<TTarget, TSource>();

        /// <summary>
        /// Translates the indicated source object to a given type.
        /// </summary>
        /// <param name="targetType">The type to translate to.</param>
        /// <param name="source">The source object to translate - null is not supported.</param>
        /// <returns>An entity of type <paramref name="targetType"/> containing the translated data.</returns>
        object Translate(Type targetType, object source);

        /// <summary>
        /// Translates the indicated source object to a given type.
        /// </summary>
        /// <typeparam name="TTarget">The type to translate to.</typeparam>
        /// <param name="source">The source object to translate - null is not supported.</param>
        /// <returns>An entity of type <typeparamref name="TTarget"/> containing the translated data.</returns>
        TTarget Translate<TTarget>(object source);

        /// <summary>
        /// This method is called by consumer entities to register their distinct translator. The translator
        /// must inherit from IEntityTranslator.
        /// </summary>
        /// <param name="translator">The translator to add.</param>
        void RegisterEntityTranslator(IEntityTranslator translator);

        /// <summary>
        /// Removes a given translator (possibly needed to change translator at runtime)
        /// </summary>
        /// <param name="translator">The specific translator to remove</param>
        void RemoveEntityTranslator(IEntityTranslator translator);
    }
}
