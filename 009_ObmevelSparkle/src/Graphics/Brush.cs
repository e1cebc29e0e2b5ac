using System;
using Obmevel.Sparkle.Graphics;

namespace Obmevel.Sparkle.Graphics
{
	/// <summary>
	/// This abstract class defines the methods used to define a brush.
	/// </summary> 
	public abstract class Brush
	{
        internal abstract BrushType Type
        {
            get;
        }

		/// <summary>
		/// Initializes a new instance of the <strong>Brush</strong> class. 
		/// </summary> 
		protected Brush()
		{
		}
	}
    /// <summary>
    /// Marker base for brushes that paint directly rather than by reference.
    /// </summary>
    public abstract class DirectBrush : Brush
	{
        protected DirectBrush()
		{
		}
	}

    /// <summary>
    /// Image brush; the transform maps the image into the filled area.
    /// </summary>
    public class TextureDirectBrush : DirectBrush
	{
		private Image _image;
		private Matrix _transform;

        public TextureDirectBrush(Image image,Matrix transform)
		{
			// Both arguments are required, so later code can use them without null checks.
			if(image == null)
                throw new ArgumentNullException("image");
            if (transform == null)
                throw new ArgumentNullException("transform");
			_image = image;
			_transform = transform;
		}

        internal override BrushType Type
        {
            get { return BrushType.TextureDirect; }
        }

		public Image Image
		{
			get { return _image; }
		}

		public Matrix Transform
		{
			get { return _transform; }
		}
	}
}
