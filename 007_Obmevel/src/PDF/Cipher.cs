/*
 * Implements the RC4 stream cipher. A 256-byte permutation is built from the key, and then each
 * input byte is XORed with the next keystream byte. XOR with the same keystream reverses itself,
 * so the same call also decrypts.
 */
using System.IO;

namespace Obmevel.PDF
{
    internal class Cipher
    {
        /// <summary>
        /// Both instance overloads return a new MemoryStream left positioned at its end. Callers
        /// read it with ToArray or rewind it first.
        /// </summary>
        public MemoryStream Encrypt(byte[] buffer, byte[] key)
        {
            MemoryStream input = new MemoryStream(buffer);
            MemoryStream output = new MemoryStream();

            Encrypt(input, output, key);

            return output;
        }

        public MemoryStream Encrypt(System.IO.Stream stream, byte[] key)
        {
            MemoryStream output = new MemoryStream();

            Encrypt(stream, output, key);

            return output;
        }

        // http://www.codeproject.com/csharp/arcfour.asp

        public static void Encrypt(System.IO.Stream input, System.IO.Stream output, byte[] key)
        {
            byte[] s = new byte[256];
            int length = key.Length;

            for (int i = 0; i < 256; i++)
                s[i] = (byte)i;

            int x = 0, y = 0;

            for (int i = 0; i < 256; i++)
            {
                // Key bytes are reused in a cycle. A 5-byte key supplies key[0] to key[4], then
                // key[0] again at i = 5.
                y = (y + s[i] + key[i % length]) & 255;

                byte temp = s[i];
                s[i] = s[y];
                s[y] = temp;
            }

            x = 0;
            y = 0;

            while (true)
            {
                // Reads from the input's current position to its end, which is why callers such as
                // CIDSet rewind it first.
                int b = input.ReadByte();

                if (b == -1)
                    break;

                x = (x + 1) & 255;
                y = (y + s[x]) & 255;

                byte temp = s[x];
                s[x] = s[y];
                s[y] = temp;

                int z = s[(s[x] + s[y]) & 255];

                output.WriteByte((byte)(b ^ z));
            }
        }
    }
}
