using System;
using System.Runtime.InteropServices;
using System.Text;
using TalbeNia.Shared;

namespace TalbeNia.Service
{
    /// <summary>
    /// Machine-bound user key: the key stored in the registry must equal the encrypted serial of
    /// the volume, or the user has no administrator rights.
    /// </summary>
    public static class UserAuthentication
    {
        [DllImport("kernel32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern bool GetVolumeInformation(string rootPathName, StringBuilder volumeNameBuffer, int volumeNameSize,
            out uint volumeSerialNumber, out uint maximumComponentLength, out uint fileSystemFlags, StringBuilder fileSystemNameBuffer, int fileSystemNameSize);

        /// <summary>
        /// Serial number of the volume with this drive letter, e.g. "C". Gives 0 where no serial
        /// can be read (no such drive, or a system without drive letters).
        /// </summary>
        public static uint GetVolumeSerial(string drive)
        {
            uint serial, maxLength, flags;
            try
            {
                if (GetVolumeInformation(drive + @":\", null, 0, out serial, out maxLength, out flags, null, 0))
                {
                    return serial;
                }
            }
            catch (DllNotFoundException)
            {
            }
            catch (EntryPointNotFoundException)
            {
            }
            return 0;
        }

        /// <summary>
        /// Three XOR passes over the four bytes of the value: with the key, then each byte with the
        /// one before it, then each byte with the one after it.
        /// </summary>
        public static uint EncryptByTripleXor(uint value, CRYPTO_METHOD key)
        {
            byte[] bytes = BitConverter.GetBytes(value);
            for (int i = 0; i < bytes.Length; i++)
            {
                bytes[i] ^= (byte)key;
            }
            for (int i = 1; i < bytes.Length; i++)
            {
                bytes[i] ^= bytes[i - 1];
            }
            for (int i = bytes.Length - 2; i >= 0; i--)
            {
                bytes[i] ^= bytes[i + 1];
            }
            return BitConverter.ToUInt32(bytes, 0);
        }
    }
}
