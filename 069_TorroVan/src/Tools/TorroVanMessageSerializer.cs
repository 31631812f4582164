using System.Collections.Generic;
using System.Linq;
using System.Web;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.IO;
using System.Text;
using TorroVan.JsonConverters;
using TorroVan.JsonValidators;
using TorroVan.Messages;

namespace TorroVan.Tools
{
    /// <summary>
    /// Classe permettant de sérialiser et désérialiser des messages en JSON
    /// </summary>
    /// <remarks>Utilise la bibliothèque NewtonSoft (http://www.newtonsoft.com/json).
    /// </remarks>
    public class TorroVanMessageSerializer
    {
        // INSTANCES

        /// <summary>
        /// Liste des convertisseurs JSON à ajouter aux convertisseurs par défaut (v. <i>customConvertors</i>)
        /// </summary>
        private readonly JsonConverter[] customConverters =
        {
            new MCodeConverter(),
            new MStateConverter(),
            new MBoolConverter(),
            new MIntegerConverter(),
            new MLongConverter(),
            new MStringConverter(),
            new MPathConverter(),
        };

        /// <summary>
        /// Validators run on the raw JSON before conversion, each only for the target types it says
        /// it can validate.
        /// </summary>
        private readonly IJsonValidator[] customJsonValidators =
        {
            new MServerErrorJsonValidator(),
        };

        /// <summary>
        /// Sérialise en JSON l'objet donné, en utilisant les convertisseurs JSON de type {@link JsonConverter} par défaut auquels sont ajoutés les
        /// convertisseurs donnés.
        /// </summary>
        /// <param name="objectToSerialize">L'objet à sérialiser en JSON.</param>
        /// <param name="additionalConverters">
        /// La liste des convertisseurs {@link JsonConverter} à ajouter. Ne doit pas être <code>null</code>, utiliser
        /// éventuellement un tableau vide pour ne pas ajouter de convertisseurs optionnels.
        /// </param>
        /// <returns>La chaîne de caractères contenant l'objet sérialisé.</returns>
        public string SerializeObject(object objectToSerialize, params JsonConverter[] additionalConverters)
        {
            // Custom converters go first, then the caller's extra ones, so both sets are
            // registered on the serializer.
            var converters = new List<JsonConverter>();

            converters.AddRange(customConverters);

            // A null or empty extra list is allowed here and simply adds nothing.
            if (additionalConverters != null && additionalConverters.Any())
            {
                converters.AddRange(additionalConverters);
            }

            // Null properties are left out of the output rather than written as JSON null.
            var currentSerializer = JsonSerializer.Create(new JsonSerializerSettings()
            {
                NullValueHandling = NullValueHandling.Ignore,
            });

            foreach (var converter in converters)
            {
                currentSerializer.Converters.Add(converter);
            }

            StringBuilder builder = new StringBuilder();
            using (StringWriter stringWriter = new StringWriter(builder))
            {
                using (JsonWriter writer = new JsonTextWriter(stringWriter))
                {
                    // Serializing with the runtime type writes the members of the actual subclass,
                    // not only those of the declared type. A null object throws here when GetType
                    // is called.
                    currentSerializer.Serialize(writer, objectToSerialize, objectToSerialize.GetType());
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// Désérialise l'objet JSON donné, en utilisant les convertisseurs JSON de type {@link JsonConverter} par défaut auquels sont ajoutés les
        /// convertisseurs donnés.
        /// </summary>
        /// <typeparam name="T">Le type de l'objet correspondant à l'objet JSON donné.</typeparam>
        /// <param name="serializedObject">L'objet JSON à désérialiser.</param>
        /// <param name="additionalConverters">
        /// La liste des convertisseurs {@link JsonConverter} à ajouter. Ne doit pas être <code>null</code>, utiliser éventuellement un
        /// tableau vide pour ne pas ajouter de convertisseurs optionnels.
        /// </param>
        /// <returns>L'objet désérialisé.</returns>
        public T DeserializeObject<T>(string serializedObject, params JsonConverter[] additionalConverters)
        {
            // Validation runs before deserialization, so an error payload is caught before it is
            // converted into the requested type.
            foreach (var customJsonValidator in customJsonValidators.Where(v => v.CanValidate(typeof(T))))
            {
                customJsonValidator.Validate(serializedObject);
            }

            var converters = new List<JsonConverter>();

            converters.AddRange(customConverters);

            if (additionalConverters != null && additionalConverters.Any())
            {
                converters.AddRange(additionalConverters);
            }

            // Unlike serialization, this path does not set null value handling, so library
            // defaults apply when reading.
            return JsonConvert.DeserializeObject<T>(serializedObject, converters.ToArray());
        }

        /// <summary>
        /// Turns a value into text for a URL. Wrapper message types give their raw inner value,
        /// never JSON. Other objects give ToString in a path, or URL-encoded JSON in a query.
        /// </summary>
        public string SerializeUrlParameter(object objectToSerialize, bool isQueryValue, Encoding queryValueEncoding,
            params JsonConverter[] additionalConverters)
        {
            // A null value gives null rather than an empty string.
            if (objectToSerialize == null)
            {
                return null;
            }

            string ret = null;
            if (objectToSerialize is MCode)
            {
                return ((MCode)objectToSerialize).Code;
            }

            if (objectToSerialize is MBool)
            {
                return ((MBool)objectToSerialize).Value.ToString();
            }

            if (objectToSerialize is MInteger)
            {
                return ((MInteger)objectToSerialize).Value.ToString();
            }

            if (objectToSerialize is MLong)
            {
                return ((MLong)objectToSerialize).Value.ToString();
            }

            if (objectToSerialize is MPath)
            {
                return ((MPath)objectToSerialize).Path;
            }

            if (objectToSerialize is MState)
            {
                return ((MState)objectToSerialize).Value;
            }

            if (objectToSerialize is MString)
            {
                return ((MString)objectToSerialize).Value;
            }

            // ret is still null on every path that reaches here, so this branch always runs.
            if (ret == null)
            {
                if (!isQueryValue)
                {
                    ret = objectToSerialize.ToString();
                }
                else
                {
                    // The JSON text is URL-encoded with the given encoding, or with UTF-8 when
                    // none is given.
                    ret = HttpUtility.UrlEncode(SerializeObject(objectToSerialize, additionalConverters),
                        queryValueEncoding == null ? Encoding.UTF8 : queryValueEncoding);
                }
            }

            return ret;
        }
    }

}
