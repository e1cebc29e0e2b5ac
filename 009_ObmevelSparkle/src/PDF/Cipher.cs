using System.IO;

namespace Obmevel.Sparkle.PDF
{
	/// <summary>
	/// Defines <b>Cipher</b> class.
	/// </summary>
	internal class Cipher
	{
		// methods

    #region Encrypt

    /// <summary>
    /// Encrypts buffer with specified key using alternative byte stream.
    /// </summary>
    /// <param name="buffer">data to encrypt</param>
    /// <param name="key">cipher key</param>
    /// <returns>encrypted data stream</returns>
    public MemoryStream Encrypt(byte[] buffer, byte[] key)
    {
      // The buffer is wrapped in a stream and read from position 0.
      MemoryStream output = new MemoryStream(buffer);
      MemoryStream encrypted = new MemoryStream();
      Encrypt(output, encrypted, key);
      return encrypted;
    }

    /// <summary>
    /// Encrypts an input stream with specified key using alternative byte stream.
    /// </summary>
    /// <param name="stream">data stream to encrypt</param>
    /// <param name="key">cipher key</param>
    /// <returns>encrypted data stream</returns>
    public MemoryStream Encrypt(System.IO.Stream stream, byte[] key)
    {
      // Reads from the stream's current position to its end, so callers reset Position first.
      MemoryStream encrypted = new MemoryStream();
      Encrypt(stream, encrypted, key);
      return encrypted;
    }

    /// <summary>
    /// Encrypts an input stream with specified key using alternative byte stream.
    /// </summary>
    /// <param name="input">input data stream</param>
    /// <param name="output">alternative data stream</param>
    /// <param name="key">cipher key</param>
    public static void Encrypt(System.IO.Stream input, System.IO.Stream output, byte[] key)
    {
      // This is RC4. The key schedule builds a permutation of 0..255 from the key, and each input
      // byte is then XORed with the next keystream byte. Running it again with the same key
      // restores the data.
      byte[] S = new byte[256];
      int length = key.Length;
      int index = 0;
      int m = 0;
      
      for (; index < 256; index++)
      {
        S[index] = (byte)index;
      }

      index = 0;
      for (; index < 256; index++)
      {
        // key[index % length] repeats the key across the 256 steps. An empty key throws
        // DivideByZeroException here.
        m = (((m + S[index]) + key[index % length]) % 256);
        byte t = S[index];
        S[index] = S[m];
        S[m] = t;
      }
      
      index = 0;
      m = 0;
      while (true)
      {
        int n = input.ReadByte();
        if (n == -1)
        {
          break;
        }
        
        index = ((index + 1) % 256);
        m = ((m + S[index]) % 256);
        
        byte t = S[index];
        S[index] = S[m];
        S[m] = t;

        int c = S[(S[index] + S[m]) % 256];
        // Output has exactly as many bytes as the input.
        output.WriteByte((byte)(n ^ c));
      }
    }

    #endregion
  }
}
