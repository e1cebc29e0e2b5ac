using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Obmevel.XPS
{
	/// <summary>
	/// One FixedPage part. Its Graphics writes the markup into Stream; the page keeps the fonts,
	/// images and link targets it uses and the hyperlink areas, which FixContent adds to the
	/// markup before the part is packed.
	/// </summary>
	internal class Page
	{
		private Document _document;
		private float _width;
		private float _height;
		private MemoryStream _stream;
		private Graphics _graphics;
		private List<Font> _fonts;
		private List<Image> _images;
		private List<Target> _targets;
		private List<Hyperlink> _hyperlinks;

		public Page(Document document, float width, float height)
		{
			_document = document;
			_width = width;
			_height = height;
			_stream = new MemoryStream();
			_fonts = new List<Font>();
			_images = new List<Image>();
			_targets = new List<Target>();
			_hyperlinks = new List<Hyperlink>();
			_graphics = new Graphics(this);
		}

		public Document Document
		{
			get { return _document; }
		}

		public float Width
		{
			get { return _width; }
		}

		public float Height
		{
			get { return _height; }
		}

		public MemoryStream Stream
		{
			get { return _stream; }
		}

		public IGraphics Graphics
		{
			get { return _graphics; }
		}

		public List<Font> Fonts
		{
			get { return _fonts; }
		}

		public List<Image> Images
		{
			get { return _images; }
		}

		public List<Target> Targets
		{
			get { return _targets; }
		}

		public Font GetFont(Obmevel.Graphics.Font font)
		{
			Font result = _document.GetFont(font);
			if (!_fonts.Contains(result))
				_fonts.Add(result);
			return result;
		}

		public Image GetImage(Obmevel.Graphics.Image image)
		{
			Image result = _document.GetImage(image);
			if (!_images.Contains(result))
				_images.Add(result);
			return result;
		}

		public Target GetTarget(float x, float y)
		{
			Target result = _document.GetTarget(this, x, y);
			if (!_targets.Contains(result))
				_targets.Add(result);
			return result;
		}

		/// <summary>
		/// A link that continues the previous one on the same row extends it instead.
		/// </summary>
		public void AddHyperlink(Obmevel.Graphics.Rectangle rectangle, Action action)
		{
			int count = _hyperlinks.Count;
			if (count == 0 || !_hyperlinks[count - 1].TryMerge(rectangle, action))
				_hyperlinks.Add(new Hyperlink(rectangle, action));
		}

		/// <summary>
		/// Adds the link targets (named empty canvases at their points) and the hyperlink areas
		/// (transparent paths with a NavigateUri) before the closing FixedPage tag that the
		/// page's Graphics.Flush wrote. Coordinates are in points, so they are scaled to pixels.
		/// </summary>
		public void FixContent()
		{
			if (_targets.Count == 0 && _hyperlinks.Count == 0)
				return;
			byte[] end = Encoding.UTF8.GetBytes("</FixedPage>");
			_stream.SetLength(_stream.Length - end.Length);
			_stream.Position = _stream.Length;
			Writer w = new Writer(_stream);
			w.StartElement("Canvas");
			w.SetAttribute("RenderTransform", new Obmevel.Graphics.Matrix(Utils.Converter.PointsToPixels(1), 0, 0, Utils.Converter.PointsToPixels(1), 0, 0));
			foreach (Target target in _targets)
			{
				w.StartElement("Canvas");
				w.SetAttribute("Name", target.ResourceName());
				w.SetAttribute("RenderTransform", new Obmevel.Graphics.Matrix(1, 0, 0, 1, target.X, target.Y));
				w.EndElement();
			}
			foreach (Hyperlink link in _hyperlinks)
			{
				Obmevel.Graphics.Rectangle r = link.Rectangle;
				w.StartElement("Path");
				w.SetAttribute("Data", "M " + Utils.Converter.ToString(r.X, 3) + "," + Utils.Converter.ToString(r.Y, 3) +
					" h " + Utils.Converter.ToString(r.Width, 3) + " v " + Utils.Converter.ToString(r.Height, 3) +
					" h " + Utils.Converter.ToString(-r.Width, 3) + " Z");
				w.SetAttribute("Fill", "#00FFFFFF");
				if (link.Action is URIAction)
					w.SetAttribute("FixedPage.NavigateUri", ((URIAction)link.Action).URI);
				else
					w.SetAttribute("FixedPage.NavigateUri", "../FixedDocument.fdoc#" + ((GotoAction)link.Action).Target.ResourceName());
				w.EndElement();
			}
			w.EndElement();
			w.Flush();
			_stream.Write(end, 0, end.Length);
		}

		/// <summary>
		/// Releases the markup and the drawing surface once the part is packed.
		/// </summary>
		public void Cleanup()
		{
			_stream = null;
			_graphics = null;
			_hyperlinks = null;
		}
	}

	internal class PageCollection : List<Page>
	{
	}
}
