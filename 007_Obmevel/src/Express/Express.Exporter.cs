/*
 * Serializes a Report into an indented XML document in two passes over the report. Write first
 * runs the nested Collector visitor, which gathers the fonts, images and styles in use and gives
 * each an id such as "Font1", "Image1" or "Style1". It then writes Info, Preferences, Resources,
 * Styles and Bookmarks, and finally visits the report again with the Exporter itself to emit
 * Sections. Consecutive pages of equal size and orientation share one Section, separated by
 * PageBreak; _size and _orientation track this between calls. Each visitor Process opens an
 * element that the matching Exit closes, so content visited in between nests inside it.
 */
namespace Obmevel.Express
{
	using System.IO;
	using System.Xml;
	using Obmevel.Graphics;
	using Obmevel.Graphics.Fonts;
	using Obmevel.Utils;
	using Obmevel.Utils.Deflater;
	using PDF = Obmevel.Report.Preferences.PDF;
	using XPS = Obmevel.Report.Preferences.XPS;
	using FontVariant = Obmevel.Report.FontVariant;
	using Orientation = Obmevel.Report.Orientation;
	using TextAlignment = Obmevel.Report.TextAlignment;

	/// <summary>
	/// Visitor that turns report content into XML elements; it has to be driven through Write,
	/// which sets _writer and _collector before any visiting takes place.
	/// </summary>
	internal class Exporter : Visitor
	{
		#region Private fields

		/// <summary>
		/// Report being exported; fixed by the constructor and read by every Save method.
		/// </summary>
		private	Report						_report;
		/// <summary>
		/// Output target, assigned by Write; each Save and Process method writes through it.
		/// </summary>
		private	XmlTextWriter				_writer;
		/// <summary>
		/// Deflate engine used only by SaveFonts to compress font data before Base64 encoding.
		/// </summary>
		private	Obmevel.Utils.Deflater.Engine	_compressor;
		/// <summary>
		/// Ids and resource lists built during the first pass; every GetId lookup depends on that
		/// pass having seen the object.
		/// </summary>
		private	Collector					_collector;
		/// <summary>
		/// Page size of the Section that is currently open; it is null until the first page is
		/// visited, which also tells SaveSections whether a Section is left open.
		/// </summary>
		private	PageSize					_size;
		/// <summary>
		/// Orientation of the open Section, compared with each following page together with _size.
		/// </summary>
		private	Orientation					_orientation;

		#endregion

		#region Public constructor

		/// <summary>
		/// Only stores the report and creates the compressor; nothing is written until Write is
		/// called.
		/// </summary>
		public Exporter(Report report)
		{
			this._report		= report;			
			this._compressor	= new Obmevel.Utils.Deflater.Engine();
		}

		#endregion

		#region Public methods

		/// <summary>
		/// Sets tab indentation and double quotes, opens the root Report element, and runs the
		/// Collector before SaveReport, because SaveResources and SaveStyles read its lists and
		/// every GetId returns null for objects it has not seen. The writer is flushed but not
		/// closed.
		/// </summary>
		public void Write(XmlTextWriter writer)
		{
			this._writer		= writer;

			this._writer.Formatting			= System.Xml.Formatting.Indented;
			this._writer.IndentChar			= '\t';
			this._writer.Indentation		= 1;
			this._writer.QuoteChar			= '\"';

			this._writer.WriteStartDocument();

			this._writer.WriteStartElement("Report");

			// A fresh Collector on each call makes the id numbering restart at 1 for every export.
			this._collector = new Collector();

			this._report.Process(this._collector);

			this.SaveReport();

			this._writer.WriteEndElement();

			this._writer.WriteEndDocument();
			this._writer.Flush();
		}

		#endregion

		#region Private methods (save report)

		/// <summary>
		/// The call order fixes the order of the Report element's children, with resource and style
		/// definitions coming before the Sections that use their ids.
		/// </summary>
		private void SaveReport()
		{
			this.SaveInfo();
			this.SavePreferences();
			this.SaveResources();
			this.SaveStyles();
			this.SaveBookmarks();
			this.SaveSections();
		}

