/*
 * Application exception for the classification layer. Its ToString puts optional native error
 * details, stored in Data, in front of the standard text.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Serialization;

namespace Zendelor.XClassify.CLIX
{
    public class ClixException : ApplicationException
    {
        protected ClixException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public ClixException(string message) : base(message)
        {
        }

        public ClixException()
        {
        }

        public override string ToString()
        {
            // Each key found in Data adds one labelled line before the base text, message first,
            // then number. With only CECErrorNumber = 7 present, the result is "CECErrorNumber:
            // 7", a newline, then base.ToString().
            string result = string.Empty;

            if (this.Data.Contains("CECErrorMessage"))
            {
                result = result + "CECErrorMessage: ";
                result = result + this.Data["CECErrorMessage"].ToString();
                result = result + Environment.NewLine;
            }

            if (this.Data.Contains("CECErrorNumber"))
            {
                result = result + "CECErrorNumber: ";
                result = result + this.Data["CECErrorNumber"].ToString();
                result = result + Environment.NewLine;
            }

            result = result + base.ToString();
            
            return result;
        }
    }
}
