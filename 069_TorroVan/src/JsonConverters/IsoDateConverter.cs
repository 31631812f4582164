/*
 * Writes and reads dates in the date-only form yyyy-MM-dd, with no time part.
 */
using Newtonsoft.Json.Converters;

namespace TorroVan.JsonConverters
{
    public class IsoDateConverter : IsoDateTimeConverter
    {
        public IsoDateConverter()
        {
            this.DateTimeFormat = "yyyy-MM-dd";
        }
    }
}
