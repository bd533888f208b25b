using System;
using System.Security.Cryptography;
using System.IO;
using System.Text;

namespace TalbeNia.Shared
{
    /// <summary>
    /// This class uses a symmetric key algorithm (Rijndael/AES) to encrypt and 
    /// decrypt data. As long as encryption and decryption routines use the same key,
    /// anything can be encrypted and decrypted.
    /// 
    /// This class can be used to encrypt and decrypt a file, a string, or a byte array.
    /// </summary>
    public class CryptoAES
    {
        private static readonly byte[] _salt = Encoding.ASCII.GetBytes("SALT_PLACEHOLDER");

        #region Encryption Routines
        /// <summary>
        /// Encrypts a byte array using a supplied Key and IV.
        /// </summary>
        /// <param name="clearData">The data to encrypt.</param>
        /// <param name="Key">The secret key used for encryption.</param>
        /// <param name="IV">The Initialization Vector (IV) to use to encrypt the data.</param>
        /// <returns>Encrypted data.</returns>
        public static byte[] Encrypt(byte[] clearData, byte[] Key, byte[] IV)
        {
            MemoryStream ms = new MemoryStream();
            Rijndael alg = Rijndael.Create();

            alg.Key = Key;       // Secret key used to encrypt the stream. (Same for encrypt and decrypt.)
            alg.IV = IV;         // Initialization Vector. Used to start encrypted stream. (Same for encrypt and decrypt.)

            CryptoStream cs = new CryptoStream(ms, alg.CreateEncryptor(), CryptoStreamMode.Write);
            cs.Write(clearData, 0, clearData.Length);           // Write encrypted data to stream.
            cs.Close();
            byte[] encryptedData = ms.ToArray();                // Convert data from memory stream to byte array.
            return encryptedData;
        }

        /// <summary>
        /// Encrypts a string using a supplied password.
        /// 
        /// PasswordDeriveBytes derives a 32-byte key and a 16-byte Initialization Vector
        /// from the password and a fixed salt value.
        /// </summary>
        /// <param name="clearText">The data to encrypt.</param>
        /// <param name="Password">The password to use to derive the Init Vector and Key.</param>
        /// <returns>Encrypted data, base64-encoded.</returns>
        public static string Encrypt(string clearText, string Password)
        {
            var clearData = Encoding.Unicode.GetBytes(clearText);
            var pdb = new PasswordDeriveBytes(Password, _salt);
            var encryptedData = Encrypt(clearData, pdb.GetBytes(32), pdb.GetBytes(16));
            return Convert.ToBase64String(encryptedData);
        }

        public static byte[] Encrypt(byte[] clearData, string Password)
        {
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, _salt);
            return Encrypt(clearData, pdb.GetBytes(32), pdb.GetBytes(16));

        }


        public static void Encrypt(string fileIn, string fileOut, string Password)
        {
            FileStream fsIn = new FileStream(fileIn, FileMode.Open, FileAccess.Read);
            FileStream fsOut = new FileStream(fileOut, FileMode.Create, FileAccess.Write);

            // Get Key and IV from password string given.
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, _salt);
            Rijndael alg = Rijndael.Create();
            alg.Padding = PaddingMode.PKCS7;
            alg.BlockSize = 128;
            alg.Key = pdb.GetBytes(32);
            alg.IV = pdb.GetBytes(16);

            CryptoStream cs = new CryptoStream(fsOut, alg.CreateEncryptor(), CryptoStreamMode.Write);

            int bufferLen = 4096;
            byte[] buffer = new byte[bufferLen];
            int bytesRead;
            do
            {
                bytesRead = fsIn.Read(buffer, 0, bufferLen);
                cs.Write(buffer, 0, bytesRead);
            } while (bytesRead != 0);

            cs.Close();                 // Write to disk.
            fsIn.Close();
        }
        #endregion

        #region Decryption Routines
        public static byte[] Decrypt(byte[] cipherData, byte[] Key, byte[] IV)
        {
            MemoryStream ms = new MemoryStream();
            Rijndael alg = Rijndael.Create();

            alg.Key = Key;
            alg.IV = IV;

            CryptoStream cs = new CryptoStream(ms, alg.CreateDecryptor(), CryptoStreamMode.Write);
            cs.Write(cipherData, 0, cipherData.Length);
            cs.Close();
            byte[] decryptedData = ms.ToArray();
            return decryptedData;
        }

        public static string Decrypt(string cipherText, string Password)
        {
            var cipherBytes = Convert.FromBase64String(cipherText);
            var pdb = new PasswordDeriveBytes(Password, _salt);
            var decryptedData = Decrypt(cipherBytes, pdb.GetBytes(32), pdb.GetBytes(16));
            return Encoding.Unicode.GetString(decryptedData);
        }
        public static byte[] Decrypt(byte[] cipherData, string Password)
        {
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, _salt);
            return Decrypt(cipherData, pdb.GetBytes(32), pdb.GetBytes(16));
        }


        public static void Decrypt(string fileIn, string fileOut, string Password)
        {
            FileStream fsIn = new FileStream(fileIn, FileMode.Open, FileAccess.Read);
            FileStream fsOut = new FileStream(fileOut, FileMode.Create, FileAccess.Write);
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(Password, _salt);

            Rijndael alg = Rijndael.Create();
            alg.Key = pdb.GetBytes(32);
            alg.IV = pdb.GetBytes(16);

            CryptoStream cs = new CryptoStream(fsOut, alg.CreateDecryptor(), CryptoStreamMode.Write);

            int bufferLen = 4096;
            byte[] buffer = new byte[bufferLen];
            int bytesRead;

            try
            {
                do
                {
                    bytesRead = fsIn.Read(buffer, 0, bufferLen);
                    cs.Write(buffer, 0, bytesRead);
                } while (bytesRead != 0);

                cs.Close();
            }
            finally
            {
                // A wrong password or a corrupt file throws at the last block; both files close.
                fsIn.Close();
                fsOut.Close();
            }
        }
        #endregion
    }
}
