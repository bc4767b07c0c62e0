/*
 * Encrypts and decrypts byte arrays with a Rijndael algorithm and builds an uppercase hex MD5
 * digest of a string. The constructor fixes the key size and IV once. Each Encrypt or Decrypt call
 * sets the caller's key on the shared algorithm before building its transform, so a round trip
 * only restores the data when both calls get the same key.
 */
using System.Text;
using System.Security.Cryptography;
using System.IO;

using ECRIS.Court.DAL;

namespace ECRIS.Court.BusinessLogic
{
    public class EncryptionController
    {
        /// <summary>
        /// Shared by Encrypt and Decrypt. Its Key is replaced on every call, so the last key passed
        /// stays set on the instance.
        /// </summary>
        SymmetricAlgorithm _algorithm;

        public EncryptionController()
        {
                _algorithm = new RijndaelManaged();
                _algorithm.KeySize = 256; // AES-256
                // The IV is 16 bytes, one 128-bit block, which is the default Rijndael block size.
                // The same IV is used for every call.
                _algorithm.IV = new byte[] { 0x3a, 0x2a, 0x7b, 0x2f, 0x63, 0x08,
                                  0x72, 0xa9, 0x77, 0xeb,
                                  0x90, 0xda, 0x1c, 0x1e,
                                  0x3c, 0x2a };
        }

        /// <summary>
        /// Decrypts the data using 256 bit Rijndael the specified key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="encryptedData">The encrypted data.</param>
        /// <returns>the decrypted array</returns>
        public byte[] Decrypt(byte[] key, byte[] encryptedData)
        {
            byte[] data = new byte[encryptedData.Length];
            _algorithm.Key = key;
            ICryptoTransform encryptor = _algorithm.CreateDecryptor();

            using (MemoryStream memStream = new MemoryStream())
            {
                using (CryptoStream crypStream = new CryptoStream(memStream, encryptor, CryptoStreamMode.Write))
                {
                    crypStream.Write(encryptedData, 0, encryptedData.Length);
                    // Processes the last block and handles padding (PKCS7 by default). Without it,
                    // ToArray would miss the final bytes. A wrong key or cut-off input usually
                    // throws a CryptographicException here.
                    crypStream.FlushFinalBlock();
                }
                // Replaces the array allocated above. Plaintext is shorter than the ciphertext
                // once padding is removed.
                data = memStream.ToArray();
            }

            return data;
        }

        /// <summary>
        /// Encrypts the data using 256 bit Rijndael with the specified key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="data">The data.</param>
        /// <returns>the encrypted array</returns>
        public byte[] Encrypt(byte[] key, byte[] data)
        {
            byte[] encryptedData = new byte[data.Length];
            _algorithm.Key = key;
            ICryptoTransform encryptor = _algorithm.CreateEncryptor();

            using (MemoryStream memStream = new MemoryStream())
            {
                using (CryptoStream crypStream = new CryptoStream(memStream, encryptor, CryptoStreamMode.Write))
                {
                    crypStream.Write(data, 0, data.Length);
                    crypStream.FlushFinalBlock();
                }
                // Output length rounds up to the next multiple of 16 under the default padding.
                // For example, 20 bytes of input give 32 bytes, and exactly 16 bytes also give 32.
                encryptedData = memStream.ToArray();
            }

            return encryptedData;
        }

        
        public string CalculateMD5Hash(string input)
        {
            // step 1, calculate MD5 hash from input
            MD5 md5 = System.Security.Cryptography.MD5.Create();
            // Characters outside ASCII are encoded as '?', so strings that differ only in such
            // characters give the same hash.
            byte[] inputBytes = System.Text.Encoding.ASCII.GetBytes(input);
            byte[] hash = md5.ComputeHash(inputBytes);

            // step 2, convert byte array to hex string
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < hash.Length; i++)
            {
                // "X2" writes each byte as two uppercase hex digits, so the 16-byte MD5 digest
                // becomes a 32-character string.
                sb.Append(hash[i].ToString("X2"));
            }
            return sb.ToString();
        }
    }
}
