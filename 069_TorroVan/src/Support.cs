// Types that the SDK's files use and that no folder declares: the service base interface, the
// client-side exceptions, the REST error message and the JSON validator and subtype helpers.
using System;
using Newtonsoft.Json;

namespace TorroVan.Services
{
    /// <summary>Base of every service interface handed out by IServiceFactory.</summary>
    public interface IService
    {
    }
}

namespace TorroVan.LowLevel
{
    /// <summary>A fault found on the client side: bad data from the server, a broken stream, a wrong call.</summary>
    public class ClientError : Exception
    {
        public ClientError(string message) : base(message) { }
    }

    /// <summary>The caller asked for something the API does not allow (unknown field, denied right...).</summary>
    public class BadAPIUsageServiceException : Exception
    {
        public BadAPIUsageServiceException(string message) : base(message) { }
    }
}

namespace TorroVan.JsonValidators
{
    /// <summary>Checks raw JSON before it is turned into a given type.</summary>
    public interface IJsonValidator
    {
        void Validate(string json);

        bool CanValidate(Type type);
    }
}

namespace TorroVan.JsonAttributes
{
    /// <summary>Picks the runtime class of a polymorphic message from a discriminator property (its class name).</summary>
    public class JsonSubtypes : global::JsonSubTypes.JsonSubtypes
    {
        public JsonSubtypes() { }

        public JsonSubtypes(string typeMappingPropertyName) : base(typeMappingPropertyName) { }
    }
}

namespace TorroVan.Messages
{
    /// <summary>Error body sent by the REST services.</summary>
    [Serializable]
    public class MServerError
    {
        [JsonProperty(PropertyName = "nature")]
        public string Nature;

        [JsonProperty(PropertyName = "message")]
        public string Message;

        [JsonProperty(PropertyName = "details")]
        public string Details;
    }
}
