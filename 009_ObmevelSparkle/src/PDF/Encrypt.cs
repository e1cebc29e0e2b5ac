/*
 * Derives the owner, master and user keys for PDF standard-security encryption and writes the
 * matching encryption dictionary. CreateKeys fills OwnerKey, MasterKey and UserKey on the
 * encryptor it is given, and Write later reads OwnerKey and UserKey back from writer.Encryptor.
 * Both methods read the permissions of _document, so it must be set before either is called.
 */
using System;
using System.IO;

using Obmevel.Sparkle.PDF.Atoms;
using Obmevel.Sparkle.Utils;

namespace Obmevel.Sparkle.PDF
{
	/// <summary>
	/// An object representing Encryption stuff.
	/// </summary>
	internal class Encrypt : Object
	{
		private static byte[] Padding =  new byte [] { 40, 191, 78, 94, 78, 117, 138, 65, 100, 0, 78, 86, 255, 250, 1, 8, 46, 46, 0, 182, 208, 104, 62, 128, 47, 12, 169, 254, 100, 83, 105, 122 };
		private string _owner;
		private string _user;

		/// <summary>
		/// Constructs a Encrypt-object.
		/// </summary>
		/// <param name="owner">The owner password.</param>
		/// <param name="user">The user password.</param>
		public Encrypt(string owner, string user)
		{
			_owner = owner;
			_user = user;
		}
		public void CreateKeys(Encryptor encryptor)
		{
			int len;

			byte[] userpad = new byte [32];
			// len counts characters; a 5-character password fills bytes 0–4 and the first 27
			// Padding bytes fill 5–31.
			len = (_user != null) ? _user.Length : 0;
			if (len > 0)
			{
				System.Array.Copy(Converter.ToBytes(_user), 0, userpad, 0, Math.Min(len, 32));
				if (len < 32)
				{
					System.Array.Copy(Padding, 0, userpad, len, 32 - len);
				}
			}
			else
			{
				// A null or empty password is replaced by the whole of Padding.
				System.Array.Copy(Padding, 0, userpad, 0, 32);
			}

			byte[] ownerpad = new byte [32];
			len = (_owner != null) ? _owner.Length : 0;
			if (len > 0)
			{
				System.Array.Copy(Converter.ToBytes(_owner), 0, ownerpad, 0, Math.Min(len, 32));
				if (len < 32)
				{
					System.Array.Copy(Padding, 0, ownerpad, len, 32 - len);
				}
			}
			else
			{
				System.Array.Copy(Padding, 0, ownerpad, 0, 32);
			}

			// The owner pad is hashed once and then rehashed 50 more times, and the result keys
			// the first encryption of the user pad.
			byte [] hash = encryptor.MD5.ComputeHash(ownerpad);
			for (int i = 0; i < 50; i++)
				hash = encryptor.MD5.ComputeHash(hash);

			MemoryStream stream = encryptor.Cipher.Encrypt(userpad, hash);
			// 19 further passes follow, each keyed by the first 16 hash bytes XORed with the pass
			// number; pass 3, for instance, flips the low two bits of every key byte.
			for (int i = 1; i < 20; i++)
			{
				byte [] key = new byte [16];
				for (int x = 0; x < 16; x++)
				{
					key [x] = (byte) (hash [x] ^ i);
				}
				stream.Position = 0;
				stream = encryptor.Cipher.Encrypt(stream, key);
			}
			encryptor.OwnerKey = stream.ToArray();

			// This bit word is rebuilt the same way in Write, and the two must match because it
			// feeds the MasterKey hash here and becomes P there.
			uint Permission = 0xfffff0c0;
			if (_document.Permissions.Print)
			{
				Permission |= 0x0004;
				Permission |= 0x0800;
			}
			if (_document.Permissions.Modify)
			{
				Permission |= 0x0008;
				Permission |= 0x0020;
				Permission |= 0x0100;
				Permission |= 0x0400;
			}
			if (_document.Permissions.Copy)
			{
				Permission |= 0x0010;
				Permission |= 0x0200;
			}
			if (_document.Permissions.Add)
			{
				Permission |= 0x0020;
			}

			stream = new MemoryStream();
			Writer writer = new Writer(stream);

			// The hash input is the 32-byte user pad, then the owner key, then the permission word
			// with its low byte first.
			writer.Write(userpad);
			writer.Write(encryptor.OwnerKey);
			writer.Write((byte)Permission);
			writer.Write((byte)(Permission >> 8));
			writer.Write((byte)(Permission >> 16));
			writer.Write((byte)(Permission >> 24));

			stream.Position = 0;
			hash = encryptor.MD5.ComputeHash(stream);
			for (int i = 0; i < 50; i++)
				hash = encryptor.MD5.ComputeHash(hash);
			encryptor.MasterKey = hash;

			// Padding is hashed and then encrypted with MasterKey and the same 19 XOR-varied keys
			// used for the owner key.
			byte[] pad = encryptor.MD5.ComputeHash(Padding);

			stream = encryptor.Cipher.Encrypt(pad, hash);
			for (int i = 1; i < 20; i++)
			{
				byte [] key = new byte [16];
				for (int x = 0; x < 16; x++)
				{
					key [x] = (byte) (hash [x] ^ i);
				}
				stream.Position = 0;
				stream = encryptor.Cipher.Encrypt(stream, key);
			}

			// 16 bytes from Random are written to the stream before its contents become UserKey.
			Random random = new Random();
			for (int i = 0; i < 16; i++)
			{
				stream.WriteByte((byte)random.Next(256));
			}
			encryptor.UserKey = stream.ToArray();
		}
		public override void Write(Writer writer)
		{
			// Reference to the object itself.
			writer.Write(_id);
			writer.Write(" 0 obj");
			writer.Write((byte)'\n');

			Dictionary dictionary = new Dictionary();
			dictionary.WrapBound = 1;

			dictionary.Add(new Name("Filter"), new Name("Standard"));
			dictionary.Add(new Name("Length"), new Integer(128));
			dictionary.Add(new Name("R"), new Integer(3));
			dictionary.Add(new Name("V"), new Integer(2));

			uint Permission = 0xfffff0c0;
			if (_document.Permissions.Print)
			{
				Permission |= 0x0004;
				Permission |= 0x0800;
			}
			if (_document.Permissions.Modify)
			{
				Permission |= 0x0008;
				Permission |= 0x0020;
				Permission |= 0x0100;
				Permission |= 0x0400;
			}
			if (_document.Permissions.Copy)
			{
				Permission |= 0x0010;
				Permission |= 0x0200;
			}
			if (_document.Permissions.Add)
			{
				Permission |= 0x0020;
			}
			// In the default unchecked context the cast keeps the bit pattern, so with the high
			// bits of 0xfffff0c0 set, P is written as a negative number.
			dictionary.Add(new Name("P"), new Integer((int)Permission));

			Encryptor encryptor = writer.Encryptor;
			// O and U are written only when the writer carries an encryptor.
			if (encryptor != null)
			{
				dictionary.Add(new Name("O"), new Literal(encryptor.OwnerKey));
				dictionary.Add(new Name("U"), new Literal(encryptor.UserKey));
			}

			dictionary.Write(writer);

			writer.Write((byte)'\n');
			writer.Write("endobj");
			writer.Write((byte)'\n');
		}
	}
}
