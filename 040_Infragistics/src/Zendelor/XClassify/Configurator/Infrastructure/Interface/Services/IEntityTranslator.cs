using System;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    /// <summary>
    /// Translator interface
    /// </summary>
    public interface IEntityTranslator
    {
        /// <summary>
        /// Indicates whether a translation from one type to another is supported by the translator.
        /// </summary>
        /// <param name="targetType">The target to which to translate</param>
        /// <param name="sourceType">The source for the translation</param>
        /// <returns></returns>
        bool CanTranslate(Type targetType, Type sourceType);

        /// <summary>
        /// Indicates whether a translation between two given types is supported by the translator.
        /// </summary>
        /// <typeparam name="TTarget">The target of the translation</typeparam>
        /// <typeparam name="TSource">The source of the translation</typeparam>
        /// <returns></returns>
        bool CanTranslate<TTarget, TSource>();

        /// <summary>
        /// Translates the indicated source object to an entity of the given target type.
        /// </summary>
        /// <param name="service">The translation service for recursive translations.</param>
        /// <param name="targetType">The type to which to translate the source object.</param>
        /// <param name="source">The source to translate to a new entity of the target type.</param>
        /// <returns>An entity of the target type containing the translated data.</returns>
        object Translate(IEntityTranslatorService service, Type targetType, object source);

        /// <summary>
        /// Translates a given source object to an entity of the target type.
        /// </summary>
        /// <typeparam name="TTarget">The target type of the translation</typeparam>
        /// <param name="service">The translation service for recursive translations.</param>
        /// <param name="source">The source object for the translation operation.</param>
        /// <returns>An object of the target type supplied to the function holding the translated data.</returns>
        TTarget Translate<TTarget>(IEntityTranslatorService service, object source);
    }
}