		/// <summary>
		/// Null or empty string fields are dropped by SetAttribute, while Created is always written
		/// through the DateTime overload.
		/// </summary>
		private void SaveInfo()
		{
			IInfo	info	= this._report.Info;

			this._writer.WriteStartElement("Info");

			this.SetAttribute("Title", info.Title);
			this.SetAttribute("Subject", info.Subject);
			this.SetAttribute("Author", info.Author);
			this.SetAttribute("Manager", info.Manager);
			this.SetAttribute("Company", info.Company);
			this.SetAttribute("Creator", info.Creator);
			this.SetAttribute("Copyright", info.Copyright);
			this.SetAttribute("Category", info.Category);
			this.SetAttribute("Keywords", info.Keywords);
			this.SetAttribute("Comments", info.Comments);
			this.SetAttribute("Created", info.Created);

			// Add "Modified" atribute only if it is different from "Created" one.
			
			if (!info.Modified.Equals(info.Created))
			{
				// Leaving Modified out when it equals Created means a reader has to fall back to
				// Created.
				this.SetAttribute("Modified", info.Modified);
			}

			// The cast assumes the report's info object is the concrete Info class; any other
			// IInfo implementation would throw InvalidCastException here.
			foreach (System.Collections.Generic.KeyValuePair<string, string> property in ((Info)info).Properties)
			{
				this.SaveInfoProperty(property);
			}

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Each custom property becomes a Property child; an empty value drops the Value attribute,
		/// leaving only Name.
		/// </summary>
		private void SaveInfoProperty(System.Collections.Generic.KeyValuePair<string, string> property)
		{
			this._writer.WriteStartElement("Property");

			this.SetAttribute("Name", property.Key);
			this.SetAttribute("Value", property.Value);

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Always writes a Preferences element holding one PDF child and then one XPS child.
		/// </summary>
		private void SavePreferences()
		{
			this._writer.WriteStartElement("Preferences");

			this.SavePreferences(this._report.Preferences.PDF);
			this.SavePreferences(this._report.Preferences.XPS);

			this._writer.WriteEndElement();
		}

		private void SavePreferences(PDF.IPreferences preferences)
		{
			this._writer.WriteStartElement("PDF");

			// ColorSpace is always written, as the enum's name.
			this.SetAttribute("ColorSpace", preferences.ColorSpace.ToString());

			// Save nested properties.

			this.SaveInfo(preferences.Info);
			// Viewer and Encryptor follow Info as children of the PDF element; Encryptor can be
			// omitted entirely.
			this.SaveViewer(preferences.Viewer);
			this.SaveEncryptor(preferences.Encryptor);

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Nested Info inside the PDF element; ShowCreator is written as "True" or "False" through
		/// the bool overload.
		/// </summary>
		private void SaveInfo(PDF.IInfo info)
		{
			this._writer.WriteStartElement("Info");

			this.SetAttribute("AuthorType", info.AuthorType.ToString());
			this.SetAttribute("ShowCreator", info.ShowCreator);

			this._writer.WriteEndElement();
		}

		private void SaveViewer(PDF.IViewer viewer)
		{
			this._writer.WriteStartElement("Viewer");

			// All six viewer flags are written every time, even when false.
			this.SetAttribute("HideToolbar", viewer.HideToolbar);
			this.SetAttribute("HideMenubar", viewer.HideMenubar);
			this.SetAttribute("HideWindowUI", viewer.HideWindowUI);
			this.SetAttribute("FitWindow", viewer.FitWindow);
			this.SetAttribute("CenterWindow", viewer.CenterWindow);
			this.SetAttribute("DisplayDocTitle", viewer.DisplayDocTitle);

			this._writer.WriteEndElement();
		}

		private void SaveEncryptor(PDF.IEncryptor encryptor)
		{
			// Encryptor is written only when a password is non-null or the permissions are
			// restricted. A non-null but empty password still triggers the element, although
			// SavePassword then leaves that attribute out.
			if (encryptor.Password.Owner != null || encryptor.Password.User != null ||
				((PDF.Permissions)encryptor.Permissions).Restricted())
			{
				this._writer.WriteStartElement("Encryptor");

				// Save nested properties.

				this.SavePassword(encryptor.Password);
				this.SavePermissions(encryptor.Permissions);

				this._writer.WriteEndElement();
			}
		}

		private void SavePassword(PDF.IPassword password)
		{
			this._writer.WriteStartElement("Password");

			// Null or empty passwords are skipped, so a missing attribute means that password is
			// unset.
			this.SetAttribute("Owner", password.Owner);
			this.SetAttribute("User", password.User);

			this._writer.WriteEndElement();
		}

		private void SavePermissions(PDF.IPermissions permissions)
		{
			this._writer.WriteStartElement("Permissions");

			// All four permission flags are always written as "True" or "False".
			this.SetAttribute("Add", permissions.Add);
			this.SetAttribute("Copy", permissions.Copy);
			this.SetAttribute("Modify", permissions.Modify);
			this.SetAttribute("Print", permissions.Print);

			this._writer.WriteEndElement();
		}

		private void SavePreferences(XPS.IPreferences preferences)
		{
			// The XPS element holds only its Info child.
			this._writer.WriteStartElement("XPS");

			// Save nested properties.

			this.SaveInfo(preferences.Info);

			this._writer.WriteEndElement();
		}

		private void SaveInfo(XPS.IInfo info)
		{
			this._writer.WriteStartElement("Info");

			// CreatorType is always written, as the enum's name.
			this.SetAttribute("CreatorType", info.CreatorType.ToString());

			this._writer.WriteEndElement();
		}

		private void SaveResources()
		{
			// The whole Resources element is skipped when nothing was collected for embedding.
			// Fonts implementing IResource are never in the Fonts list, so they never produce a
			// Font element here.
			if (this._collector.Fonts.Count == 0 && this._collector.Images.Count == 0)
			{
				return;
			}

			this._writer.WriteStartElement("Resources");

			this.SaveFonts();
			this.SaveImages();

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Each embedded font becomes a Font element whose id matches the one used in Style and
		/// Label attributes; its content is the deflated stream in Base64.
		/// </summary>
		private void SaveFonts()
		{
			byte[]	data;

			// Save all document fonts.

			foreach (Font font in this._collector.Fonts)
			{
				this._writer.WriteStartElement("Font");

				this.SetAttribute("Id", this._collector.GetId(font));

				// Compress font data before save it into stream.

				font.Stream.Position = 0;
				data = this._compressor.Deflate(font.Stream).ToArray();
				this._writer.WriteBase64(data, 0, data.Length);

				this._writer.WriteEndElement();
			}
		}

		/// <summary>
		/// Images are written as their raw stream bytes in Base64 without compression, in contrast
		/// to fonts.
		/// </summary>
		private void SaveImages()
		{
			byte[]	data;

			// Save all document images.

			foreach (Obmevel.Graphics.Image image in this._collector.Images)
			{
				this._writer.WriteStartElement("Image");

				this.SetAttribute("Id", this._collector.GetId(image));

				// Extract image data from image stream.

				image.Stream.Position = 0;
				// The buffer is sized to the full stream length so that the image is written in
				// one piece.
				data = new byte[image.Stream.Length];
				image.Stream.Read(data, 0, data.Length);
				this._writer.WriteBase64(data, 0, data.Length);

				this._writer.WriteEndElement();
			}
		}

		private void SaveStyles()
		{
			// When no text produced a style, the Styles element is omitted.
			if (this._collector.Styles.Count == 0)
			{
				return;
			}

			this._writer.WriteStartElement("Styles");

			// Save all document styles.

			foreach (Style style in this._collector.Styles)
			{
				// Ids come from the collector, so the output order follows first use: Style1,
				// Style2, and so on.
				this.SaveStyle(style, this._collector.GetId(style));
			}

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Zero spacings are omitted. Font, brush and highlight are tried in compact attribute form
		/// first, and pens are always written as attributes. Every attribute must come before any
		/// nested Font or Brush child, because XmlWriter cannot add attributes once element content
		/// has started.
		/// </summary>
		private void SaveStyle(Style style, string id)
		{
			this._writer.WriteStartElement("Style");

			this.SetAttribute("Id", id);

			if (style.CharSpacing != 0f)
			{
				this.SetAttribute("CharSpacing", style.CharSpacing);
			}

			if (style.WordSpacing != 0f)
			{
				this.SetAttribute("WordSpacing", style.WordSpacing);
			}

			// These calls run before the nested fallbacks below, since the fallbacks write child
			// elements and no attribute could follow them.
			bool fontAsAttribute		= this.SaveFontAsAttribute("Font", style.Font, style.FontVariant);
			bool brushAsAttribute		= this.SaveBrushAsAttribute("Brush", style.Brush);
			bool hightlightAsAttribute	= this.SaveBrushAsAttribute("Highlight", style.Highlight);

			this.SavePenAsAttribute("Strikeout", style.Strikeout);
			this.SavePenAsAttribute("Underline", style.Underline);

			// Save nested properties.

			if (!fontAsAttribute)
			{
				this.SaveFont("Font", style.Font, style.FontVariant);
			}

			if (!brushAsAttribute)
			{
				this.SaveBrush("Brush", style.Brush);
			}

			if (!hightlightAsAttribute)
			{
				this.SaveBrush("Highlight", style.Highlight);
			}

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Builds "id, size" with the size formatted by Converter.ToString(size, 3), and appends ",
		/// Subscript" or ", Superscript" for those variants; for example "Font2, &lt;size&gt;,
		/// Superscript". A null font returns true after writing nothing, so no nested element
		/// follows either.
		/// </summary>
		private bool SaveFontAsAttribute(string name, Font font, FontVariant fontVariant)
		{
			if (font == null)
			{
				return true;
			}

			string	value	= this._collector.GetId(font) + ", ";

			value += Converter.ToString(font.Size, 3);

			if (fontVariant == FontVariant.Subscript)
			{
				value += ", Subscript";
			}

			if (fontVariant == FontVariant.Superscript)
			{
				value += ", Superscript";
			}

			this.SetAttribute(name, value);

			return true;
		}

		/// <summary>
		/// Nested form of a font: an element named by tag, carrying Source, Size and an optional
		/// variant flag.
		/// </summary>
		private void SaveFont(string tag, Font font, FontVariant fontVariant)
		{
			if (font == null)
			{
				return;
			}

			this._writer.WriteStartElement(tag);

			this.SaveFont(font, fontVariant);

			this._writer.WriteEndElement();
		}

		private void SaveFont(Font font, FontVariant fontVariant)
		{
			if (font == null)
			{
				return;
			}

			// Source holds the collector id, which is either the font's resource name or "FontN".
			this.SetAttribute("Source", this._collector.GetId(font));
			this.SetAttribute("Size", font.Size);

			if (fontVariant == FontVariant.Subscript)
			{
				this.SetAttribute("Subscript", true);
			}

			if (fontVariant == FontVariant.Superscript)
			{
				this.SetAttribute("Superscript", true);
			}
		}

		/// <summary>
		/// Compact form for brushes: a solid brush becomes its color string, and a two-stop linear
		/// gradient becomes "start, end" plus ", angle" when the angle is non-zero. Other brush
		/// types, and linear gradients with any other stop count, leave value null and return false
		/// so the caller writes a nested element. A null brush returns true and writes nothing.
		/// </summary>
		private bool SaveBrushAsAttribute(string name, Brush brush)
		{
			if (brush == null)
			{
				return true;
			}

			string	value	= null;

			switch (brush.Type)
			{
			case BrushType.SolidColor:
				value = ((SolidColorBrush)brush).Color.ToString();
				break;
			case BrushType.LinearGradient:
				LinearGradientBrush	linearBrush	= (LinearGradientBrush)brush;
				if (linearBrush.Blend.Count == 2)
				{
					value = linearBrush.Blend[0].Color.ToString() + ", " + linearBrush.Blend[1].Color.ToString();
					if (linearBrush.Angle != 0f)
					{
						value += ", " + Converter.ToString(linearBrush.Angle, 3);
					}
				}
				break;
			default:
				break;
			};

			if (value == null)
			{
				return false;
			}

			this.SetAttribute(name, value);

			return true;
		}

		/// <summary>
		/// Nested form of a brush, an element named by tag; a null brush produces no element at
		/// all.
		/// </summary>
		private void SaveBrush(string tag, Brush brush)
		{
			if (brush == null)
			{
				return;
			}

			this._writer.WriteStartElement(tag);

			this.SaveBrush(brush);

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Always writes Type, then type-specific attributes, leaving out defaults: angle 0,
		/// centre, radius and focus of (0.5, 0.5), scale 1 and offset (0, 0). Gradients with
		/// exactly two stops use StartColor and EndColor; any other count, and both Direct
		/// variants, write a Blend child after the attributes.
		/// </summary>
		private void SaveBrush(Brush brush)
		{
			if (brush == null)
			{
				return;
			}

			this.SetAttribute("Type", brush.Type.ToString());

			switch (brush.Type)
			{
			case BrushType.SolidColor:
				SolidColorBrush	solidBrush	= (SolidColorBrush)brush;
				this.SetAttribute("Color", solidBrush.Color.ToString());
				break;
			case BrushType.LinearGradient:
				LinearGradientBrush	linearBrush	= (LinearGradientBrush)brush;
				// Angle is written before the stop check because the Blend child written in the
				// else branch must come after every attribute.
				if (linearBrush.Angle != 0f)
				{
					this.SetAttribute("Angle", Converter.ToString(linearBrush.Angle, 3));
				}
				if (linearBrush.Blend.Count == 2)
				{
					this.SetAttribute("StartColor", linearBrush.Blend[0].Color.ToString());
					this.SetAttribute("EndColor", linearBrush.Blend[1].Color.ToString());
				}
				else
				{
					this.SaveBlend(linearBrush.Blend);
				}
				break;
			case BrushType.LinearGradientDirect:
				LinearGradientDirectBrush	linearDirectBrush	= (LinearGradientDirectBrush)brush;
				this.SetAttribute("Rectangle", linearDirectBrush.Rectangle.ToString());
				this.SetAttribute("Transform", linearDirectBrush.Transform.ToString());
				this.SaveBlend(linearDirectBrush.Blend);
				break;
			case BrushType.RadialGradient:
				RadialGradientBrush	radialBrush	= (RadialGradientBrush)brush;
				if (radialBrush.Angle != 0f)
				{
					this.SetAttribute("Angle", Converter.ToString(radialBrush.Angle, 3));
				}
				// Each point is compared per component, so for example a centre of (0.5, 0.3) is
				// written because its Y differs from the 0.5 default.
				if (radialBrush.Center.X != 0.5f || radialBrush.Center.Y != 0.5f) 
				{
					this.SetAttribute("Center", radialBrush.Center.ToString());
				}
				if (radialBrush.Radius.X != 0.5f || radialBrush.Radius.Y != 0.5f) 
				{
					this.SetAttribute("Radius", radialBrush.Radius.ToString());
				}
				if (radialBrush.Focus.X != 0.5f || radialBrush.Focus.Y != 0.5f) 
				{
					this.SetAttribute("Focus", radialBrush.Focus.ToString());
				}
				if (radialBrush.Blend.Count == 2)
				{
					this.SetAttribute("StartColor", radialBrush.Blend[0].Color.ToString());
					this.SetAttribute("EndColor", radialBrush.Blend[1].Color.ToString());
				}
				else
				{
					this.SaveBlend(radialBrush.Blend);
				}
				break;
			case BrushType.RadialGradientDirect:
				RadialGradientDirectBrush	radialDirectBrush	= (RadialGradientDirectBrush)brush;
				if (radialDirectBrush.Center.X != 0.5f || radialDirectBrush.Center.Y != 0.5f) 
				{
					this.SetAttribute("Center", radialDirectBrush.Center.ToString());
				}
				if (radialDirectBrush.Radius.X != 0.5f || radialDirectBrush.Radius.Y != 0.5f) 
				{
					this.SetAttribute("Radius", radialDirectBrush.Radius.ToString());
				}
				if (radialDirectBrush.Focus.X != 0.5f || radialDirectBrush.Focus.Y != 0.5f) 
				{
					this.SetAttribute("Focus", radialDirectBrush.Focus.ToString());
				}
				// Direct radial brushes always write Transform and a full Blend, whatever their
				// stop count.
				this.SetAttribute("Transform", radialDirectBrush.Transform.ToString());
				this.SaveBlend(radialDirectBrush.Blend);
				break;
			case BrushType.Texture:
				TextureBrush	textureBrush	= (TextureBrush)brush;
				// The image id exists because the collector registered texture images through
				// ProcessBrush.
				this.SetAttribute("Image", this._collector.GetId(textureBrush.Image));
				if (textureBrush.Angle != 0f)
				{
					this.SetAttribute("Angle", Converter.ToString(textureBrush.Angle, 3));
				}
				if (textureBrush.Scale != 1f)
				{
					this.SetAttribute("Scale", Converter.ToString(textureBrush.Scale, 3));
				}
				if (textureBrush.Offset.X != 0f || textureBrush.Offset.Y != 0f)
				{
					this.SetAttribute("Offset", textureBrush.Offset.ToString());
				}
				break;
			case BrushType.TextureDirect:
				TextureDirectBrush	textureDirectBrush	= (TextureDirectBrush)brush;
				this.SetAttribute("Image", this._collector.GetId(textureDirectBrush.Image));
				this.SetAttribute("Transform", textureDirectBrush.Transform.ToString());
				break;
			default:
				break;
			}
		}

		/// <summary>
		/// Writes the whole pen as a single string from pen.ToString; a null pen adds nothing.
		/// </summary>
		private void SavePenAsAttribute(string name, Pen pen)
		{
			if (pen == null)
			{
				return;
			}

			this.SetAttribute(name, pen.ToString());
		}

		/// <summary>
		/// Nested pen element; within this class only Process(Path) uses it.
		/// </summary>
		private void SavePen(string tag, Pen pen)
		{
			if (pen == null)
			{
				return;
			}

			this._writer.WriteStartElement(tag);

			this.SavePen(pen);

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Color is always written. Width 1, Solid dash, Flat cap, Miter join and a miter limit of
		/// 10 are treated as defaults and omitted.
		/// </summary>
		private void SavePen(Pen pen)
		{
			if (pen == null)
			{
				return;
			}

			this.SetAttribute("Color", pen.Color.ToString());

			if (pen.Width != 1f)
			{
				this.SetAttribute("Width", Converter.ToString(pen.Width, 3));
			}

			if (pen.Style != DashStyle.Solid)
			{
				this.SetAttribute("Style", pen.Style.ToString());
			}

			if (pen.Cap != LineCap.Flat)
			{
				this.SetAttribute("Cap", pen.Cap.ToString());
			}

			if (pen.Join != LineJoin.Miter)
			{
				this.SetAttribute("Join", pen.Join.ToString());
			}

			if (pen.MiterLimit != 10f)
			{
				this.SetAttribute("MiterLimit", Converter.ToString(pen.MiterLimit, 3));
			}
		}

		/// <summary>
		/// One Entry per stop, in the order the blend enumerates them.
		/// </summary>
		private void SaveBlend(ColorBlend blend)
		{
			this._writer.WriteStartElement("Blend");

			foreach (ColorBlend.Entry entry in blend)
			{
				this.SaveBlendEntry(entry);
			}

			this._writer.WriteEndElement();
		}

		private void SaveBlendEntry(ColorBlend.Entry entry)
		{
			this._writer.WriteStartElement("Entry");

			this.SetAttribute("Color", entry.Color.ToString());
			// Offset goes through the float overload, like the other numeric values.
			this.SetAttribute("Offset", entry.Offset);

			this._writer.WriteEndElement();
		}

		private void SaveBookmarks()
		{
			// Bookmarks is written even when the report has no bookmarks.
			this._writer.WriteStartElement("Bookmarks");

			// Save all report root bookmarks.

			foreach (Bookmark bookmark in this._report.Bookmarks)
			{
				this.SaveBookmark(bookmark);
			}

			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Writes each bookmark recursively with its children nested inside it. Opened is written
		/// only when false, so its absence means opened; a null or empty Reference or Caption is
		/// dropped.
		/// </summary>
		private void SaveBookmark(Bookmark bookmark)
		{
			this._writer.WriteStartElement("Bookmark");

			this.SetAttribute("Reference", bookmark.Reference);
			this.SetAttribute("Caption", bookmark.Caption);
			if (!bookmark.Opened)
			{
				this.SetAttribute("Opened", bookmark.Opened);
			}

			// Process all child bookmarks.

			foreach (Bookmark child in bookmark.Content)
			{
				this.SaveBookmark(child);
			}

			this._writer.WriteEndElement();
		}		
		
		/// <summary>
		/// Writes nothing when there are no pages. Otherwise this runs the second visitor pass.
		/// Process(Page) leaves the last Section open so that later pages can join it, which is why
		/// it is closed here when _size shows a section was started.
		/// </summary>
		private void SaveSections()
		{
			if (this._report.Pages.Count == 0)
			{
				return;
			}

			this._writer.WriteStartElement("Sections");

			this._report.Process(this);

			if (this._size != null)
			{
				this._writer.WriteEndElement();
			}

			this._writer.WriteEndElement();
		}

		#endregion

		#region Public methods (visitor)

		/// <summary>
		/// Compares each page with the open Section: equal size and orientation produce a
		/// PageBreak, anything else closes the current Section and starts a new one. For example,
		/// A4 portrait, A4 portrait, then A4 landscape yields Section, PageBreak, then a second
		/// Section with Orientation. Either way a full-size Site is opened for Exit(Page) to close,
		/// and the page's content nests inside it.
		/// </summary>
		public override void Process(Page page)
		{
			// A page of the same size and orientation becomes a page break, otherwise a new section starts.

			if (page.Size.Equals(this._size) && page.Orientation== this._orientation)
			{

				this._writer.WriteStartElement("PageBreak");
				this._writer.WriteEndElement();
			}
			else
			{
				// No section is open before the first page, so there is nothing to close.
				if (this._size != null)
				{
					this._writer.WriteEndElement();
				}

				this._size			= page.Size;
				this._orientation	= page.Orientation;

				this._writer.WriteStartElement("Section");

				this.SetAttribute("Size", this._size.ToString());
				// Portrait is the default and is left out.
				if (page.Orientation != Orientation.Portrait)
				{
					this.SetAttribute("Orientation", page.Orientation.ToString());
				}
			}

			// Create main page box.

			this._writer.WriteStartElement("Site");
			// The Site covers the whole page, and the page's elements are positioned within it.
			this.SetAttribute("Width", "100%");
			this.SetAttribute("Height", "100%");
		}

		/// <summary>
		/// Closes only the Site; the Section stays open for any following page of the same kind.
		/// </summary>
		public override void Exit(Page page)
		{
			this._writer.WriteEndElement();
		}
		
		/// <summary>
		/// Zero offsets, angle, width, indent and interval and Left alignment are omitted. The
		/// content is mixed text and elements, so indentation is switched off until Exit(Text)
		/// restores it; indenting would put whitespace into the text. Units are grouped into runs,
		/// buffered in content and flushed only when the hyperlink or the style changes. Link wraps
		/// hyperlinked runs and Block wraps runs styled differently from the text. The Text element
		/// itself is left open for Exit.
		/// </summary>
		public override void Process(Text text)
		{
			this._writer.WriteStartElement("Text");

			this.SetAttribute("Id", text.Id);
			this.SetAttribute("Style", this._collector.GetId(text.Style));
			if (text.Left != 0)
			{
				this.SetAttribute("Left", text.Left);
			}
			if (text.Top != 0)
			{
				this.SetAttribute("Top", text.Top);
			}
			if (text.Angle != 0)
			{
				this.SetAttribute("Angle", text.Angle);
			}
			if (text.Width != 0)
			{
				this.SetAttribute("Width", text.Width);
			}
			if (text.Alignment != TextAlignment.Left)
			{
				this.SetAttribute("Alignment", text.Alignment.ToString());
			}
			if (text.Indent != 0)
			{
				this.SetAttribute("Indent", text.Indent);
			}
			if (text.Interval != 0)
			{
				this.SetAttribute("Interval", text.Interval);
			}
			this.SetAttribute("Leader", text.Leader);

			// Save text content.

			this._writer.Formatting = Formatting.None;

			// These flags track open children. A Block may sit inside a Link, so any open Block
			// has to be closed before its Link.
			bool	blockOpened	= false;
			bool	linkOpened	= false;

			// blockStyle is the style of the current run; it starts as the text's own style, which
			// needs no Block.
			Style		blockStyle	= text.Style;
			Hyperlink	hyperlink	= null;
			CharBuffer	content		= new CharBuffer();

			foreach (Text.Unit unit in text.Units)
			{
				// linkState forces the style check below to run when a link boundary has just
				// closed a Block, so that the Block can be reopened.
				bool	linkState	= false;

				// Check hyperlink attribute.

				if ((object)hyperlink != (object)unit.Hyperlink)
				{

					// Flush accumulated symbols.

					if (content.Count > 0)
					{
						// Pending characters belong to the previous link, so they are written
						// before that link closes.
						this._writer.WriteString(content.ToString());
						content.Clear();
					}

					// The hyperlink changes only when the unit refers to a different object; the
					// comparison is by reference, not by content.
					hyperlink = unit.Hyperlink;

					// Close previos opened link.

					if (linkOpened)
					{
						// Closing a link first closes the Block nested inside it, and sets
						// linkState so the style is reapplied for the next run.
						if (blockOpened)
						{
							this._writer.WriteEndElement();
							blockOpened = false;
						}
						this._writer.WriteEndElement();
						linkState	= true;
						linkOpened	= false;
					}

					// Open new link.

					if (hyperlink != null)
					{
						// A Block opened outside any link is closed before the Link starts, so
						// Links are never nested inside Blocks; linkState then makes the style get
						// reapplied inside the Link.
						if (blockOpened)
						{
							this._writer.WriteEndElement();
							blockOpened = false;
							linkState = true;
						}
						this._writer.WriteStartElement("Link");
						this.SetAttribute("Reference", hyperlink.Reference);
						// When the unit's style differs from the current run, the style goes onto
						// the Link itself, or is omitted if it equals the text's style. Clearing
						// linkState then means no extra Block is opened. For example, with text
						// style Style1 and a linked unit in Style2, the output is Link with
						// Style="Style2" and no Block.
						if ((object)blockStyle != (object)unit.Style)
						{
							blockStyle = unit.Style;
							if ((object)blockStyle != (object)text.Style)
							{
								this.SetAttribute("Style", this._collector.GetId(blockStyle));
							}
							linkState = false;
						}
						linkOpened = true;
					}
				}

				// blockState is set below when a Block has to be opened for this unit's run.
				bool	blockState	= false;

				// Check style attribute.

				if (linkState || (object)blockStyle != (object)unit.Style)
				{

					// Flush accumulated symbols.

					if (content.Count > 0)
					{
						// Characters written so far belong to the previous style, so they are
						// flushed before the Block changes.
						this._writer.WriteString(content.ToString());
						content.Clear();
					}

					blockStyle = unit.Style;

					// Close previous opened block.

					if (blockOpened)
					{
						// An open Block is always closed on a style change, even if the new style
						// needs no Block.
						this._writer.WriteEndElement();
						blockOpened = false;
					}

					// Open new block if it has different style.

					if ((object)blockStyle != (object)text.Style)
					{
						// Going back to the text's own style only closes the Block; any other
						// style opens a new one.
						blockState = true;
					}
				}

				if (blockState)
				{
					this._writer.WriteStartElement("Block");
					this.SetAttribute("Style", this._collector.GetId(blockStyle));
					blockOpened	= true;
				}

				// Write text unit as string.

				switch (unit.Type)
				{
				// A Word adds its text, a Space adds a single space and an EOL adds "\n"; other
				// unit types add nothing.
				case Text.UnitType.Word:
					content.Add(((Text.Word)unit).Text.ToString());
					break;
				case Text.UnitType.Space:
					content.Add(" ");
					break;
				case Text.UnitType.EOL:
					content.Add("\n");
					break;
				default:
					break;
				}
			}

			// Flush accumulated symbols.

			if (content.Count > 0)
			{
				// The last run is flushed, then the Block is closed before the Link to keep the
				// nesting valid.
				this._writer.WriteString(content.ToString());
			}

			// Close block if it it opened.

			if (blockOpened)
			{
				this._writer.WriteEndElement();
			}

			// Close link if it it opened.

			if (linkOpened)
			{
				this._writer.WriteEndElement();
			}
		}

		/// <summary>
		/// Closes Text, then turns indentation back on for the elements that follow.
		/// </summary>
		public override void Exit(Text text)
		{
			this._writer.WriteEndElement();

			this._writer.Formatting = Formatting.Indented;
		}

		/// <summary>
		/// Zero offsets, angle and width are omitted; Source is the collector's "ImageN" id for the
		/// shared image data.
		/// </summary>
		public override void Process(Image image)
		{
			this._writer.WriteStartElement("Image");

			this.SetAttribute("Id", image.Id);
			if (image.Left != 0)
			{
				this.SetAttribute("Left", image.Left);
			}
			if (image.Top != 0)
			{
				this.SetAttribute("Top", image.Top);
			}
			if (image.Angle != 0)
			{
				this.SetAttribute("Angle", image.Angle);
			}
			this.SetAttribute("Source", this._collector.GetId(image.Value));
			if (image.Width != 0)
			{
				this.SetAttribute("Width", image.Width);
			}
		}

		public override void Exit(Image image)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// X, Y and Text are written every time, although an empty Text is dropped. The font uses
		/// the Normal variant, so its compact form never carries a Subscript or Superscript suffix.
		/// </summary>
		public override void Process(Label label)
		{
			this._writer.WriteStartElement("Label");

			this.SetAttribute("X", label.X);
			this.SetAttribute("Y", label.Y);
			this.SetAttribute("Text", label.Text);
			if (label.Angle != 0)
			{
				this.SetAttribute("Angle", label.Angle);
			}

			bool	fontAsAttribute		= this.SaveFontAsAttribute("Font", label.Font, FontVariant.Normal);
			bool	brushAsAttribute	= this.SaveBrushAsAttribute("Brush", label.Brush);

			if (!fontAsAttribute)
			{
				this.SaveFont("Font", label.Font, FontVariant.Normal);
			}

			if (!brushAsAttribute)
			{
				this.SaveBrush("Brush", label.Brush);
			}
		}

		public override void Exit(Label label)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// All four end-point coordinates are always written; the pen uses its compact string form.
		/// </summary>
		public override void Process(Line line)
		{
			this._writer.WriteStartElement("Line");

			this.SetAttribute("X1", line.X1);
			this.SetAttribute("Y1", line.Y1);
			this.SetAttribute("X2", line.X2);
			this.SetAttribute("Y2", line.Y2);

			this.SavePenAsAttribute("Pen", line.Pen);
		}

		public override void Exit(Line line)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Points is written in the collection's own string form.
		/// </summary>
		public override void Process(Polyline polyline)
		{
			this._writer.WriteStartElement("Polyline");

			this.SetAttribute("Points", polyline.Points.ToString());

			this.SavePenAsAttribute("Pen", polyline.Pen);
		}

		public override void Exit(Polyline polyline)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// The pen attribute comes before the brush because the brush may fall back to a nested
		/// child element.
		/// </summary>
		public override void Process(Polygon polygon)
		{
			this._writer.WriteStartElement("Polygon");

			this.SetAttribute("Points", polygon.Points.ToString());

			this.SavePenAsAttribute("Pen", polygon.Pen);

			bool brushAsAttribute	= this.SaveBrushAsAttribute("Brush", polygon.Brush);

			if (!brushAsAttribute)
			{
				this.SaveBrush("Brush", polygon.Brush);
			}
		}

		public override void Exit(Polygon polygon)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Radius and Angle are omitted when zero; the brush falls back to a nested element only
		/// when it has no compact form.
		/// </summary>
		public override void Process(Rectangle rectangle)
		{
			this._writer.WriteStartElement("Rectangle");

			this.SetAttribute("X", rectangle.X);
			this.SetAttribute("Y", rectangle.Y);
			this.SetAttribute("Width", rectangle.Width);
			this.SetAttribute("Height", rectangle.Height);

			if (rectangle.Radius != 0f)
			{
				this.SetAttribute("Radius", rectangle.Radius);
			}

			if (rectangle.Angle != 0f)
			{
				this.SetAttribute("Angle", rectangle.Angle);
			}

			this.SavePenAsAttribute("Pen", rectangle.Pen);

			bool brushAsAttribute	= this.SaveBrushAsAttribute("Brush", rectangle.Brush);

			if (!brushAsAttribute)
			{
				this.SaveBrush("Brush", rectangle.Brush);
			}
		}

		public override void Exit(Rectangle rectangle)
		{
			this._writer.WriteEndElement();
		}

		public override void Process(Ellipse ellipse)
		{
			this._writer.WriteStartElement("Ellipse");

			this.SetAttribute("X", ellipse.X);
			this.SetAttribute("Y", ellipse.Y);
			this.SetAttribute("Width", ellipse.Width);
			this.SetAttribute("Height", ellipse.Height);

			if (ellipse.Angle != 0f)
			{
				this.SetAttribute("Angle", ellipse.Angle);
			}

			this.SavePenAsAttribute("Pen", ellipse.Pen);

			bool brushAsAttribute	= this.SaveBrushAsAttribute("Brush", ellipse.Brush);

			if (!brushAsAttribute)
			{
				this.SaveBrush("Brush", ellipse.Brush);
			}
		}

		public override void Exit(Ellipse ellipse)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Only an outline is written: the start and end angles plus the pen, with no brush.
		/// </summary>
		public override void Process(Arc arc)
		{
			this._writer.WriteStartElement("Arc");

			this.SetAttribute("X", arc.X);
			this.SetAttribute("Y", arc.Y);
			this.SetAttribute("Width", arc.Width);
			this.SetAttribute("Height", arc.Height);
			this.SetAttribute("StartAngle", arc.StartAngle);
			this.SetAttribute("EndAngle", arc.EndAngle);

			if (arc.Angle != 0f)
			{
				this.SetAttribute("Angle", arc.Angle);
			}

			this.SavePenAsAttribute("Pen", arc.Pen);
		}

		public override void Exit(Arc arc)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Like Arc, but with a brush, which is compact where possible and nested otherwise.
		/// </summary>
		public override void Process(Pie pie)
		{
			this._writer.WriteStartElement("Pie");

			this.SetAttribute("X", pie.X);
			this.SetAttribute("Y", pie.Y);
			this.SetAttribute("Width", pie.Width);
			this.SetAttribute("Height", pie.Height);
			this.SetAttribute("StartAngle", pie.StartAngle);
			this.SetAttribute("EndAngle", pie.EndAngle);

			if (pie.Angle != 0f)
			{
				this.SetAttribute("Angle", pie.Angle);
			}

			this.SavePenAsAttribute("Pen", pie.Pen);
			
			bool brushAsAttribute	= this.SaveBrushAsAttribute("Brush", pie.Brush);

			if (!brushAsAttribute)
			{
				this.SaveBrush("Brush", pie.Brush);
			}
		}

		public override void Exit(Pie pie)
		{
			this._writer.WriteEndElement();
		}

		/// <summary>
		/// Unlike the other shapes, the pen and brush are always nested elements. They are followed
		/// by one child per command, in path order. ClosePath is an empty element, and unknown
		/// command types are skipped.
		/// </summary>
		public override void Process(Path path)
		{
			this._writer.WriteStartElement("Path");

			this.SavePen("Pen", path.Pen);

			this.SaveBrush("Brush", path.Brush);

			foreach (Obmevel.Graphics.Path.ICommand command in path.Data.Commands)
			{
				switch (command.Type)
				{
				case Obmevel.Graphics.Path.CommandType.MoveTo:
					Obmevel.Graphics.Path.MoveToCommand	moveTo	= (Obmevel.Graphics.Path.MoveToCommand)command;
					this._writer.WriteStartElement("MoveTo");
					this.SetAttribute("X", moveTo.X);
					this.SetAttribute("Y", moveTo.Y);
					this._writer.WriteEndElement();
					break;
				case Obmevel.Graphics.Path.CommandType.LineTo:
					Obmevel.Graphics.Path.LineToCommand	lineTo	= (Obmevel.Graphics.Path.LineToCommand)command;
					this._writer.WriteStartElement("LineTo");
					this.SetAttribute("X", lineTo.X);
					this.SetAttribute("Y", lineTo.Y);
					this._writer.WriteEndElement();
					break;
				case Obmevel.Graphics.Path.CommandType.CurveTo:
					Obmevel.Graphics.Path.CurveToCommand curveTo = (Obmevel.Graphics.Path.CurveToCommand)command;
					this._writer.WriteStartElement("CurveTo");
					this.SetAttribute("X1", curveTo.X1);
					this.SetAttribute("Y1", curveTo.Y1);
					this.SetAttribute("X2", curveTo.X2);
					this.SetAttribute("Y2", curveTo.Y2);
					this.SetAttribute("X3", curveTo.X3);
					this.SetAttribute("Y3", curveTo.Y3);
					this._writer.WriteEndElement();
					break;
				case Obmevel.Graphics.Path.CommandType.ClosePath:
					this._writer.WriteStartElement("ClosePath");
					this._writer.WriteEndElement();
					break;
				default:
					break;
				}
			}
		}

		public override void Exit(Path path)
		{
			this._writer.WriteEndElement();
		}

		#endregion

		#region Private methods (xml)

		/// <summary>
		/// Null or empty strings are skipped, so optional text attributes and null GetId results
		/// simply disappear. The other overloads always write.
		/// </summary>
		private void SetAttribute(string name, string value)
		{
			if (!string.IsNullOrEmpty(value))
			{
				this._writer.WriteAttributeString(name, value);
			}
		}

		private void SetAttribute(string name, int value)
		{
			this._writer.WriteAttributeString(name, value.ToString());
		}

		/// <summary>
		/// Floats are formatted through Converter.ToString with 3, the same call used for the other
		/// float attributes in this class.
		/// </summary>
		private void SetAttribute(string name, float value)
		{
			this._writer.WriteAttributeString(name, Converter.ToString(value, 3));
		}

		/// <summary>
		/// Written as "True" or "False" from Boolean.ToString.
		/// </summary>
		private void SetAttribute(string name, bool value)
		{
			this._writer.WriteAttributeString(name, value.ToString());
		}

		private void SetAttribute(string name, System.DateTime value)
		{
			// Formatted with Converter.DateTimeFormatInfo rather than the current culture's
			// settings.
			this._writer.WriteAttributeString(name, System.Convert.ToString(value, Converter.DateTimeFormatInfo));
		}

		#endregion

		#region Collector class

		/// <summary>
		/// First-pass visitor that finds the styles, fonts and images the report uses. The
		/// dictionaries map each object to its id, and the lists keep first-encounter order, which
		/// sets both the id numbers and the output order. Lookups use the objects' own Equals and
		/// GetHashCode.
		/// </summary>
		private class Collector : Visitor
		{
			private	System.Collections.Generic.Dictionary<Font, string>		_fontIds;
			private	System.Collections.Generic.Dictionary<Obmevel.Graphics.Image, string>	_imageIds;
			private	System.Collections.Generic.Dictionary<Style, string>	_styleIds;

			private	System.Collections.Generic.List<Font>					_fonts;
			private	System.Collections.Generic.List<Obmevel.Graphics.Image>	_images;
			private	System.Collections.Generic.List<Style>					_styles;

			public Collector()
			{
				// The capacity of 25 only presizes the dictionaries and does not limit them.
				this._fontIds	= new System.Collections.Generic.Dictionary<Font, string>(25);
				this._imageIds	= new System.Collections.Generic.Dictionary<Obmevel.Graphics.Image, string>(25);
				this._styleIds	= new System.Collections.Generic.Dictionary<Style, string>(25);

				this._fonts		= new System.Collections.Generic.List<Font>();
				this._images	= new System.Collections.Generic.List<Obmevel.Graphics.Image>();
				this._styles	= new System.Collections.Generic.List<Style>();
			}

			#region Public properties

			public System.Collections.Generic.List<Font> Fonts
			{
				get { return this._fonts; }
			}

			public System.Collections.Generic.List<Obmevel.Graphics.Image> Images
			{
				get { return this._images; }
			}

			public System.Collections.Generic.List<Style> Styles
			{
				get { return this._styles; }
			}

			#endregion

			#region Visitor methods

			/// <summary>
			/// Registers the text's style and each style change between units. Comparing with the
			/// previous unit by reference skips repeats cheaply, and AddStyle removes any remaining
			/// duplicates.
			/// </summary>
			public override void Process(Text text)
			{
				Style style = text.Style;

				this.AddStyle(style);
				foreach (Text.Unit unit in text.Units)
				{
					if ((object)style != (object)unit.Style)
					{
						style = unit.Style;
						this.AddStyle(style);
					}
				}
			}

			public override void Process(Image image)
			{
				this.AddImage(image.Value);
			}

			public override void Process(Label label)
			{
				this.AddFont(label.Font);
				this.ProcessBrush(label.Brush);
			}

			public override void Process(Polygon polygon)
			{
				this.ProcessBrush(polygon.Brush);
			}

			public override void Process(Rectangle rectangle)
			{
				this.ProcessBrush(rectangle.Brush);
			}

			public override void Process(Ellipse ellipse)
			{
				this.ProcessBrush(ellipse.Brush);
			}

			public override void Process(Pie pie)
			{
				this.ProcessBrush(pie.Brush);
			}

			public override void Process(Path path)
			{
				this.ProcessBrush(path.Brush);
			}

			#endregion

			#region Private methods

			/// <summary>
			/// Only the two texture brush types reference an image; other brush types need nothing
			/// registered.
			/// </summary>
			private void ProcessBrush(Brush brush)
			{
				if (brush == null)
				{
					return;
				}
				switch (brush.Type)
				{
				case BrushType.Texture:
					this.AddImage(((TextureBrush)brush).Image);
					break;
				case BrushType.TextureDirect:
					this.AddImage(((TextureDirectBrush)brush).Image);
					break;
				default:
					break;
				}
			}

			/// <summary>
			/// Fonts implementing IResource get their ResourceName as id and are left out of Fonts,
			/// so they are referenced but not embedded. Other fonts are numbered by list position:
			/// two embedded fonts become Font1 and Font2 even if a resource font appears between
			/// them.
			/// </summary>
			private void AddFont(Font font)
			{
				if (font == null)
				{
					return;
				}
				if (!this._fontIds.ContainsKey(font))
				{
					if (font is Obmevel.Graphics.Fonts.IResource)
					{
						this._fontIds.Add(font, ((Obmevel.Graphics.Fonts.IResource)font).ResourceName);
					}
					else
					{
						this._fonts.Add(font);
						this._fontIds.Add(font, "Font" + this._fonts.Count.ToString());
					}
				}
			}

			/// <summary>
			/// Images are numbered Image1, Image2 and so on in the order first seen; a repeated
			/// image keeps its first id.
			/// </summary>
			private void AddImage(Obmevel.Graphics.Image image)
			{
				if (image == null)
				{
					return;
				}
				if (!this._imageIds.ContainsKey(image))
				{
					this._images.Add(image);
					this._imageIds.Add(image, "Image" + this._images.Count.ToString());
				}
			}

			/// <summary>
			/// A newly seen style also registers its font and both brushes, so resources reached
			/// only through styles still get ids and are embedded.
			/// </summary>
			private void AddStyle(Style style)
			{
				if (style == null)
				{
					return;
				}

				if (!this._styleIds.ContainsKey(style))
				{
					this._styles.Add(style);
					this._styleIds.Add(style, "Style" + this._styles.Count.ToString());

					this.AddFont(style.Font);
					this.ProcessBrush(style.Brush);
					this.ProcessBrush(style.Highlight);
				}
			}

			#endregion

			#region Public methods

			/// <summary>
			/// Returns null for a null or unregistered font; SetAttribute then drops the attribute.
			/// </summary>
			public string GetId(Font font)
			{
				if (font == null)
				{
					return null;
				}
				else if (this._fontIds.ContainsKey(font))
				{
					return this._fontIds[font];
				}
				else
				{
					return null;
				}
			}

			/// <summary>
			/// Returns null when the image is null or was never registered during the first pass.
			/// </summary>
			public string GetId(Obmevel.Graphics.Image image)
			{
				if (image == null)
				{
					return null;
				}
				else if (this._imageIds.ContainsKey(image))
				{
					return this._imageIds[image];
				}
				else
				{
					return null;
				}
			}

			/// <summary>
			/// Returns null when the style is null or was never registered; such a Style attribute
			/// is left out of the output.
			/// </summary>
			public string GetId(Style style)
			{
				if (style == null)
				{
					return null;
				}
				else if (this._styleIds.ContainsKey(style))
				{
					return this._styleIds[style];
				}
				else
				{
					return null;
				}
			}

			#endregion
		}

		#endregion
	}
}
