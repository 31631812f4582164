/*
 * Builds login messages and fills their password field in one of two forms. PrepareLoginInf
 * creates the MLogin with database, user and language codes and an optional on-behalf-of code. A
 * caller then passes it to CompleteLoginInfWithMD5Hash, which stores a lowercase hex MD5 digest of
 * the UTF-8 password, or to CompleteLoginInfWithRSAPassword, which stores the Base64 text of an
 * RSA encryption under a public key built into the code. GetRSAPassword returns that same Base64
 * form without needing a message.
 */
using System;
using System.Text;
using System.IO;
using System.Security.Cryptography;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// Description of LoginTools.
    /// </summary>
    public class LoginTools
    {
        public static MLogin PrepareLoginInf(string database, string username, string onBehalfOf, string language)
        {
            //Creating the login message
            MLogin logininf = new MLogin();
            logininf.Database = new MCode();
            logininf.Database.Code = database;
            logininf.User = new MCode();
            logininf.User.Code = username;
            logininf.Language = language;
            // A null or empty onBehalfOf leaves OnBehalfOf unset, so the message carries no code
            // object for it.
            if (!String.IsNullOrEmpty(onBehalfOf))
            {
                logininf.OnBehalfOf = new MCode();
                logininf.OnBehalfOf.Code = onBehalfOf;
            }
            return logininf;
        }

        public static void CompleteLoginInfWithMD5Hash(MLogin logininf, string password)
        {
            // The digest covers exactly the password's UTF-8 bytes; its 16 bytes become 32 hex
            // characters.
            UTF8Encoding enc = new UTF8Encoding(false);
            byte[] bytes = enc.GetBytes(password);
            MD5CryptoServiceProvider md5 = new MD5CryptoServiceProvider();
            byte[] hash = md5.ComputeHash(bytes);
            logininf.Password = ToHexString(hash);
        }

        public static void CompleteLoginInfWithRSAPassword(MLogin logininf, string password)
        {
            UTF8Encoding enc = new UTF8Encoding(false);
            byte[] bytes = enc.GetBytes(password);
            RSACryptoServiceProvider RSA = new RSACryptoServiceProvider();
            RSAParameters rsaParams = new RSAParameters();
            rsaParams.Exponent = Convert.FromBase64String("AQAB");
            rsaParams.Modulus = Convert.FromBase64String("c9VYGsXNtIOUo2ODXRrqOAQ84U4QoLvja319d1bCuXY+yDwoNVl6RcdjxgCnFBDGE+Wi3VtLlj7QfPEA6w68N+C74KqYHmyBAeGysJ5JL3JF7imKlyWqqBcZ3jtonGsNIx6FwQ5cpZevYOJeEtpa1AVDvaANRD+q8BwXQmh/6+M=");
            RSA.ImportParameters(rsaParams);
            // Passing false selects PKCS#1 v1.5 padding, which adds random bytes, so the same
            // password gives different Base64 text on each call. Input longer than the key size
            // minus 11 bytes makes Encrypt throw.
            byte[] passwordEncoded = RSA.Encrypt(bytes, false); //don't use OAEP
            logininf.Password = Convert.ToBase64String(passwordEncoded);
        }

        /**
         * Generates a string password to use with the database for the logininf Message
         */
        public static string GetRSAPassword(String password)
        {
            UTF8Encoding enc = new UTF8Encoding(false);
            byte[] bytes = enc.GetBytes(password);
            // These steps match CompleteLoginInfWithRSAPassword, so both produce strings of the
            // same form under the same key.
            RSACryptoServiceProvider RSA = new RSACryptoServiceProvider();
            RSAParameters rsaParams = new RSAParameters();
            rsaParams.Exponent = Convert.FromBase64String("AQAB");
            rsaParams.Modulus = Convert.FromBase64String("c9VYGsXNtIOUo2ODXRrqOAQ84U4QoLvja319d1bCuXY+yDwoNVl6RcdjxgCnFBDGE+Wi3VtLlj7QfPEA6w68N+C74KqYHmyBAeGysJ5JL3JF7imKlyWqqBcZ3jtonGsNIx6FwQ5cpZevYOJeEtpa1AVDvaANRD+q8BwXQmh/6+M=");
            RSA.ImportParameters(rsaParams);
            byte[] passwordEncoded = RSA.Encrypt(bytes, false); //don't use OAEP
            return Convert.ToBase64String(passwordEncoded);
        }

        private static string ToHexString(Byte[] buf)
        {
            int remaining = buf.Length;
            int index = 0;
            StringWriter sb = new StringWriter();
            // Each byte gives two characters, high nibble first. 48 is '0' and 87 + 10 is 'a', so
            // the byte 0x3F gives "3f".
            while (remaining-- > 0)
            {
                byte value = buf[index++];
                int nibble;
                nibble = value >> 4 & 0xf;
                sb.Write((char)((nibble < 10) ? 48 + nibble : 87 + nibble));
                nibble = value & 0xf;
                sb.Write((char)((nibble < 10) ? 48 + nibble : 87 + nibble));
            }

            return sb.ToString();
        }
    }
}
