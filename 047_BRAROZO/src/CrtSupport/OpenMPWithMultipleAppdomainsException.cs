/*
 * Serializable exception type; the protected constructor rebuilds an instance from serialization
 * data.
 */
using System;

namespace CrtSupport{


    [Serializable]
    internal class OpenMPWithMultipleAppdomainsException : Exception
    {
        protected OpenMPWithMultipleAppdomainsException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) {}

        public OpenMPWithMultipleAppdomainsException() { return; }

    }

}
