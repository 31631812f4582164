/*
 * Checks that a server error body is a flat JSON object of string values holding both "nature" and
 * "message". It throws JsonSerializationException when the text does not parse into that shape or
 * a key is missing, and returns without a result otherwise.
 */
using TorroVan.Messages;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TorroVan.JsonValidators
{
    public class MServerErrorJsonValidator : IJsonValidator
    {
        private static readonly string[] requiredField = new[] { "nature", "message" };

        public void Validate(string json)
        {
            Dictionary<string, string> values = null;
            try
            {
                values = JsonConvert.DeserializeObject<Dictionary<string, string>>(json);
            }
            catch (JsonException ex)
            {
                throw new JsonSerializationException("Serialized server error sent by server is invalid.", ex);
            }

            // Key lookup uses the dictionary's default comparer, which is case-sensitive, so a key
            // spelled "Message" does not satisfy the rule.
            if (!requiredField.All(rf => values.ContainsKey(rf)))
            {
                throw new JsonSerializationException($"Json string not contains all required fields: {String.Join(", ", requiredField)}");
            }
        }

        public bool CanValidate(Type type)
        {
            return type == typeof(MServerError);
        }
    }
}
