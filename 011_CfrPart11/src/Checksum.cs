/*
 * Turns a file's bytes into a decimal checksum string using a 32-bit multiply-by-33-then-XOR hash
 * (the djb2 variant); a missing file yields "0".
 */
using System.IO;
using System.Globalization;

namespace CfrPart11
{
    //Checksum Methods
    internal static class Checksum
    {
        internal static string Calculate(string fileName)
        {
            if (File.Exists(fileName))
            {
                byte[] fileToHash = File.ReadAllBytes(fileName);
                return CreateDjb2Hash(fileToHash).ToString(CultureInfo.InvariantCulture);
            }
            return "0";
        }

        // new fast hash function
        internal static uint CreateDjb2Hash(byte[] toHash)
        {
            uint hash = 5381;
            int idx = 0;
            while (idx < toHash.Length)
            {
                uint nextChar = toHash[idx++];
                // Computes hash*33 XOR byte, and overflow wraps in 32 bits. Example: empty input
                // stays 5381, and a single byte 0x41 gives 177573 ^ 65 = 177636.
                hash = ((hash << 5) + hash) ^ nextChar;
            }
            return hash;
        }
    }
}
