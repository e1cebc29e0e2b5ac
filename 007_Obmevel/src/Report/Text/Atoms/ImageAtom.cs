using System.Drawing;

namespace Obmevel.Report.Text.Atoms
{
	/// <summary>
	/// Implements atom description for <c>Text</c> object.
	/// </summary>
	public class ImageAtom : Atom, IImageAtom
	{
		private string _source;
		private System.Drawing.Image _internalImage;
		private float _width;
		private float _height;
		private ImageAlignment _alignment;

		/// <summary>
		/// Creates instance of <c>ImageAtom</c>.
		/// </summary>
		public ImageAtom() : this( null, 0.0f, 0.0f, ImageAlignment.Bottom, null )
		{
		}

		/// <summary>
		/// Constructor with parameters.
		/// </summary>
		public ImageAtom ( System.Drawing.Image internalImage,
			               float width, float height,
			               ImageAlignment alignment,
			               IHyperlink hyperlink )
		{
			_type = AtomType.Image;
			// The source path is never set by a constructor and starts as null. It is assigned
			// only through the property.
			_source = null;
			_internalImage = internalImage;
			// A width and height of 0 are what the parameterless constructor gives, together with
			// Bottom alignment.
			_width = width;
			_height = height;
			_alignment = alignment;
			// Stored in the base Atom field shared by all atom types.
			_hyperlink = hyperlink;
		}

		/// <summary>
		/// Getter of path to image. Use silently while measuring only.
		/// </summary>
		public string Source
		{
			get { return _source; }
			set { _source = value; }
		}

		/// <summary>
		/// Getter of internal cached image. Do not use it silently.
		/// </summary>
		public System.Drawing.Image InternalImage
		{
			get { return _internalImage; }
			set { _internalImage = value; }
		}

		/// <summary>
		/// Getter of width of image.
		/// </summary>
		public float Width
		{
			get { return _width; }
			set { _width = value; }
		}

		/// <summary>
		/// Getter of height of image.
		/// </summary>
		public float Height
		{
			get { return _height; }
			set { _height = value; }
		}

		/// <summary>
		/// Getter of image alignment.
		/// </summary>
		public ImageAlignment Alignment
		{
			get { return _alignment; }
			set { _alignment = value; }
		}
	}
}
