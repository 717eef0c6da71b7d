/*
 * Converts GUIDs to and from a 22-character base64 form that uses "-" and "_" in place of "+" and
 * "/", and derives shorter stable hashes.
 */
using System;
using System.Security.Cryptography;

namespace AllaTo.Tools
{
    internal static class GuidHandler
    {
        public static string NewEncodedGuid()
        {
            return Encode(Guid.NewGuid());
        }

        public static string Encode(String guidText)
        {
            return Encode(new Guid(guidText));
        }

        public static string Encode(Guid guid)
        {
            // The 16 GUID bytes encode to 24 base64 characters whose last two are always "="
            // padding, so cutting to 22 loses nothing; Decode appends the padding back.
            return Convert.ToBase64String(guid.ToByteArray())
                .Replace("/", "_").Replace("+", "-").Substring(0, 22);
        }

        public static Guid Decode(string encoded)
        {
            encoded = encoded.Replace("_", "/");
            encoded = encoded.Replace("-", "+");
            return new Guid(Convert.FromBase64String(encoded + "=="));
        }

        public static string GetHash(Guid guid, int maxLength)
        {
            // 36 is the length of the hyphenated GUID string and 22 the length of the encoded
            // form; shorter limits take a prefix of the base64 SHA-256 hash.
            if (maxLength >= 36) return guid.ToString();
            if (maxLength >= 22) return Encode(guid);
            return Convert.ToBase64String(SHA256.Create().ComputeHash(guid.ToByteArray())).Replace("/", "_")
                .Replace("+", "-").Substring(0, maxLength);
        }
    }
}
