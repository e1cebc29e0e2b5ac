using System.Windows;
using Obmevel.Sparkle.PDF.Atoms;
using Obmevel.Sparkle.Utils;
using Obmevel.Sparkle.Graphics;

namespace Obmevel.Sparkle.PDF
{
	/// <summary>
	/// An object representing a shading resource.
	/// </summary>
	internal class AxialShading : Shading
	{
		/// <summary>
		/// The rectangle.
		/// </summary>
		private Obmevel.Sparkle.Graphics.Rectangle _rectangle;
		/// <summary>
		/// The gradiant function
		/// </summary>
		private GradientFunction _function;

		/// <summary>
		/// Constructs an AxialShading-object.
		/// </summary>
		/// <param name="rectangle">The shading coordinates.</param>
		/// <param name="blend">The color blend of the gradient.</param>
		public AxialShading(Obmevel.Sparkle.Graphics.Rectangle rectangle, ColorBlend blend) : base()
		{
			_rectangle = rectangle;
			_function = new GradientFunction(blend);
		}
		/// <summary>
		/// Registers the gradient function with the document so the reference written below points
		/// to a stored object.
		/// </summary>
		public override void AddNotify()
		{
			_document.Add(_function);
		}
		/// <summary>
		/// Writes the PDF-representation of this object.
		/// </summary>
		/// <param name="writer">The writer used.</param>
		public override void Write(Writer writer)
		{
			// Reference to the object itself.
			writer.Write(_id);
			writer.Write(" 0 obj");
			writer.Write((byte)'\n');

			Dictionary shading = new Dictionary();
			shading.WrapBound = 1;

			shading.Add(new Name("ShadingType"), new Integer(2));
			// Any other colour space leaves out ColorSpace.
			switch(_document.ColorSpace)
			{
				case ColorSpace.Gray:
					shading.Add(new Name("ColorSpace"), new Name("DeviceGray"));
					break;
				case ColorSpace.RGB:
					shading.Add(new Name("ColorSpace"), new Name("DeviceRGB"));
					break;
				case ColorSpace.CMYK:
					shading.Add(new Name("ColorSpace"), new Name("DeviceCMYK"));
					break;
			}

			shading.Add(new Name("AntiAlias"), new Boolean(_antiAlias));
			// The rectangle supplies the start and end points of the gradient axis.
			shading.Add(new Name("Coords"), new Obmevel.Sparkle.PDF.Atoms.Rectangle(_rectangle));
			shading.Add(new Name("Function"), new Reference(_function));
			// Extending both ends carries the end colours past the axis endpoints.
			Array extend = new Array();
			extend.Add(new Boolean(true));
			extend.Add(new Boolean(true));
			shading.Add(new Name("Extend"), extend);

			shading.Write(writer);
			writer.Write((byte)'\n');
			writer.Write("endobj");
			writer.Write((byte)'\n');
		}
	}
}
