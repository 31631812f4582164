// Stands in for the connector framework's support classes (DrareNo.Base): its error codes and exception, tracing,
// the password encryption of connector configurations, the name evaluator of rules and the renamer of taken names.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace DrareNo
{
    /// <summary>An error a connector reports to the framework: its code, a short title and the message.</summary>
    public class ICException : Exception
    {
        public Base.ErrorCode Code { get; }
        public string Title { get; }

        public ICException(Base.ErrorCode code, string title, string message, Exception inner = null) : base(message, inner)
        {
            Code = code;
            Title = title;
        }

        public ICException(Base.ErrorCode code, string message, Exception inner) : this(code, message, message, inner) { }
    }

    public static partial class Logger
    {
        public static void TraceVerbose(string message) { Trace.WriteLine(message); }
        public static void TraceException(Exception e) { Trace.WriteLine(e.ToString()); }
    }

    /// <summary>Passwords in connector configurations: AES with a random IV, base64.</summary>
    public static class Crypto
    {
        private static readonly byte[] Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("DrareNo connector configuration"));

        public static string Encrypt(string text)
        {
            if (text == null) return null;
            using (var aes = Aes.Create())
            {
                aes.Key = Key;
                aes.GenerateIV();
                byte[] plain = Encoding.UTF8.GetBytes(text);
                byte[] cipher = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length);
                byte[] all = new byte[16 + cipher.Length];
                aes.IV.CopyTo(all, 0);
                cipher.CopyTo(all, 16);
                return Convert.ToBase64String(all);
            }
        }

        public static string Decrypt(string text)
        {
            if (string.IsNullOrEmpty(text)) return text;
            try
            {
                byte[] all = Convert.FromBase64String(text);
                using (var aes = Aes.Create())
                {
                    aes.Key = Key;
                    byte[] iv = new byte[16];
                    Array.Copy(all, iv, 16);
                    aes.IV = iv;
                    return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(all, 16, all.Length - 16));
                }
            }
            catch (Exception e)
            {
                throw new ICException(Base.ErrorCode.InvalidConfiguration, "Invalid configuration", "The password is not one the connector framework encrypted.", e);
            }
        }
    }
}

namespace DrareNo.Base
{
    public enum ErrorCode { Ok = -1, Unknown, Internal, NotSupported, InvalidConfiguration, ServerInvalid, Unavailable, ApplicationFailure, FileNotFound, ObjectExists }

    /// <summary>
    /// Evaluates a rule's name or path: terms joined by '+', each a quoted text, a field of the object, a variable
    /// (the object's name and type, the file's name, path and extension), or else the term's own text.
    /// </summary>
    public class Evaluator
    {
        public Dictionary<string, string> Variables { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public string Evaluate(string expression, Dictionary<string, string> fields)
        {
            var sb = new StringBuilder();
            foreach (string raw in Split(expression ?? ""))
            {
                string term = raw.Trim(), value;
                if (term.Length >= 2 && (term[0] == '"' || term[0] == '\'') && term[term.Length - 1] == term[0])
                    sb.Append(term, 1, term.Length - 2);
                else if (fields != null && TryGet(fields, term, out value)) sb.Append(value);
                else if (Variables.TryGetValue(term, out value)) sb.Append(value);
                else sb.Append(term);
            }
            return sb.ToString();
        }

        private static bool TryGet(Dictionary<string, string> fields, string name, out string value)
        {
            foreach (var f in fields)
                if (string.Equals(f.Key, name, StringComparison.OrdinalIgnoreCase)) { value = f.Value; return true; }
            value = null;
            return false;
        }

        private static IEnumerable<string> Split(string expression)
        {
            int start = 0;
            char quote = '\0';
            for (int i = 0; i < expression.Length; i++)
            {
                char c = expression[i];
                if (quote != '\0') { if (c == quote) quote = '\0'; }
                else if (c == '"' || c == '\'') quote = c;
                else if (c == '+') { yield return expression.Substring(start, i - start); start = i + 1; }
            }
            yield return expression.Substring(start);
        }
    }

    /// <summary>Names for an object whose name is taken: "name_1.ext", "name_2.ext", ...</summary>
    public class Renamer
    {
        private string stem, extension;
        private int count;

        public static Renamer Init(string name)
        {
            return new Renamer { stem = Path.GetFileNameWithoutExtension(name), extension = Path.GetExtension(name) };
        }

        public string Next()
        {
            return stem + "_" + (++count) + extension;
        }
    }
}

namespace DrareNo.Base.DataContract
{
    public class Node
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Type { get; set; }
    }

    public class ObjectType
    {
        public string Id { get; set; }
        public string Name { get; set; }
    }
}
