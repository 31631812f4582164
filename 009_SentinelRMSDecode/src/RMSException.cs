namespace SentinelRMSDecode.RMSException
{
    /// <summary>A failed call of the decoding library: its status code and message.</summary>
    public class RMSLicenseDecodeException : System.Exception
    {
        private readonly uint errorCode;
        private readonly string errorMessage;

        public RMSLicenseDecodeException(uint errorCode, string errorMessage) : base(errorMessage)
        {
            this.errorCode = errorCode;
            this.errorMessage = errorMessage;
        }

        public uint getErrorCode() { return errorCode; }

        public string getErrorMessage() { return errorMessage; }
    }
}
