/*
 * Builds PDF objects for a document writer: the password security dictionary and its key
 * derivation, a holder for per-object keys, permission flags, a deflated soft-mask stream, link
 * annotations, axial and radial shadings, and the document catalog. Each Object subclass writes
 * itself as "id 0 obj", a dictionary and "endobj", and reads shared settings through the inherited
 * _document and the writer's Encryptor. Encrypt.CreateKeys must run before Encrypt.Write so that
 * OwnerKey and UserKey hold values for /O and /U. MasterKey must be set before Encryptor.UpdateKey
 * derives the object key that SoftMask.Write uses to encrypt its stream. Shadings add their
 * gradient function to the document in AddNotify, so the Function reference they write names an
 * object the document also holds.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;

using Obmevel.Graphics;

namespace Obmevel.PDF
{
    /// <summary>
    /// Turns the owner and user passwords into key material stored on an Encryptor, then writes the
    /// security dictionary. Both methods read _document.Permissions, so the object needs its
    /// document before either is called.
    /// </summary>
    class Encrypt : Obmevel.PDF.Object
    {
        /// <summary>
        /// A 32-byte table that fills short passwords up to 32 bytes and, once hashed, seeds the
        /// user key. The code here only reads it.
        /// </summary>
        private static byte[] Padding = new byte[]
        {
                0x28, 0xBF, 0x4E, 0x5E, 0x4E, 0x75, 0x8A, 0x41,
                0x64, 0x00, 0x4E, 0x56, 0xFF, 0xFA, 0x01, 0x08,
                0x2E, 0x2E, 0x00, 0xB6, 0xD0, 0x68, 0x3E, 0x80,
                0x2F, 0x0C, 0xA9, 0xFE, 0x64, 0x53, 0x69, 0x7A
        };

        private string _owner;
        private string _user;

        /// <summary>
        /// Either password may be null or empty; CreateKeys then falls back to Padding or to the
        /// user bytes.
        /// </summary>
        public Encrypt(string owner, string user)
		{
			_owner = owner;
            _user = user;
		}

        #region Object methods
        /// <summary>
        /// Derives three keys in order. OwnerKey comes from the owner bytes, and MasterKey hashes
        /// the user bytes, OwnerKey and the permission bits. UserKey is the hashed Padding
        /// encrypted with MasterKey, and that encryption needs MasterKey to exist first. Every
        /// encryption is repeated in 20 passes, each with the key bytes XORed by the pass number.
        /// </summary>
        public void CreateKeys(Encryptor encryptor)
        {
            // Length is taken from the string and bytes from ASCII, so each character gives one
            // byte; characters outside ASCII become '?' bytes under this encoding.
            System.Text.Encoding encoding = System.Text.Encoding.ASCII;
            int length;
            byte[] encryptedUser = new byte[32];
            if (_user != null)
            {
                length = _user.Length;
            }
            else
            {
                length = 0;
            }
            // Passwords longer than 32 characters are cut to their first 32 bytes; shorter ones
            // get Padding appended. For "abc" the result is 3 password bytes followed by the first
            // 29 Padding bytes.
            if (length > 0)
            {
                Array.Copy(encoding.GetBytes(_user), 0, encryptedUser, 0, Math.Min(length, 32));
                if (length < 32)
                {
                    Array.Copy(Padding, 0, encryptedUser, length, 32 - length);
                }
            }
            else
            {
                // A null or empty user password becomes the whole Padding table.
                Array.Copy(Padding, 0, encryptedUser, 0, 32);
            }

            byte[] encryptedOwner = new byte[32];
            if (_owner != null)
            {
                length = _owner.Length;
            }
            else
            {
                length = 0;
            }
            if (length > 0)
            {
                Array.Copy(encoding.GetBytes(_owner), 0, encryptedOwner, 0, Math.Min(length, 32));
                if (length < 32)
                {
                    Array.Copy(Padding, 0, encryptedOwner, length, 32 - length);
                }
            }
            else
            {
                // With no owner password the padded user bytes are used, so the owner key then
                // depends only on the user password.
                Array.Copy(encryptedUser, 0, encryptedOwner, 0, 32);
            }
            // One MD5 of the padded owner bytes plus 50 more over the result gives 51 rounds and a
            // 16-byte hash.
            byte[] hash = encryptor.MD5.ComputeHash(encryptedOwner);
            for (int n = 0; n < 50; n++)
            {
                hash = encryptor.MD5.ComputeHash(hash);
            }
            // The first pass encrypts the padded user bytes with the hash itself; the loop adds 19
            // more passes.
            MemoryStream stream = encryptor.Cipher.Encrypt(encryptedUser, hash);
            for (int n = 1; n < 20; n++)
            {
                byte[] key = new byte[16];
                for (int i = 0; i < 16; i++)
                {
                    // Each pass key is the hash with every byte XORed by n. For n = 3 and hash[0]
                    // = 0x10, key[0] is 0x13.
                    key[i] = (byte)(hash[i] ^ n);
                }
                // Rewinds the previous pass's output so the next pass starts at its first byte.
                stream.Position = 0;
                stream = encryptor.Cipher.Encrypt((System.IO.Stream)stream, key);
            }
            // The bytes of the last pass become /O and also feed the master key hash below.
            encryptor.OwnerKey = stream.ToArray();

            // Starts with 0xFFFFF000 and 0xC0 set, and each allowed permission ORs in its own
            // bits. With all four allowed the value is 0xFFFFFFFC. Add and Modify both set 0x20.
            // Write computes the same bits for /P, and this copy is what the master key hashes, so
            // the two agree only while they stay alike.
            uint permissions = 0XFFFFF0C0;
            if (_document.Permissions.Print)
            {
                permissions |= 4;
                permissions |= 0x800;
            }
            if (_document.Permissions.Modify)
            {
                permissions |= 8;
                permissions |= 0x20;
                permissions |= 0x100;
                permissions |= 0x400;
            }
            if (_document.Permissions.Copy)
            {
                permissions |= 0x10;
                permissions |= 0x200;
            }
            if (_document.Permissions.Add)
            {
                permissions |= 0x20;
            }
            // Master key input is 32 padded user bytes, then OwnerKey, then the four permission
            // bytes with the lowest first. 0xFFFFFFFC goes out as FC FF FF FF.
            stream = new MemoryStream();
            Writer writer = new Writer(stream);
            writer.Write(encryptedUser);
            writer.Write(encryptor.OwnerKey);
            writer.Write((byte)(permissions & 0XFF));
            writer.Write((byte)((permissions >> 8) & 0XFF));
            writer.Write((byte)((permissions >> 16) & 0XFF));
            writer.Write((byte)((permissions >> 24) & 0XFF));
            stream.Position = 0;
            // Hashes the whole buffer from position 0, then rehashes the result 50 more times.
            byte[] key2 = encryptor.MD5.ComputeHash(stream);
            for (int n = 0; n < 50; n++)
            {
                key2 = encryptor.MD5.ComputeHash(key2);
            }
            // Stored before it is used below, and again later by UpdateKey for per-object keys.
            encryptor.MasterKey = key2;
            // The user key encrypts the MD5 of Padding with the master key, again in 20 passes
            // with XORed keys.
            byte[] key3 = encryptor.MD5.ComputeHash(Padding);
            stream = encryptor.Cipher.Encrypt(key3, key2);
            for (int n = 1; n < 20; n++)
            {
                byte[] keyA = new byte[16];
                for (int i = 0; i < 16; i++)
                {
                    keyA[i] = (byte)(key2[i] ^ n);
                }
                stream.Position = 0;
                stream = encryptor.Cipher.Encrypt((System.IO.Stream)stream, keyA);
            }
            // Writes 16 bytes from an unseeded System.Random into the final stream at its current
            // position, so UserKey differs from run to run.
            Random random = new Random();
            for (int n = 0; n < 16; n++)
            {
                stream.WriteByte((byte)(random.Next(256)));
            }
            encryptor.UserKey = stream.ToArray();
        }

        /// <summary>
        /// Writes the security dictionary. /O and /U appear only when the writer has an Encryptor,
        /// and they take whatever CreateKeys stored on it.
        /// </summary>
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);
            Obmevel.PDF.Atoms.Dictionary dictionary = new Obmevel.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Filter"), new Obmevel.PDF.Atoms.Name("Standard"));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Length"), new Obmevel.PDF.Atoms.Integer(128));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("R"), new Obmevel.PDF.Atoms.Integer(3));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("V"), new Obmevel.PDF.Atoms.Integer(2));
            uint permissions = 0XFFFFF0C0;
            if (_document.Permissions.Print)
            {
                permissions |= 4;
                permissions |= 0x800;
            }
            if (_document.Permissions.Modify)
            {
                permissions |= 8;
                permissions |= 0x20;
                permissions |= 0x100;
                permissions |= 0x400;
            }
            if (_document.Permissions.Copy)
            {
                permissions |= 0x10;
                permissions |= 0x200;
            }
            if (_document.Permissions.Add)
            {
                permissions |= 0x20;
            }
            // The cast keeps the bit pattern, so a value with the top bit set is written as a
            // negative number: 0xFFFFFFFC becomes -4.
            dictionary.Add(new Obmevel.PDF.Atoms.Name("P"), new Obmevel.PDF.Atoms.Integer((int)permissions));
            Encryptor encryptor = writer.Encryptor;
            if (encryptor != null)
            {
                dictionary.Add(new Obmevel.PDF.Atoms.Name("O"), new Obmevel.PDF.Atoms.Literal(encryptor.OwnerKey));
                dictionary.Add(new Obmevel.PDF.Atoms.Name("U"), new Obmevel.PDF.Atoms.Literal(encryptor.UserKey));
            }
            dictionary.Write(writer);
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
		#endregion
    }

    /// <summary>
    /// Shared key state for one document. It holds one MD5 instance, one Cipher, the three keys
    /// that Encrypt.CreateKeys fills in, and the per-object Key from UpdateKey.
    /// </summary>
    class Encryptor
    {
        private Document _document;
        private MD5CryptoServiceProvider _md5;
        private Cipher _cipher;
        private byte[] _ownerKey;
        private byte[] _userKey;
        private byte[] _masterKey;
        private byte[] _key;

        public Encryptor(Document document)
        {
            _document = document;
            _md5 = new MD5CryptoServiceProvider();
            _cipher = new Cipher();
        }

        public Document Document
        {
            get
            {
                return _document;
            }
        }

        public MD5CryptoServiceProvider MD5
        {
            get
            {
                return _md5;
            }
        }

        public Cipher Cipher
        {
            get
            {
                return _cipher;
            }
        }

        public byte[] OwnerKey
        {
            get
            {
                return _ownerKey;
            }
            set
            {
                _ownerKey = value;
            }
        }

        public byte[] UserKey
        {
            get
            {
                return _userKey;
            }
            set
            {
                _userKey = value;
            }
        }

        public byte[] MasterKey
        {
            get
            {
                return _masterKey;
            }
            set
            {
                _masterKey = value;
            }
        }

        /// <summary>
        /// Null until UpdateKey has run; stream writers read whatever value was computed last.
        /// </summary>
        public byte[] Key
        {
            get
            {
                return _key;
            }
        }

        /// <summary>
        /// Sets Key to the MD5 of MasterKey followed by the low three bytes of id, lowest first,
        /// and two zero bytes. For id 300 (0x12C) the suffix is 2C 01 00 00 00. Bits of id above
        /// the third byte are dropped. MasterKey should already hold the value from CreateKeys.
        /// </summary>
        public void UpdateKey(int id)
        {
            MemoryStream stream = new MemoryStream();
            Writer writer = new Writer(stream);
            writer.Write(_masterKey);
            writer.Write((byte)(id));
            writer.Write((byte)(id >> 8));
            writer.Write((byte)(id >> 16));
            writer.Write((byte)(0));
            writer.Write((byte)(0));
            stream.Position = 0;
            _key = _md5.ComputeHash(stream);
        }
    }

    /// <summary>
    /// Four document permissions, all allowed by default, that Encrypt turns into permission bits.
    /// </summary>
    class Permissions
    {
        private bool _add;
        private bool _copy;
        private bool _modify;
        private bool _print;

        public Permissions()
        {
            _add = true;
            _copy = true;
            _modify = true;
            _print = true;
        }

        public bool Add
        {
            get
            {
                return _add;
            }
            set
            {
                _add = value;
            }
        }

        public bool Copy
        {
            get
            {
                return _copy;
            }
            set
            {
                _copy = value;
            }
        }

        public bool Modify
        {
            get
            {
                return _modify;
            }
            set
            {
                _modify = value;
            }
        }

        public bool Print
        {
            get
            {
                return _print;
            }
            set
            {
                _print = value;
            }
        }

        /// <summary>
        /// True when at least one permission is off. With only Copy set to false it returns true.
        /// </summary>
        public bool Restricted()
        {
            return !(_add && _copy && _modify && _print);
        }
    }

    /// <summary>
    /// Buffers soft-mask stream bytes in memory together with caller-supplied dictionary entries.
    /// Write deflates them and, when the writer has an Encryptor, encrypts them.
    /// </summary>
    class SoftMask : Obmevel.PDF.Object
    {
        private MemoryStream _content;
        private Obmevel.PDF.Atoms.Dictionary _dictionary;

        public SoftMask()
		{
            _content = new MemoryStream();
            _dictionary = new Obmevel.PDF.Atoms.Dictionary();
		}
		
        public MemoryStream Content
        {
            get
            {
                return _content;
            }
        }

        public Obmevel.PDF.Atoms.Dictionary Dictionary
        {
            get
            {
                return _dictionary;
            }
        }

        #region Object methods
        /// <summary>
        /// An empty Content produces an object with no dictionary or stream. A non-empty one is
        /// written once: afterwards _content is null and Content returns null.
        /// </summary>
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);
            if (_content.Length > 0)
            {
                Obmevel.PDF.Atoms.Dictionary dictionary = new Obmevel.PDF.Atoms.Dictionary();
                dictionary.WrapBound = 1;
                // Copies the entries into a new dictionary, so the Length and Filter entries added
                // below never reach the caller's Dictionary.
                foreach (Obmevel.PDF.Atoms.Dictionary.Entry entry in _dictionary)
                {
                    dictionary.Add(entry);
                }
                _content.Position = 0;
                // Deflates first and encrypts second, so the encrypted bytes hold compressed data
                // and the length below counts the final bytes.
                _content = _document.Compressor.Deflate((System.IO.Stream)_content);
                Encryptor encryptor = writer.Encryptor;
                if (encryptor != null)
                {
                    _content.Position = 0;
                    // Uses whatever Key the Encryptor computed last; this method does not call
                    // UpdateKey, so the key for this object must be set before Write.
                    _content = encryptor.Cipher.Encrypt((System.IO.Stream)_content, encryptor.Key);
                }
                // Length is the byte count after deflate and any encryption, matching the bytes
                // written between "stream" and "endstream".
                dictionary.Add(new Obmevel.PDF.Atoms.Name("Length"), new Obmevel.PDF.Atoms.Long(_content.Length));
                dictionary.Add(new Obmevel.PDF.Atoms.Name("Filter"), new Obmevel.PDF.Atoms.Name("FlateDecode"));
                dictionary.Write(writer);
                writer.Write((byte)10);
                writer.Write("stream");
                // A CR LF pair follows "stream", and another comes before "endstream".
                writer.Write((byte)13);
                writer.Write((byte)10);
                writer.WriteUnchecked(_content.ToArray());
                writer.Write((byte)13);
                writer.Write((byte)10);
                writer.Write("endstream");
                _content = null;
            }
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }

    /// <summary>
    /// Base for objects that link annotations reference through /A; it adds no members.
    /// </summary>
    abstract class Action : Obmevel.PDF.Object
    {
        protected Action()
        {

        }
    }

    /// <summary>
    /// A link annotation over a rectangle that points to an Action object.
    /// </summary>
    class Annot : Obmevel.PDF.Object
    {
        private Rectangle _rectangle;
        private Action _action;

        public Annot(Rectangle rectangle, Action action)
        {
            _rectangle = rectangle;
            _action = action;
        }

        /// <summary>
        /// Widens this annotation instead of creating a new one when the action is the same object
        /// and Y and Height match exactly. X spans are compared in thousandths with one unit of
        /// slack. With the current X=10, W=5 (10000 to 15001) and a new X=15, W=3 (15000 to 18001),
        /// the spans touch, the rectangle becomes their union and the result is true. Otherwise
        /// nothing changes and the result is false.
        /// </summary>
        public bool TryMerge(Rectangle rectangle, Action action)
        {
            // The object casts force a reference comparison even if Action defines its own
            // equality operator.
            if (((object)_action == (object)action) && (_rectangle.Y == rectangle.Y) && (_rectangle.Height == rectangle.Height))
            {
                int nextX = (int)((rectangle.X + rectangle.Width) * 1000f) + 1;
                int currentX = (int)(_rectangle.X * 1000f);
                int RectX = (int)(rectangle.X * 1000f);
                int currentNextX = (int)((_rectangle.X + _rectangle.Width) * 1000f) + 1;
                if ((nextX >= currentX) && (RectX <= currentNextX))
                {
                    _rectangle = _rectangle.Union(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
                    return true;
                }
            }
            return false;
        }

        #region Object methods
        /// <summary>
        /// Writes a Link annotation whose /Border is three zeros and whose /H is /N, pointing to
        /// the action by reference.
        /// </summary>
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);
            Obmevel.PDF.Atoms.Dictionary dictionary = new Obmevel.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Type"), new Obmevel.PDF.Atoms.Name("Annot"));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Subtype"), new Obmevel.PDF.Atoms.Name("Link"));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Rect"), new Obmevel.PDF.Atoms.Rectangle(_rectangle));
            Obmevel.PDF.Atoms.Array border = new Obmevel.PDF.Atoms.Array();
            border.Add(new Obmevel.PDF.Atoms.Real(0f));
            border.Add(new Obmevel.PDF.Atoms.Real(0f));
            border.Add(new Obmevel.PDF.Atoms.Real(0f));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Border"), border);
            dictionary.Add(new Obmevel.PDF.Atoms.Name("H"), new Obmevel.PDF.Atoms.Name("N"));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("A"), new Obmevel.PDF.Atoms.Reference(_action));
            dictionary.Write(writer);
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }

    /// <summary>
    /// A plain list of Annot objects with no added behaviour.
    /// </summary>
    class AnnotCollection : List<Annot>
    {
        public AnnotCollection()
        {

        }
    }

    /// <summary>
    /// A two-point gradient shading (ShadingType 2) whose Coords are written from a rectangle and
    /// whose colors come from a GradientFunction built from the blend.
    /// </summary>
    class AxialShading : Shading
    {
        private Rectangle _rectangle;
        private GradientFunction _function;

        public AxialShading(Rectangle rectangle, ColorBlend blend)
        {
            _rectangle = rectangle;
            _function = new GradientFunction(blend);
        }

        /// <summary>
        /// Adds the gradient function to the document, so the Function reference written later
        /// names an object the document also holds.
        /// </summary>
        public override void AddNotify()
        {
            _document.Add(_function);
        }

        #region Object methods
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);
            Obmevel.PDF.Atoms.Dictionary dictionary = new Obmevel.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.PDF.Atoms.Name("ShadingType"), new Obmevel.PDF.Atoms.Integer(2));
            // The color space follows the document setting; any other value writes no ColorSpace
            // entry.
            switch (_document.ColorSpace)
            {
                case ColorSpace.Gray:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("ColorSpace"), new Obmevel.PDF.Atoms.Name("DeviceGray"));
                    break;
                case ColorSpace.RGB:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("ColorSpace"), new Obmevel.PDF.Atoms.Name("DeviceRGB"));
                    break;
                case ColorSpace.CMYK:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("ColorSpace"), new Obmevel.PDF.Atoms.Name("DeviceCMYK"));
                    break;
            }
            dictionary.Add(new Obmevel.PDF.Atoms.Name("AntiAlias"), new Obmevel.PDF.Atoms.Boolean(_antiAlias));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Coords"), new Obmevel.PDF.Atoms.Rectangle(_rectangle));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Function"), new Obmevel.PDF.Atoms.Reference(_function));
            // Both Extend flags are true, so the colors continue past both ends of the axis.
            Obmevel.PDF.Atoms.Array extend = new Obmevel.PDF.Atoms.Array();
            extend.Add(new Obmevel.PDF.Atoms.Boolean(true));
            extend.Add(new Obmevel.PDF.Atoms.Boolean(true));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Extend"), extend);
            dictionary.Write(writer);
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }

    /// <summary>
    /// The document root. It points to the page tree, bookmarks, viewer preferences and an optional
    /// form.
    /// </summary>
    class Catalog : Obmevel.PDF.Object
    {
        private PageCollection _pages;
        private Bookmark _bookmarks;
        private ViewerPreferences _vp;
        private AcroForm _af;

        public Catalog(PageCollection pages, Bookmark bookmarks, ViewerPreferences vp)
        {
            _pages = pages;
            _bookmarks = bookmarks;
            _vp = vp;
        }

        public AcroForm AcroForm
        {
            get
            {
                return _af;
            }
            set
            {
                _af = value;
            }
        }

        #region Object methods
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);
            Obmevel.PDF.Atoms.Dictionary dictionary = new Obmevel.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Type"), new Obmevel.PDF.Atoms.Name("Catalog"));
            // Maps the document display mode to /PageMode; any other value leaves /PageMode out.
            switch (_document.DisplayMode)
            {
                case DisplayMode.Default:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("PageMode"), new Obmevel.PDF.Atoms.Name("UseNone"));
                    break;
                case DisplayMode.Bookmarks:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("PageMode"), new Obmevel.PDF.Atoms.Name("UseOutlines"));
                    break;
                case DisplayMode.Thumbnails:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("PageMode"), new Obmevel.PDF.Atoms.Name("UseThumbs"));
                    break;
                case DisplayMode.FullScreen:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("PageMode"), new Obmevel.PDF.Atoms.Name("FullScreen"));
                    break;
            }
            // Pages, Outlines and ViewerPreferences are always written as references, whereas
            // AcroForm appears only when one has been set.
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Pages"), new Obmevel.PDF.Atoms.Reference(_pages));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Outlines"), new Obmevel.PDF.Atoms.Reference(_bookmarks));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("ViewerPreferences"), new Obmevel.PDF.Atoms.Reference(_vp));
            if (_af != null)
            {
                dictionary.Add(new Obmevel.PDF.Atoms.Name("AcroForm"), new Obmevel.PDF.Atoms.Reference(_af));
            }
            dictionary.Write(writer);
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }

    /// <summary>
    /// A two-circle gradient shading (ShadingType 3) built from a center, radius and focus, with
    /// colors from a GradientFunction made from the blend.
    /// </summary>
    class RadialShading : Shading
    {
        private Point _center;
        private float _radius;
        private Point _focus;
        private GradientFunction _function;

        public RadialShading(Point center, float radius, Point focus, ColorBlend blend)
        {
            _center = center;
            _radius = radius;
            _focus = focus;
            _function = new GradientFunction(blend);
        }

        public override void AddNotify()
        {
            _document.Add(_function);
        }

        #region Object methods
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);
            Obmevel.PDF.Atoms.Dictionary dictionary = new Obmevel.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.PDF.Atoms.Name("ShadingType"), new Obmevel.PDF.Atoms.Integer(3));
            switch (_document.ColorSpace)
            {
                case ColorSpace.Gray:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("ColorSpace"), new Obmevel.PDF.Atoms.Name("DeviceGray"));
                    break;
                case ColorSpace.RGB:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("ColorSpace"), new Obmevel.PDF.Atoms.Name("DeviceRGB"));
                    break;
                case ColorSpace.CMYK:
                    dictionary.Add(new Obmevel.PDF.Atoms.Name("ColorSpace"), new Obmevel.PDF.Atoms.Name("DeviceCMYK"));
                    break;
            }
            dictionary.Add(new Obmevel.PDF.Atoms.Name("AntiAlias"), new Obmevel.PDF.Atoms.Boolean(_antiAlias));
            // Coords describe the first circle at the center with the given radius and the second
            // circle at the focus with radius 0.
            Obmevel.PDF.Atoms.Array coords = new Obmevel.PDF.Atoms.Array();
            coords.Add(new Obmevel.PDF.Atoms.Real(_center.X));
            coords.Add(new Obmevel.PDF.Atoms.Real(_center.Y));
            coords.Add(new Obmevel.PDF.Atoms.Real(_radius));
            coords.Add(new Obmevel.PDF.Atoms.Real(_focus.X));
            coords.Add(new Obmevel.PDF.Atoms.Real(_focus.Y));
            coords.Add(new Obmevel.PDF.Atoms.Real(0f));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Coords"), coords);
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Function"), new Obmevel.PDF.Atoms.Reference(_function));
            // Both Extend flags are true, so the colors continue beyond both circles.
            Obmevel.PDF.Atoms.Array extend = new Obmevel.PDF.Atoms.Array();
            extend.Add(new Obmevel.PDF.Atoms.Boolean(true));
            extend.Add(new Obmevel.PDF.Atoms.Boolean(true));
            dictionary.Add(new Obmevel.PDF.Atoms.Name("Extend"), extend);
            dictionary.Write(writer);
            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }
}
