// JSON converters of the one-value messages (MCode, MState, ...): on the REST side each is written
// as its bare value.
using System;
using Newtonsoft.Json;
using TorroVan.Messages;

namespace TorroVan.JsonConverters
{
    /// <summary>
    /// Maps a message type that holds one value to that bare JSON value and back; subclasses supply
    /// only how to read the value out and how to build the message from it.
    /// </summary>
    public abstract class WrapperConverter<T> : JsonConverter where T : class
    {
        protected abstract object GetValue(T message);

        protected abstract T Make(object value);

        public override bool CanConvert(Type objectType)
        {
            // Exact type match only, so types derived from T are not handled by this converter.
            return objectType == typeof(T);
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // GetValue's result is written as one JSON value, not as an object.
            writer.WriteValue(GetValue((T)value));
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // A JSON null gives a null message. Otherwise reader.Value holds the raw token, such
            // as a long for an integer, which Make converts.
            return reader.TokenType == JsonToken.Null ? null : Make(reader.Value);
        }
    }

    public class MCodeConverter : WrapperConverter<MCode>
    {
        protected override object GetValue(MCode m) { return m.Code; }
        protected override MCode Make(object v) { return new MCode(Convert.ToString(v)); }
    }

    public class MStateConverter : WrapperConverter<MState>
    {
        protected override object GetValue(MState m) { return m.Value; }
        protected override MState Make(object v) { return new MState(Convert.ToString(v)); }
    }

    public class MBoolConverter : WrapperConverter<MBool>
    {
        protected override object GetValue(MBool m) { return m.Value; }
        /// <summary>
        /// Convert.ToBoolean accepts a JSON true or false and also the strings "True" and "False"
        /// in any case.
        /// </summary>
        protected override MBool Make(object v) { return new MBool { Value = Convert.ToBoolean(v) }; }
    }

    public class MIntegerConverter : WrapperConverter<MInteger>
    {
        protected override object GetValue(MInteger m) { return m.Value; }
        /// <summary>
        /// Json.NET reads integers as long, so Convert.ToInt32 narrows them and throws
        /// OverflowException for values outside the int range.
        /// </summary>
        protected override MInteger Make(object v) { return new MInteger { Value = Convert.ToInt32(v) }; }
    }

    public class MLongConverter : WrapperConverter<MLong>
    {
        protected override object GetValue(MLong m) { return m.Value; }
        protected override MLong Make(object v) { return new MLong { Value = Convert.ToInt64(v) }; }
    }

    public class MStringConverter : WrapperConverter<MString>
    {
        protected override object GetValue(MString m) { return m.Value; }
        protected override MString Make(object v) { return new MString { Value = Convert.ToString(v) }; }
    }

    public class MPathConverter : WrapperConverter<MPath>
    {
        protected override object GetValue(MPath m) { return m.Path; }
        protected override MPath Make(object v) { return new MPath { Path = Convert.ToString(v) }; }
    }
}
