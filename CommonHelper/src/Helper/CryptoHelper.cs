using System;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace CommonHelper.Helper
{
    /// <summary>
    /// Password encryption of whole data objects (an environment file's content). The object is
    /// written as XML, encrypted with AES-256 under a key derived from the password and a random
    /// salt, and sealed with an HMAC so that a wrong password is recognised instead of yielding
    /// garbage. Stored text: Base64 of salt | IV | ciphertext | MAC.
    /// </summary>
    public static class CryptoHelper
    {
        private const int SaltSize = 16;
        private const int BlockSize = 16;
        private const int MacSize = 32;

        public static string EncryptWithPassword(IWin32Window owner, object data, Type type, string password)
        {
            byte[] salt = new byte[SaltSize];
            using (RandomNumberGenerator rng = RandomNumberGenerator.Create())
                rng.GetBytes(salt);

            byte[] plain = Encoding.UTF8.GetBytes(SerializerFunctions.GetXmlStringForObject(type, data));
            byte[] sealedData = Seal(plain, DeriveKey(password, salt));

            byte[] result = new byte[SaltSize + sealedData.Length];
            Buffer.BlockCopy(salt, 0, result, 0, SaltSize);
            Buffer.BlockCopy(sealedData, 0, result, SaltSize, sealedData.Length);
            return Convert.ToBase64String(result);
        }

        /// <summary>
        /// Returns null for a wrong password (ex then tells why). Text that is not such an encrypted
        /// block at all throws, so callers can tell a damaged file from a wrong password.
        /// </summary>
        public static object DecryptWithPassword(IWin32Window owner, string data, Type type, ref Exception ex, string password)
        {
            byte[] blob = Convert.FromBase64String(data);
            if (blob.Length < SaltSize + BlockSize + MacSize)
                throw new CryptographicException("The encrypted data is incomplete.");

            byte[] salt = new byte[SaltSize];
            Buffer.BlockCopy(blob, 0, salt, 0, SaltSize);
            byte[] plain = Open(blob, SaltSize, DeriveKey(password, salt));
            if (plain == null)
            {
                ex = new CryptographicException("The password is wrong.");
                return null;
            }

            return SerializerFunctions.GetObjectFromXmlString(type, Encoding.UTF8.GetString(plain));
        }

        /// <summary>64 key bytes: the first 32 for AES, the last 32 for the MAC.</summary>
        internal static byte[] DeriveKey(string secret, byte[] salt)
        {
            using (Rfc2898DeriveBytes derive = new Rfc2898DeriveBytes(secret ?? string.Empty, salt, 10000))
                return derive.GetBytes(64);
        }

        /// <summary>Encrypts with a random IV; returns IV | ciphertext | MAC.</summary>
        internal static byte[] Seal(byte[] plain, byte[] key)
        {
            using (Aes aes = Aes.Create())
            {
                aes.Key = Slice(key, 0, 32);
                aes.GenerateIV();
                byte[] cipher;
                using (ICryptoTransform encryptor = aes.CreateEncryptor())
                    cipher = encryptor.TransformFinalBlock(plain, 0, plain.Length);

                byte[] result = new byte[BlockSize + cipher.Length + MacSize];
                Buffer.BlockCopy(aes.IV, 0, result, 0, BlockSize);
                Buffer.BlockCopy(cipher, 0, result, BlockSize, cipher.Length);
                byte[] mac = Mac(key, result, 0, BlockSize + cipher.Length);
                Buffer.BlockCopy(mac, 0, result, BlockSize + cipher.Length, MacSize);
                return result;
            }
        }

        /// <summary>Opens what Seal wrote, starting at offset; null when the MAC does not match the key.</summary>
        internal static byte[] Open(byte[] blob, int offset, byte[] key)
        {
            int cipherLength = blob.Length - offset - BlockSize - MacSize;
            if (cipherLength <= 0)
                return null;

            byte[] mac = Mac(key, blob, offset, BlockSize + cipherLength);
            int diff = 0;
            for (int i = 0; i < MacSize; i++)
                diff |= mac[i] ^ blob[offset + BlockSize + cipherLength + i];
            if (diff != 0)
                return null;

            using (Aes aes = Aes.Create())
            {
                aes.Key = Slice(key, 0, 32);
                aes.IV = Slice(blob, offset, BlockSize);
                using (ICryptoTransform decryptor = aes.CreateDecryptor())
                    return decryptor.TransformFinalBlock(blob, offset + BlockSize, cipherLength);
            }
        }

        private static byte[] Mac(byte[] key, byte[] data, int offset, int count)
        {
            using (HMACSHA256 hmac = new HMACSHA256(Slice(key, 32, 32)))
                return hmac.ComputeHash(data, offset, count);
        }

        private static byte[] Slice(byte[] data, int offset, int count)
        {
            byte[] part = new byte[count];
            Buffer.BlockCopy(data, offset, part, 0, count);
            return part;
        }
    }
}
