using System;
using System.IO;
using System.Text;

namespace TorroVan.Tools
{
    /// <summary>
    /// Codec permettant de manipuler des paramètres passés dans des URL.
    /// </summary>
    /// <remarks>
    /// Le paramètre de l'URL doit être encodé avec la méthode {@link #EncodePathParameter} avant de construire l'URL à envoyer.
    /// Il doit ensuite être décodé par le serveur (ou le client...) à l'aide de la méthode {@link #DecodePathParameter}.
    /// </remarks>
    public static class TorroVanPathParameterCodec
    {
        /// <summary>
        /// caractère utilisé pour encoder les caractères non ASCII et les barres obliques (slash).
        /// </summary>
        private static readonly char SPECIAL_CHAR = '_';

        /// <summary>
        /// Encode le paramètre donné pour supporter notamment les caractère accentués et les barres obliques..
        /// </summary>
        /// <param name="pathParameter">Le paramètre à encoder. Ne doit pas être <code>null</code> ou vide.</param>
        /// <param name="currentEncoding">
        /// L'encodage utilisé pour la construction du paramètre donné qu'il faut utiliser pour extraire les
        /// caractères.
        /// </param>
        public static string EncodePathParameter(string pathParameter, Encoding currentEncoding)
        {
            // A one-byte buffer reused for every byte, so each byte can be turned back into text
            // or hex by itself.
            byte[] currentByte = new byte[1];
            StringBuilder builder = new StringBuilder();

            // The encoding works on bytes. A character made of several bytes, such as an accented
            // letter in UTF-8, is escaped one byte at a time.
            byte[] convertibleBytes = currentEncoding.GetBytes(pathParameter);

            foreach (byte convertibleByte in convertibleBytes)
            {
                currentByte[0] = convertibleByte;
                // Only ASCII letters and digits pass through unchanged. Every other byte,
                // including the slash, is escaped.
                if ((convertibleByte >= '0' && convertibleByte <= '9') || (convertibleByte >= 'A' && convertibleByte <= 'Z') ||
                    (convertibleByte >= 'a' && convertibleByte <= 'z'))
                {
                    builder.Append(currentEncoding.GetString(currentByte));
                }
                else if (convertibleByte == SPECIAL_CHAR)
                {
                    // A literal underscore is doubled so the decoder can tell it from the start of
                    // a hex escape.
                    builder.Append(SPECIAL_CHAR);
                    builder.Append(SPECIAL_CHAR);
                }
                else
                {
                    // Other bytes become an underscore and two uppercase hex digits. For example,
                    // a slash (0x2F) becomes "_2F" and a space becomes "_20".
                    builder.Append(SPECIAL_CHAR);
                    builder.Append(BitConverter.ToString(currentByte));
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// Décode le paramètre donné encodé avec la méthode {@link #EncodePathParameter}
        /// </summary>
        /// <param name="encodedPathParameter">Le paramètre encodé à décoder. Ne doit pas être <code>null</code> ou vide.</param>
        /// <param name="currentEncoding">
        /// L'encodage à utiliser pour la construction du paramètre décodé voulu en retour.
        /// </param>
        public static string DecodePathParameter(string encodedPathParameter, Encoding currentEncoding)
        {
            // Malformed input, such as a lone trailing underscore or bad hex digits, ends up as
            // one ArgumentException that carries the input value.
            try
            {
                // décodage à la main
                using (MemoryStream outputStream = new MemoryStream())
                {
                    int i = 0;
                    while (i < encodedPathParameter.Length)
                    {
                        if (encodedPathParameter[i] == SPECIAL_CHAR)
                        {
                            // An underscore at the very end has no escape after it, so the input
                            // is rejected.
                            if ((i + 1) >= encodedPathParameter.Length)
                            {
                                throw new ArgumentException();
                            }
                            else if (encodedPathParameter[i + 1] == SPECIAL_CHAR)
                            {
                                outputStream.WriteByte(Convert.ToByte(SPECIAL_CHAR));
                                i += 2;
                            }
                            else
                            {
                                // A hex escape needs two more characters. This check rejects a
                                // string that ends with an underscore followed by only one
                                // character.
                                if ((i + 2) >= encodedPathParameter.Length)
                                {
                                    throw new ArgumentException();
                                }

                                // The two characters after the underscore are read as hex. For
                                // example, "_2F" becomes byte 0x2F. Non-hex text throws
                                // FormatException, which is caught below.
                                outputStream.WriteByte(Convert.ToByte(encodedPathParameter.Substring(i + 1, 2), 16));
                                i += 3;
                            }
                        }
                        else
                        {
                            // Plain characters are turned back into bytes with the same encoding,
                            // so escaped bytes and plain bytes are rebuilt together into one byte
                            // sequence.
                            byte[] currentByte = currentEncoding.GetBytes(encodedPathParameter.Substring(i, 1));
                            outputStream.Write(currentByte, 0, currentByte.Length);
                            i++;
                        }
                    }

                    outputStream.Position = 0;
                    // The bytes are decoded only once, at the end, so escaped bytes of one
                    // multi-byte character join up again correctly.
                    return currentEncoding.GetString(outputStream.ToArray());
                }
            }
            catch (Exception e) when (e is ArgumentException || e is OverflowException || e is FormatException)
            {
                throw new ArgumentException("Unable to decode path parameter with value '" + encodedPathParameter + " '.");
            }
        }
    }
}
