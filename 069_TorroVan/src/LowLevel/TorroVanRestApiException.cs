/*
 * Carries the HTTP status code and the parsed server error returned by the REST API, and exposes
 * the error's message and details as plain strings.
 */
using System;

namespace TorroVan.LowLevel
{
    public class TorroVanRestApiException : Exception
    {
        public TorroVanRestApiException() { }
        public TorroVanRestApiException(int responseCode, Messages.MServerError serverError)
        {
            this.ResponseCode = responseCode;
            this.ServerError = serverError;
        }

        public Messages.MServerError ServerError { get; private set; }

        public int ResponseCode { get; private set; }

        /// <summary>
        /// Returns an empty string, not the base exception text, when no server error was given, as
        /// with the parameterless constructor.
        /// </summary>
        public override string Message
        {
            get
            {
                if (this.ServerError != null)
                {
                    return this.ServerError.Message;
                }
                return string.Empty;
            }
        }

        public string Details
        {
            get
            {
                if (this.ServerError != null)
                {
                    return this.ServerError.Details;
                }
                return string.Empty;
            }
        }

        public override string ToString()
        {
            // The status code is not part of this text; read ResponseCode for it.
            return $"Error sent by REST API: \n\tMessage: {this.Message}\n\tDetail: {this.Details}";
        }
    }
}
