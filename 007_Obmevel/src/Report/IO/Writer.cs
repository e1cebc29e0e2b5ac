/*
 * Serializes a report model into an XML document, writing fonts, images, metafiles and styles once
 * in shared sections and referring to them by generated ids wherever they are used. Write makes
 * two visitor passes over the report. First a private Collector gathers every font, image,
 * metafile and style the report reaches and gives each an id. Then the Writer walks the sections
 * itself, opening an element in each Process override and closing it in the matching Exit. Ids
 * come from the collector's dictionaries, so that pass must finish before any resource, style or
 * section output. Values equal to their defaults are left out, and compound values go into one
 * compact attribute when possible, or a child element otherwise.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Graphics.Fonts;
using static Obmevel.Graphics.Path;
using Obmevel.Report.Bookmarks;
using Obmevel.Report.Data;
using Obmevel.Report.Flow;
using Obmevel.Report.Grid;
using Obmevel.Report.List;
using Obmevel.Report.Preferences.PDF;
using Obmevel.Report.Preferences.XPS;
using Obmevel.Report.Repeater;
using Obmevel.Report.Section;
using Obmevel.Report.Shapes;
using Obmevel.Report.Slot;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Blocks;
using Obmevel.Report.Tree;
using Obmevel.Utils;
using Obmevel.Utils.Deflater;
using Footer = Obmevel.Report.Section.Footer;
using Header = Obmevel.Report.Section.Header;
using ItemTemplate = Obmevel.Report.List.ItemTemplate;
using Permissions = Obmevel.Report.Preferences.PDF.Permissions;
using Rectangle = Obmevel.Report.Shapes.Rectangle;
using RowTemplate = Obmevel.Report.Grid.RowTemplate;
using Style = Obmevel.Report.Text.Style;

namespace Obmevel.Report.IO
{
	/// <summary>
	/// Visitor whose Process overrides each open one element and whose matching Exit overrides
	/// close it, so every node visited between the two calls ends up nested inside.
	/// </summary>
	internal class Writer : Visitor
	{
		/// <summary>
		/// Report being serialized; fixed at construction and read by every Save step.
		/// </summary>
		private Report       _report;
		/// <summary>
		/// Set to the section currently being written each time a Section element is opened.
		/// </summary>
		private Section.Section     _section;
		/// <summary>
		/// Output target supplied to Write; every Save and Process member writes through it, so
		/// they only produce output during a Write call.
		/// </summary>
		private XmlTextWriter _writer;
		/// <summary>
		/// Deflate engine for font, metafile and extension data; image bytes are written without
		/// it.
		/// </summary>
		private Engine _compressor;
		/// <summary>
		/// Resource and style registry rebuilt at the start of each Write. GetId returns null for
		/// anything it did not register, and the string SetAttribute then drops the attribute.
		/// </summary>
		private Collector _collector;

		/// <summary>
		/// Only stores the report and creates the compressor; nothing is written until Write.
		/// </summary>
		public Writer(Report report)
			{
			_report     = report;
			_compressor = new Engine();
			}

		/// <summary>
		/// Sets up tab-indented output with double quotes, wraps everything in a root Report
		/// element, runs the collector pass and then SaveReport. The writer is flushed but not
		/// closed, so the caller still owns it.
		/// </summary>
		public void Write(XmlTextWriter writer)
			{
			_writer = writer;

			_writer.Formatting         = Formatting.Indented;
			_writer.IndentChar         = '\t';
			_writer.Indentation        = 1;
			_writer.QuoteChar          = '"';

			_writer.WriteStartDocument();

			_writer.WriteStartElement("Report");

			// A fresh collector per call restarts the id counters, so the first distinct embedded
			// font of every run is "Font1".
			_collector = new Collector();
			// Must run before SaveReport, because the resource lists and every GetId result used
			// later come from this pass.
			_report.Process(_collector);

			SaveReport();

			_writer.WriteEndElement();

			_writer.WriteEndDocument();
			_writer.Flush();
			}

		/// <summary>
		/// Fixes the order of children under Report: the data context attribute, then Info,
		/// Preferences, Resources, Styles, Bookmarks and Sections. The data context is an
		/// attribute, so it has to come before the first child element; XmlWriter cannot add
		/// attributes to an element once child content exists.
		/// </summary>
		private void SaveReport()
			{
			SaveDataContext(_report.DataContext);
			SaveInfo();
			SavePreferences();
			SaveResources();
			SaveStyles();
			SaveBookmarks();
			SaveSections();
			}

		/// <summary>
		/// Writes document metadata as attributes of an Info element, then one Property child per
		/// custom entry. The string overload skips null or empty values, so unset fields leave no
		/// attribute.
		/// </summary>
		private void SaveInfo()
			{
			IInfo info = _report.Info;

			_writer.WriteStartElement("Info");

			SetAttribute("Title"   , info.Title);
			SetAttribute("Subject" , info.Subject);
			SetAttribute("Author"  , info.Author);
			SetAttribute("Manager" , info.Manager);
			SetAttribute("Company" , info.Company);
			SetAttribute("Creator" , info.Creator);
			SetAttribute("Copyright", info.Copyright);
			SetAttribute("Category", info.Category);
			SetAttribute("Keywords", info.Keywords);
			SetAttribute("Comments", info.Comments);
			// Created always appears, because the DateTime overload does no skipping.
			SetAttribute("Created" , info.Created);

			// Modified is written only when it differs from Created, so an untouched document
			// carries just the creation time.
			if(!info.Modified.Equals(info.Created))
				{ SetAttribute("Modified", info.Modified); }

			// Custom properties are read through the concrete Info class, so report.Info must be
			// of that type for the cast to succeed.
			foreach(var pair in ((Info)info).Properties)
				{ SaveInfoProperty(pair); }

			_writer.WriteEndElement();
			}

		private void SaveInfoProperty(KeyValuePair<string, string> property)
			{
			_writer.WriteStartElement("Property");

			SetAttribute("Name" , property.Key);
			SetAttribute("Value", property.Value);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Groups PDF and XPS settings. The overload used for each is chosen by the static
		/// interface type of its property.
		/// </summary>
		private void SavePreferences()
			{
			_writer.WriteStartElement("Preferences");

			SavePreferences(_report.Preferences.PDF);
			SavePreferences(_report.Preferences.XPS);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// ColorSpace is written by its enum name. The nested Info, Viewer and Encryptor parts
		/// follow as child elements, after the only attribute.
		/// </summary>
		private void SavePreferences(Preferences.PDF.IPreferences preferences)
			{
			_writer.WriteStartElement("PDF");

			SetAttribute("ColorSpace", preferences.ColorSpace.ToString());

			SaveInfo(preferences.Info);
			SaveViewer(preferences.Viewer);
			SaveEncryptor(preferences.Encryptor);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Overload for PDF info settings. It is separate from the document Info writer even though
		/// both use the element name "Info".
		/// </summary>
		private void SaveInfo(Preferences.PDF.IInfo info)
			{
			_writer.WriteStartElement("Info");

			SetAttribute("AuthorType" , info.AuthorType.ToString());
			SetAttribute("ShowCreator", info.ShowCreator);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Each viewer flag is written as "True" or "False" whatever its value, because the bool
		/// overload of SetAttribute never skips.
		/// </summary>
		private void SaveViewer(IViewer viewer)
			{
			_writer.WriteStartElement("Viewer");

			SetAttribute("HideToolbar"    , viewer.HideToolbar);
			SetAttribute("HideMenubar"    , viewer.HideMenubar);
			SetAttribute("HideWindowUI"   , viewer.HideWindowUI);
			SetAttribute("FitWindow"      , viewer.FitWindow);
			SetAttribute("CenterWindow"   , viewer.CenterWindow);
			SetAttribute("DisplayDocTitle", viewer.DisplayDocTitle);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes an Encryptor element only when there is something to record: an owner or user
		/// password, or permissions that report themselves restricted. In every other case the
		/// element is left out.
		/// </summary>
		private void SaveEncryptor(IEncryptor encryptor)
			{
			// Restricted is called through the concrete Permissions class, so the permissions
			// object must be of that type.
			if(encryptor.Password.Owner != null ||
			   encryptor.Password.User  != null ||
			   ((Permissions)encryptor.Permissions).Restricted())
				{
				_writer.WriteStartElement("Encryptor");

				SavePassword(encryptor.Password);
				SavePermissions(encryptor.Permissions);

				_writer.WriteEndElement();
				}
			}

		/// <summary>
		/// The string overload skips null passwords, so an encryptor with only a user password
		/// writes only User.
		/// </summary>
		private void SavePassword(IPassword password)
			{
			_writer.WriteStartElement("Password");

			SetAttribute("Owner", password.Owner);
			SetAttribute("User" , password.User);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// All four permission flags are always written as True or False.
		/// </summary>
		private void SavePermissions(IPermissions permissions)
			{
			_writer.WriteStartElement("Permissions");

			SetAttribute("Add"    , permissions.Add);
			SetAttribute("Copy"   , permissions.Copy);
			SetAttribute("Modify" , permissions.Modify);
			SetAttribute("Print"  , permissions.Print);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// XPS preferences carry only the creator type, inside a nested Info child.
		/// </summary>
		private void SavePreferences(Preferences.XPS.IPreferences preferences)
			{
			_writer.WriteStartElement("XPS");

			SaveInfo(preferences.Info);

			_writer.WriteEndElement();
			}

		private void SaveInfo(Preferences.XPS.IInfo info)
			{
			_writer.WriteStartElement("Info");

			SetAttribute("CreatorType", info.CreatorType.ToString());

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Leaves out the Resources element when the collector found no fonts, images or metafiles,
		/// so a report without embedded data has no empty element.
		/// </summary>
		private void SaveResources()
			{
			if(_collector.Fonts.Count   == 0 && 
				_collector.Images.Count  == 0 && 
				_collector.Metafiles.Count == 0) { return; }

			_writer.WriteStartElement("Resources");

			SaveFonts();
			SaveImages();
			SaveMetafiles();

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes each collected font as Base64 text of its deflated stream, tagged with its
		/// collector id. Named fonts never reach this loop, because the collector gives them ids
		/// without adding them to the font list.
		/// </summary>
		private void SaveFonts()
			{
			foreach(Font font in _collector.Fonts)
				{
				_writer.WriteStartElement("Font");

				SetAttribute("Id", _collector.GetId(font));

				byte[] buffer;
				Stream stream = font.Stream;

				// Resetting Position and deflating happen under a lock on the stream, so other
				// code that locks the same stream cannot move it between the two steps. Without
				// the reset, reading would start wherever the last reader left the stream.
				lock(stream)
					{
					stream.Position = 0;
					buffer = _compressor.Deflate(stream).ToArray();
					}

				_writer.WriteBase64(buffer, 0, buffer.Length);

				_writer.WriteEndElement();
				}
			}

		/// <summary>
		/// Image bytes are written raw, without compression, unlike fonts and metafiles.
		/// </summary>
		private void SaveImages()
			{
			foreach(Graphics.Image image in _collector.Images)
				{
				_writer.WriteStartElement("Image");

				SetAttribute("Id", _collector.GetId(image));

				byte[] buffer;
				Stream stream = image.Stream;

				lock(stream)
					{
					stream.Position = 0;
					// The buffer is sized from the full stream length and filled starting at
					// position 0.
					buffer = new byte[stream.Length];
					stream.Read(buffer, 0, buffer.Length);
					}

				_writer.WriteBase64(buffer, 0, buffer.Length);

				_writer.WriteEndElement();
				}
			}

		/// <summary>
		/// Same pattern as fonts: rewind under a lock, deflate, then Base64 encode, with the
		/// collector id as the Id attribute.
		/// </summary>
		private void SaveMetafiles()
			{
			foreach(Graphics.Metafile metafile in _collector.Metafiles)
				{
				_writer.WriteStartElement("Metafile");

				SetAttribute("Id", _collector.GetId(metafile));

				byte[] buffer;
				Stream stream = metafile.Stream;

				lock(stream)
					{
					stream.Position = 0;
					buffer = _compressor.Deflate(stream).ToArray();
					}

				_writer.WriteBase64(buffer, 0, buffer.Length);

				_writer.WriteEndElement();
				}
			}

		/// <summary>
		/// Writes collected styles in registration order. The element is skipped when no style was
		/// registered.
		/// </summary>
		private void SaveStyles()
			{
			if(_collector.Styles.Count == 0) { return; }

			_writer.WriteStartElement("Styles");

			foreach(Style style in _collector.Styles)
				{ SaveStyle(style, _collector.GetId(style)); }

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes one Style element. Simple values and compact forms go first as attributes.
		/// Brushes that cannot be written compactly become child elements only after all
		/// attributes, because attributes cannot follow child content.
		/// </summary>
		private void SaveStyle(Style style, string id)
			{
			_writer.WriteStartElement("Style");

			SetAttribute("Id"        , id);
			// Zero spacing is the default and is left out.
			if(style.CharSpacing != 0) { SetAttribute("CharSpacing" , style.CharSpacing); }
			if(style.WordSpacing != 0) { SetAttribute("WordSpacing", style.WordSpacing); }

			SaveFontAsAttribute("Font", style.Font, style.FontVariant);

			// b and h record whether each brush was fully handled as an attribute, or was null. A
			// false value means a child element is still owed at the end.
			bool b = SaveBrushAsAttribute("Brush"    , style.Brush);
			bool h = SaveBrushAsAttribute("Highlight", style.Highlight);

			SavePenAsAttribute("Strikeout", style.Strikeout);
			SavePenAsAttribute("Underline", style.Underline);

			if(!b) { SaveBrush("Brush"    , style.Brush); }
			if(!h) { SaveBrush("Highlight", style.Highlight); }

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Encodes a font reference as "id, size" with an optional variant suffix. A font
		/// registered as "Font2" in Superscript yields "Font2, " followed by the size text and ",
		/// Superscript". Normal and other variants add nothing.
		/// </summary>
		private void SaveFontAsAttribute(string name, Font font, FontVariant fontVariant)
			{
			if(font == null) { return; }

			string value  = _collector.GetId(font) + ", ";
			value         += Converter.ToString(font.Size, 3);

			if(fontVariant == FontVariant.Subscript)   { value += ", Subscript"; }
			if(fontVariant == FontVariant.Superscript) { value += ", Superscript"; }

			SetAttribute(name, value);
			}

		/// <summary>
		/// Element form of a font reference, used by the canvas replay, where a font change is its
		/// own element.
		/// </summary>
		private void SaveFont(string tag, Font font, FontVariant fontVariant)
			{
			if(font == null) { return; }

			_writer.WriteStartElement(tag);

			SaveFont(font, fontVariant);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes the font id and size as attributes on the current element. Only Subscript and
		/// Superscript add a flag.
		/// </summary>
		private void SaveFont(Font font, FontVariant fontVariant)
			{
			if(font		 == null) { return; }

			SetAttribute("Source", _collector.GetId(font));
			SetAttribute("Size"	,  font.Size);
			if(fontVariant == FontVariant.Subscript)   { SetAttribute("Subscript", true); }
			if(fontVariant == FontVariant.Superscript) { SetAttribute("Superscript", true); }
			}

		/// <summary>
		/// Brush-only form, with no drawing id.
		/// </summary>
		private bool SaveBrushAsAttribute(string name, Brush brush)
			{
			return SaveBrushAsAttribute(name, brush, null);
			}

		/// <summary>
		/// Tries to express a brush, optionally with a drawing id, as one attribute, and returns
		/// whether the caller is done. True means nothing needed writing because both were null, or
		/// that the attribute was written; false means the caller must write the full element. A
		/// solid brush gives its color text. A two-stop linear gradient gives "start, end", plus ",
		/// angle" when the angle is not 0. A drawing id is appended after "; ", and with no brush
		/// text the value is "; id".
		/// </summary>
		private bool SaveBrushAsAttribute(string name, Brush brush, IDrawing drawing)
			{
			if(brush == null && drawing == null) { return true; }

			string value = null;

			if(brush != null)
				{
				switch(brush.Type)
					{
					case BrushType.SolidColor:
						value = ((SolidColorBrush)brush).Color.ToString();
						break;

					case BrushType.LinearGradient:
						LinearGradientBrush grad = (LinearGradientBrush)brush;

						// A gradient with any other number of stops has no compact text and leaves
						// value null.
						if(grad.Blend.Count == 2)
							{
							value = grad.Blend[0].Color.ToString()+", ";
							value += grad.Blend[1].Color.ToString();

							if(grad.Angle != 0)
								{ value += ", "+Converter.ToString(grad.Angle, 3); }
							}

						break;
					}
				}

			if(drawing != null && 
			   !string.IsNullOrEmpty(drawing.Id))
				{
				if(value != null) { value += "; "+drawing.Id; }
				else              { value  = "; "+drawing.Id; }
				}

			// Null here means the brush has no compact form, so the caller falls back to the
			// element form.
			if(value == null) { return false; }

			SetAttribute(name, value);

			return true;
			}

		private void SaveBrush(string tag, Brush brush)
			{
			SaveBrush(tag, brush, null);
			}

		/// <summary>
		/// Element wrapper around the attribute writer. Nothing is written when both brush and
		/// drawing are null, so no empty element appears.
		/// </summary>
		private void SaveBrush(string tag, Brush brush, IDrawing drawing)
			{
			if(brush == null && drawing == null) { return; }

			_writer.WriteStartElement(tag);

			SaveBrush(brush, drawing);

			_writer.WriteEndElement();
			}

		private void SaveBrush(Brush brush)
			{
			SaveBrush(brush, null);
			}

		/// <summary>
		/// Full attribute form of a brush on the current element: the drawing id first, then the
		/// brush type name and the fields that type needs. Defaults are left out: angle 0, scale 1,
		/// zero offset, and centre, radius and focus of (0.5, 0.5). Two-stop blends become
		/// StartColor and EndColor; other stop counts become a nested Blend element, which must
		/// come after all attribute writes.
		/// </summary>
		private void SaveBrush(Brush brush, IDrawing drawing)
			{
			if(brush == null && drawing == null) { return; }

			if(drawing != null && 
			   !string.IsNullOrEmpty(drawing.Id)) 
				{ SetAttribute("Drawing", drawing.Id); }

			// A drawing with no brush still gets its Drawing attribute, then stops.
			if(brush == null) { return; }

			SetAttribute("Type", brush.Type.ToString());

			switch(brush.Type)
				{
				case BrushType.SolidColor:
					SetAttribute("Color", ((SolidColorBrush)brush).Color.ToString());
					break;

				case BrushType.LinearGradient:
					LinearGradientBrush lGB = (LinearGradientBrush)brush;

					// The angle is written before the blend, because a Blend child would make any
					// later attribute impossible.
					if(lGB.Angle != 0) { SetAttribute("Angle", Converter.ToString(lGB.Angle, 3)); }

					if(lGB.Blend.Count == 2)
						{
						SetAttribute("StartColor", lGB.Blend[0].Color.ToString());
						SetAttribute("EndColor"  , lGB.Blend[1].Color.ToString());
						}
					else
						{ SaveBlend(lGB.Blend); }

					break;

				// Direct gradients always write the rectangle, the transform and the full blend,
				// with no two-stop shortcut.
				case BrushType.LinearGradientDirect:
					LinearGradientDirectBrush lGDB = (LinearGradientDirectBrush)brush;

					SetAttribute("Rectangle", lGDB.Rectangle.ToString());
					SetAttribute("Transform", lGDB.Transform.ToString());

					SaveBlend(lGDB.Blend);

					break;

				case BrushType.RadialGradient:
					RadialGradientBrush rGB = (RadialGradientBrush)brush;

					if(rGB.Angle  != 0)                      { SetAttribute("Angle", Converter.ToString(rGB.Angle, 3)); }
					// A centre is left out only when both coordinates are 0.5; a centre of (0.5,
					// 0.3) is written.
					if(rGB.Center.X != 0.5f || rGB.Center.Y != 0.5f) { SetAttribute("Center", rGB.Center.ToString()); }
					if(rGB.Radius.X != 0.5f || rGB.Radius.Y != 0.5f) { SetAttribute("Radius", rGB.Radius.ToString()); }
					if(rGB.Focus.X  != 0.5f || rGB.Focus.Y  != 0.5f) { SetAttribute("Focus", rGB.Focus.ToString()); }

					if(rGB.Blend.Count == 2)
						{
						SetAttribute("StartColor", rGB.Blend[0].Color.ToString());
						SetAttribute("EndColor"  , rGB.Blend[1].Color.ToString());
						}
					else
						{ SaveBlend(rGB.Blend); }

					break;

				case BrushType.RadialGradientDirect:
					RadialGradientDirectBrush rGDB = (RadialGradientDirectBrush)brush;

					if(rGDB.Center.X != 0.5f || rGDB.Center.Y != 0.5f) { SetAttribute("Center", rGDB.Center.ToString()); }
					if(rGDB.Radius.X != 0.5f || rGDB.Radius.Y != 0.5f) { SetAttribute("Radius", rGDB.Radius.ToString()); }
					if(rGDB.Focus.X  != 0.5f || rGDB.Focus.Y  != 0.5f) { SetAttribute("Focus", rGDB.Focus.ToString()); }

					SetAttribute("Transform", rGDB.Transform.ToString());

					SaveBlend(rGDB.Blend);

					break;

				// Texture brushes refer to their image by the id the collector assigned when it
				// processed this brush.
				case BrushType.Texture:
					TextureBrush tB = (TextureBrush)brush;

					SetAttribute("Source", _collector.GetId(tB.Image));

					if(tB.Angle  != 0)   { SetAttribute("Angle", Converter.ToString(tB.Angle, 3)); }
					// A scale of 1 is the default and is left out.
					if(tB.Scale  != 1)   { SetAttribute("Scale", Converter.ToString(tB.Scale, 3)); }
					if(tB.Offset.X != 0 || tB.Offset.Y != 0) { SetAttribute("Offset", tB.Offset.ToString()); }

					break;

				case BrushType.TextureDirect:
					TextureDirectBrush tDB = (TextureDirectBrush)brush;

					SetAttribute("Source"   , _collector.GetId(tDB.Image));
					SetAttribute("Transform", tDB.Transform.ToString());

					break;
				}
			}

		/// <summary>
		/// Compact pen form using the pen's own string text; a null pen writes nothing.
		/// </summary>
		private void SavePenAsAttribute(string name, Pen pen)
			{
			if(pen == null) { return; }

			SetAttribute(name, pen.ToString());
			}

		/// <summary>
		/// Element form of a pen, for places where the pen cannot be an attribute, such as canvas
		/// replay and path outlines.
		/// </summary>
		private void SavePen(string tag, Pen pen)
			{
			if(pen == null) { return; }

			_writer.WriteStartElement(tag);

			SavePen(pen);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes pen fields on the current element. Color always appears. Width 1, solid dash,
		/// flat cap, miter join and miter limit 10 count as defaults and are left out. A dash
		/// pattern is written only for the Custom style with a non-empty pattern.
		/// </summary>
		private void SavePen(Pen pen)
			{
			if(pen == null) { return; }

			SetAttribute("Color", pen.Color.ToString());
			if(pen.Width != 1)          { SetAttribute("Width", Converter.ToString(pen.Width, 3)); }
			if(pen.Style != DashStyle.Solid) 
				{
				SetAttribute("Style", pen.Style.ToString());

				if(pen.Style == DashStyle.Custom && !pen.Pattern.IsNullOrEmpty())
					{ SetAttribute("Pattern", Converter.Join(pen.Pattern)); }
				}
			if(pen.Cap != LineCap.Flat)       { SetAttribute("Cap", pen.Cap.ToString()); }
			if(pen.Join != LineJoin.Miter)    { SetAttribute("Join", pen.Join.ToString()); }
			if(pen.MiterLimit != 10)    { SetAttribute("MiterLimit", Converter.ToString(pen.MiterLimit, 3)); }
			}

		/// <summary>
		/// Writes each blend stop, in the blend's own iteration order, as an Entry with its color
		/// and offset.
		/// </summary>
		private void SaveBlend(ColorBlend blend)
			{
			_writer.WriteStartElement("Blend");

			foreach(ColorBlend.Entry entry in blend)
				{ SaveBlendEntry(entry); }

			_writer.WriteEndElement();
			}

		private void SaveBlendEntry(ColorBlend.Entry entry)
			{
			_writer.WriteStartElement("Entry");

			SetAttribute("Color" , entry.Color.ToString());
			SetAttribute("Offset", entry.Offset);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// The Bookmarks element is always written, even when the report has no bookmarks.
		/// </summary>
		private void SaveBookmarks()
			{
			_writer.WriteStartElement("Bookmarks");

			foreach(Bookmark bookmark in _report.Bookmarks)
				{ SaveBookmark(bookmark); }

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes bookmarks recursively, each child inside its parent's element. Opened defaults to
		/// true, so it is written only when false, and before the children, as required.
		/// </summary>
		private void SaveBookmark(Bookmark bookmark)
			{
			_writer.WriteStartElement("Bookmark");

			SetAttribute("Reference", bookmark.Reference);
			SetAttribute("Caption"  , bookmark.Caption);

			if(!bookmark.Opened) { SetAttribute("Opened", bookmark.Opened); }

			foreach(Bookmark btemp in bookmark.Content)
				{ SaveBookmark(btemp); }
			
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Section output comes from a second visitor pass with this writer as the visitor. With no
		/// sections, the Sections element is skipped.
		/// </summary>
		private void SaveSections()
			{
			if(_report.Sections.Count == 0) { return; }

			_writer.WriteStartElement("Sections");
			
			_report.Process(this);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Opens a Section element that stays open until Exit(Section), so headers, footers and
		/// content visited in between nest inside. Compact borders, background and foreground are
		/// tried first as attributes. Only the ones that failed are written as child elements at
		/// the end.
		/// </summary>
		public override void Process(Section.Section section)
			{
			_writer.WriteStartElement("Section");

			_section = section;
			
			SetAttribute("Id", section.Id);
			SaveDataContext(section.GetDataContext());
			
			if(section.Flip) { SetAttribute("Flip", true); }
			// Named page sizes are written by name; custom sizes use the size's own string form.
			if(section.Size.Name != null) { SetAttribute("Size", section.Size.Name); }
			else                          { SetAttribute("Size", section.Size.ToString()); }
			// Portrait is the default orientation and is left out.
			if(section.Orientation != Orientation.Portrait) { 
				SetAttribute("Orientation", section.Orientation.ToString()); }
			SetAttribute("Alignment", section.GetAlignment().ToString());

			bool b  = SaveBordersAsAttribute("Borders", section.GetBorders());
			SetAttribute("Spacings", section.GetSpacings().ToString());
			SetAttribute("Paddings", section.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", section.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", section.GetForeground());

			if(!b)  { SaveBorders("Borders", section.GetBorders()); }
			if(!bg) { SaveBackground("Background", section.GetBackground()); }
			if(!fg) { SaveForeground("Foreground", section.GetForeground()); }
			}

		public override void Exit(Section.Section section)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Section header. Repeat defaults to true, so it is written only when false. SaveHeight
		/// writes nothing for height types other than Direct and Relative.
		/// </summary>
		public override void Process(Header header)
			{
			_writer.WriteStartElement("Header");

			SetAttribute("Id", header.Id);
			SaveDataContext(header.GetDataContext());
			
			if(!header.Repeat) { SetAttribute("Repeat", false); }

			SaveHeight(header.GetHeight());
			}

		public override void Exit(Header header)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Section footer, with the same Repeat and height rules as the header.
		/// </summary>
		public override void Process(Footer footer)
			{
			_writer.WriteStartElement("Footer");

			SetAttribute("Id", footer.Id);
			SaveDataContext(footer.GetDataContext());
			
			if(!footer.Repeat) { SetAttribute("Repeat", false); }

			SaveHeight(footer.GetHeight());
			}

		public override void Exit(Footer footer)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Watermark and Decoration follow the header pattern, without a height.
		/// </summary>
		public override void Process(Watermark watermark)
			{
			_writer.WriteStartElement("Watermark");

			SetAttribute("Id", watermark.Id);
			SaveDataContext(watermark.GetDataContext());
			
			if(!watermark.Repeat) { SetAttribute("Repeat", false); }
			}

		public override void Exit(Watermark watermark)
			{
			_writer.WriteEndElement();
			}

		public override void Process(Decoration decoration)
			{
			_writer.WriteStartElement("Decoration");

			SetAttribute("Id", decoration.Id);
			SaveDataContext(decoration.GetDataContext());

			if(!decoration.Repeat) { SetAttribute("Repeat", false); }
			}

		public override void Exit(Decoration decoration)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// A null location writes nothing. Each coordinate and the angle are written only when
		/// non-zero, so an unrotated element at the origin has no position attributes.
		/// </summary>
		private void SaveLocation(Location location)
			{
			if(location == null) { return; }

			if(location.Left  != 0) { SetAttribute("Left" , location.Left); }
			if(location.Top   != 0) { SetAttribute("Top"  , location.Top); }
			if(location.Angle != 0) { SetAttribute("Angle", location.Angle); }
			}

		/// <summary>
		/// Data contexts are referenced by id. The id goes through the string overload, so a null
		/// or empty id writes nothing.
		/// </summary>
		private void SaveDataContext(IDataContext dc)
			{
			if(dc != null) { SetAttribute("DataContext", dc.Id); }
			}

		/// <summary>
		/// Opens a Text element whose runs and blocks are written between here and Exit(Text). The
		/// default alignment depends on direction. Left-to-right text leaves out Left; any other
		/// flow writes Flow and leaves out Right. So right-aligned LTR text writes
		/// Alignment="Right", and right-aligned RTL text writes no Alignment.
		/// </summary>
		public override void Process(Obmevel.Report.Text.Text text)
			{
			_writer.WriteStartElement("Text");

			SaveLocation(text.Location);
			SetAttribute("Id", text.Id);
			SaveDataContext(text.GetDataContext());

			// The style reference is the collector's id for the text's style.
			SetAttribute("Style", _collector.GetId(text.GetStyle()));

			if(text.Hyperlink != null)
				{ SetAttribute("Link", text.Hyperlink.Reference); }

			SaveWidth(text.GetWidth());
			SetAttribute("Spacings", text.GetSpacings().ToString());

			SaveTextDropCapAsAttribute("DropCap", text.DropCap);

			if(text.Flow == TextFlow.LTR)
				{
				if(text.Alignment != TextAlignment.Left) 
					{ SetAttribute("Alignment", text.Alignment.ToString()); }
				}
			else
				{
				SetAttribute("Flow", text.Flow.ToString());
				if(text.Alignment != TextAlignment.Right) 
					{ SetAttribute("Alignment", text.Alignment.ToString()); }
				}
			
			if(text.Indent != 0)
				{ SetAttribute("Indent", text.Indent); }
			if(text.Interval != 0)
				{ SetAttribute("Interval", text.Interval); }

			SaveLeaderAsAttribute("Leader", text.Leader);
			if(text.KeepSolid)
				{ SetAttribute("KeepSolid", true); }
			if(text.KeepWithNext)
				{ SetAttribute("KeepWithNext", true); }

			// With a binding, the text keeps indented formatting. Without one, formatting is
			// switched off, so the runs written as mixed content get no added line breaks or tabs
			// that would become part of the text.
			if(text.Binding != null)
				{
				if(!SaveBindingAsAttribute("Binding", text.Binding))
					{ SaveBinding("Binding", text.Binding); }
				}
			else { _writer.Formatting = Formatting.None; }
			}

		/// <summary>
		/// Must restore Indented after closing, because Process(Text) may have switched it off and
		/// later elements expect indented output.
		/// </summary>
		public override void Exit(Obmevel.Report.Text.Text text)
			{
			_writer.WriteEndElement();
			_writer.Formatting = Formatting.Indented;
			}

		/// <summary>
		/// Writes a drop cap as one compact attribute or as dotted attributes such as
		/// "DropCap.Char". The dotted form is used when the character is ';', which would clash
		/// with the "; " separator, or when there is a hyperlink, which the compact form cannot
		/// carry. The compact form is the character, then "; styleId" if styled, then "; spacings".
		/// Character 'A' with style "Style3" and spacings text S gives "A; Style3; S".
		/// </summary>
		private void SaveTextDropCapAsAttribute(string name, DropCap dropCap)
			{
			if(dropCap == null) { return; }

			if(dropCap.Char == ';' || 
			   dropCap.Hyperlink != null)
				{
				// Turns the name into a prefix, so every dotted attribute starts with "DropCap.".
				name += ".";

				SetAttribute(name+"Char", char.ToString(dropCap.Char));

				if(dropCap.Style != null)
					{ SetAttribute(name+"Style", _collector.GetId(dropCap.Style)); }
				if(dropCap.Hyperlink != null)
					{ SetAttribute(name+"Link", dropCap.Hyperlink.Reference); }

				SetAttribute(name+"Spacings", dropCap.GetSpacings().ToString());
				}
			else
				{
				string value = "";

				string temp = dropCap.GetSpacings().ToString();
				// Spacings go last. The style id is put in front of them next, and the character
				// in front of both.
				if(temp != null) { value = "; "+temp; }

				if(dropCap.Style  != null) { value = "; "+_collector.GetId(dropCap.Style) + value; }

				value = dropCap.Char+value;

				SetAttribute(name, value);
				}
			}

		/// <summary>
		/// Writes a leader the same way. It uses dotted attributes ("Leader.Format" and so on) when
		/// the format contains a comma, which would clash with the ", " separator, or when there is
		/// a hyperlink. Otherwise it writes "format, styleId", or just the format.
		/// </summary>
		private void SaveLeaderAsAttribute(string name, Leader leader)
			{
			if(leader == null) { return; }

			if(leader.Format.Contains(",") || 
			   leader.Hyperlink != null)
				{
				name += ".";

				SetAttribute(name+"Format", leader.Format);
				
				if(leader.Style    != null)
					{ SetAttribute(name+"Style", _collector.GetId(leader.Style)); }
				if(leader.Hyperlink != null)
					{ 
					SetAttribute(name+"Link", leader.Hyperlink.Reference);
					return;
					}
				}
			else
				{
				string value = leader.Format;
				if(leader.Style    != null) { value = value + ", " + _collector.GetId(leader.Style); }

				SetAttribute(name, value);
				}
			}

		/// <summary>
		/// Attributes shared by every inline block: id, style reference and link target, each
		/// skipped when absent.
		/// </summary>
		private void SaveBlockAttributes(Block block)
			{
			SetAttribute("Id", block.Id);
			if(block.Style    != null) { SetAttribute("Style", _collector.GetId(block.Style)); }
			if(block.Hyperlink != null) { SetAttribute("Link", block.Hyperlink.Reference); }
			}

		/// <summary>
		/// A run with no style, link or id is written as bare text in the enclosing element.
		/// Otherwise it is wrapped in a Block element that carries those attributes.
		/// </summary>
		public override void Process(Run run)
			{
			if(run.Style != null || run.Hyperlink != null || run.Id != null)
				{ 
				_writer.WriteStartElement("Block");

				SaveBlockAttributes(run);
				}

			_writer.WriteString(run.Text.ToString());
			}

		public override void Exit(Run run)
			{ 
			// Uses the same three-part test as Process(Run), which keeps start and end elements
			// paired. Changing one test without the other would close the wrong element.
			if(run.Style != null || run.Hyperlink != null || run.Id != null)
				{ _writer.WriteEndElement(); }
			}

		/// <summary>
		/// A binder always gets its own element. Its binding is tried as an attribute and falls
		/// back to a Binding child.
		/// </summary>
		public override void Process(Binder binder)
			{
			_writer.WriteStartElement("Binder");

			SaveBlockAttributes(binder);

			if(!SaveBindingAsAttribute("Binding", binder.Binding))
				{ SaveBinding("Binding", binder.Binding); }
			}

		public override void Exit(Binder binder)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Zero width or height is the default and is left out.
		/// </summary>
		public override void Process(Spacer spacer)
			{
			_writer.WriteStartElement("Spacer");

			SaveBlockAttributes(spacer);

			if(spacer.Width != 0) SetAttribute("Width", spacer.Width);
			if(spacer.Height != 0) SetAttribute("Height", spacer.Height);
			}

		public override void Exit(Spacer spacer)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Inline image. Width and Height are nullable and written only when set; baseline
		/// alignment is the default.
		/// </summary>
		public override void Process(Obmevel.Report.Text.Blocks.Image image)
			{
			_writer.WriteStartElement("Image");

			SaveBlockAttributes(image);

			SetAttribute("Source", _collector.GetId(image.Value));

			if(image.Width != null) 
				{ SetAttribute("Width", image.Width.Value); }

			if(image.Height != null) 
				{ SetAttribute("Height", image.Height.Value); }

			if(image.Alignment != BaselineAlignment.Baseline)
				{ SetAttribute("Alignment", image.Alignment.ToString()); }

			SetAttribute("Spacings", image.GetSpacings().ToString());
	
			// A null binding is skipped here, so only a binding whose string form is null gets a
			// Binding element.
			if(image.Binding != null &&
				!SaveBindingAsAttribute("Binding", image.Binding))
				{ SaveBinding("Binding", image.Binding); }
			}

		public override void Exit(Obmevel.Report.Text.Blocks.Image image)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Inline metafile. It mirrors the inline image but has no height attribute.
		/// </summary>
		public override void Process(Obmevel.Report.Text.Blocks.Metafile metafile)
			{
			_writer.WriteStartElement("Metafile");

			SaveBlockAttributes(metafile);

			SetAttribute("Source", _collector.GetId(metafile.Value));

			if(metafile.Width != null) 
				{ SetAttribute("Width", metafile.Width.Value); }

			if(metafile.Alignment != BaselineAlignment.Baseline)
				{ SetAttribute("Alignment", metafile.Alignment.ToString()); }

			SetAttribute("Spacings", metafile.GetSpacings().ToString());

			if(metafile.Binding != null &&
				!SaveBindingAsAttribute("Binding", metafile.Binding))
				{ SaveBinding("Binding", metafile.Binding); }
			}

		public override void Exit(Obmevel.Report.Text.Blocks.Metafile metafile)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// A plot refers to its drawing by id. Zero width and height count as unset.
		/// </summary>
		public override void Process(Plot plot)
			{
			_writer.WriteStartElement("Plot");

			SaveBlockAttributes(plot);

			if(plot.Drawing != null)
				{ SetAttribute("Drawing", plot.Drawing.Id); }
			if(plot.Width != 0)
				{ SetAttribute("Width", plot.Width); }
			if(plot.Height != 0)
				{ SetAttribute("Height", plot.Height); }

			if(plot.Alignment != BaselineAlignment.Baseline)
				{ SetAttribute("Alignment", plot.Alignment.ToString()); }

			SetAttribute("Spacings", plot.GetSpacings().ToString());
			}

		public override void Exit(Plot plot)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// The element name is the control kind's enum name, so each kind of flow control gets its
		/// own tag.
		/// </summary>
		public override void Process(FlowControl control)
			{
			_writer.WriteStartElement(control.Control.ToString());

			SaveBlockAttributes(control);
			}

		public override void Exit(FlowControl control)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Positioned image element, as opposed to the inline block, referring to its source by the
		/// collector's image id.
		/// </summary>
		public override void Process(Image image)
			{
			_writer.WriteStartElement("Image");

			SaveLocation(image.Location);
			SetAttribute("Id", image.Id);
			SaveDataContext(image.GetDataContext());

			SetAttribute("Source", _collector.GetId(image.Value));

			SaveWidth(image.GetWidth());
			SaveHeight(image.GetHeight());

			SetAttribute("Spacings", image.GetSpacings().ToString());

			// The binding goes last, because its fallback is a child element.
			if(image.Binding != null &&
				!SaveBindingAsAttribute("Binding", image.Binding))
				{ SaveBinding("Binding", image.Binding); }
			}

		public override void Exit(Image image)
			{
			_writer.WriteEndElement();
			}

		public override void Process(Metafile metafile)
			{
			_writer.WriteStartElement("Metafile");

			SaveLocation(metafile.Location);
			SetAttribute("Id", metafile.Id);
			SaveDataContext(metafile.GetDataContext());

			SetAttribute("Source", _collector.GetId(metafile.Value));

			SaveWidth(metafile.GetWidth());

			SetAttribute("Spacings", metafile.GetSpacings().ToString());

			if(metafile.Binding != null &&
				!SaveBindingAsAttribute("Binding", metafile.Binding))
				{ SaveBinding("Binding", metafile.Binding); }
			}

		public override void Exit(Metafile metafile)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// A frame records its extension's factory id and extension id, then the extension's own
		/// saved data as a Data child.
		/// </summary>
		public override void Process(Frame frame)
			{
			_writer.WriteStartElement("Frame");

			SaveLocation(frame.Location);
			SetAttribute("Id", frame.Id);
			SaveDataContext(frame.GetDataContext());

			SaveWidth(frame.GetWidth());
			SaveHeight(frame.GetHeight());

			SetAttribute("FactoryId"  , frame.Extension.FactoryId);
			SetAttribute("ExtensionId", frame.Extension.Id);

			SetAttribute("Spacings", frame.GetSpacings().ToString());

			SaveExtensionData(frame.Extension);
			}

		public override void Exit(Frame frame)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Lets the extension serialize itself into a memory stream, then deflates and Base64
		/// encodes the result into a Data element. An extension that writes nothing produces no
		/// Data element.
		/// </summary>
		private void SaveExtensionData(IExtension extension)
			{ 
			MemoryStream ms = new MemoryStream();
			extension.Save(ms);

			if(ms.Length > 0)
				{
				_writer.WriteStartElement("Data");

				// Saving leaves the stream at its end, so it is rewound before compression reads
				// it.
				ms.Position = 0;
				byte[] buffer = _compressor.Deflate(ms).ToArray();
				_writer.WriteBase64(buffer, 0, buffer.Length);

				_writer.WriteEndElement();
				}
			}

		/// <summary>
		/// Group uses the section layout pattern plus keep and break options. Borders, background
		/// and foreground fall back to children only after every attribute.
		/// </summary>
		public override void Process(Group group)
			{
			_writer.WriteStartElement("Group");

			SaveLocation(group.Location);
			SetAttribute("Id", group.Id);
			SaveDataContext(group.GetDataContext());

			SaveWidth(group.GetWidth());
			SaveHeight(group.GetHeight());

			bool b  = SaveBordersAsAttribute("Borders", group.GetBorders());
			SetAttribute("Spacings", group.GetSpacings().ToString());
			SetAttribute("Paddings", group.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", group.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", group.GetForeground());

			SetAttribute("Alignment", group.GetAlignment().ToString());

			if(group.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(group.KeepWithNext)   { SetAttribute("KeepWithNext", true); }
			if(group.StretchOnBreak) { SetAttribute("StretchOnBreak", true); }
			// MinHeightOnBreak is written only when positive; zero or negative values are left
			// out.
			if(group.MinHeightOnBreak > 0) { SetAttribute("MinHeightOnBreak", group.MinHeightOnBreak); }

			if(!b)  { SaveBorders("Borders"         , group.GetBorders()); }
			if(!bg) { SaveBackground("Background"   , group.GetBackground()); }
			if(!fg) { SaveForeground("Foreground"   , group.GetForeground()); }
			}

		public override void Exit(Group group)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Grid. The binding is tried as an attribute early, but any Binding child waits until all
		/// attributes are done, ahead of the borders, background and foreground children.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Grid grid)
			{
			_writer.WriteStartElement("Grid");

			SaveLocation(grid.Location);
			SetAttribute("Id", grid.Id);
			SaveDataContext(grid.GetDataContext());

			if(grid.TemplateSelector != null)
				{ SetAttribute("TemplateSelector", grid.TemplateSelector.Id); }

			// A null binding counts as handled, so no Binding element follows.
			bool b  = SaveBindingAsAttribute("Binding", grid.Binding);

			SaveWidth(grid.GetWidth());
			SaveHeight(grid.GetHeight());

			bool bo = SaveBordersAsAttribute("Borders", grid.GetBorders());
			SetAttribute("Spacings", grid.GetSpacings().ToString());
			SetAttribute("Paddings", grid.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", grid.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", grid.GetForeground());

			if(grid.KeepSolid)       { SetAttribute("KeepSolid", true); }
			if(grid.KeepWithNext)    { SetAttribute("KeepWithNext", true); }
			if(grid.StretchOnBreak)  { SetAttribute("StretchOnBreak", true); }
			if(grid.MinHeightOnBreak > 0) { SetAttribute("MinHeightOnBreak", grid.MinHeightOnBreak); }

			if(!b)  { SaveBinding("Binding"         , grid.Binding); }

			if(!bo) { SaveBorders("Borders"         , grid.GetBorders()); }
			if(!bg) { SaveBackground("Background"   , grid.GetBackground()); }
			if(!fg) { SaveForeground("Foreground"   , grid.GetForeground()); }
			}

		public override void Exit(Obmevel.Report.Grid.Grid grid)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Grid column: width and spacings besides id and data context.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Column column)
			{
			_writer.WriteStartElement("Column");

			SetAttribute("Id", column.Id);
			SaveDataContext(column.GetDataContext());

			SaveWidth(column.GetWidth());

			SetAttribute("Spacings", column.GetSpacings().ToString());
			}

		public override void Exit(Obmevel.Report.Grid.Column column)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Grid header. Repeat is written only when false.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Header header)
			{
			_writer.WriteStartElement("Header");

			SetAttribute("Id", header.Id);
			SaveDataContext(header.GetDataContext());

			if(!header.Repeat) { SetAttribute("Repeat", false); }
			}

		public override void Exit(Obmevel.Report.Grid.Header header)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Grid footer, with the same Repeat rule as the header.
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Footer footer)
			{
			_writer.WriteStartElement("Footer");

			SetAttribute("Id", footer.Id);
			SaveDataContext(footer.GetDataContext());

			if(!footer.Repeat) { SetAttribute("Repeat", false); }
			}

		public override void Exit(Obmevel.Report.Grid.Footer footer)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Row templates have no data context attribute, unlike rows.
		/// </summary>
		public override void Process(RowTemplate template)
			{
			_writer.WriteStartElement("RowTemplate");

			SetAttribute("Id", template.Id);

			SaveHeight(template.GetHeight());

			SetAttribute("Spacings", template.GetSpacings().ToString());

			if(template.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(template.KeepWithNext) { SetAttribute("KeepWithNext", true); }
			}

		public override void Exit(RowTemplate template)
			{
			_writer.WriteEndElement();
			}

		public override void Process(Row row)
			{
			_writer.WriteStartElement("Row");

			SetAttribute("Id", row.Id);
			SaveDataContext(row.GetDataContext());

			SaveHeight(row.GetHeight());

			SetAttribute("Spacings", row.GetSpacings().ToString());

			if(row.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(row.KeepWithNext) { SetAttribute("KeepWithNext", true); }
			}

		public override void Exit(Row row)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Grid cell. ColSpan and RowSpan default to 1 and are written otherwise; a cell spanning
		/// two columns writes ColSpan="2".
		/// </summary>
		public override void Process(Obmevel.Report.Grid.Cell cell)
			{
			_writer.WriteStartElement("Cell");

			SetAttribute("Id", cell.Id);
			SaveDataContext(cell.GetDataContext());

			bool b  = SaveBordersAsAttribute("Borders", cell.GetBorders());
			SetAttribute("Paddings", cell.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", cell.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", cell.GetForeground());

			SetAttribute("Alignment", cell.GetAlignment().ToString());

			if(cell.ColSpan != 1)
				{ SetAttribute("ColSpan", cell.ColSpan); }
			if(cell.RowSpan != 1)
				{ SetAttribute("RowSpan", cell.RowSpan); }

			if(!b)  { SaveBorders("Borders", cell.GetBorders()); }
			if(!bg) { SaveBackground("Background", cell.GetBackground()); }
			if(!fg) { SaveForeground("Foreground", cell.GetForeground()); }
			}

		public override void Exit(Obmevel.Report.Grid.Cell cell)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Slot follows the group layout without an alignment attribute.
		/// </summary>
		public override void Process(Obmevel.Report.Slot.Slot slot)
			{
			_writer.WriteStartElement("Slot");

			SaveLocation(slot.Location);
			SetAttribute("Id", slot.Id);
			SaveDataContext(slot.GetDataContext());

			SaveWidth(slot.GetWidth());
			SaveHeight(slot.GetHeight());

			bool b  = SaveBordersAsAttribute("Borders", slot.GetBorders());
			SetAttribute("Spacings", slot.GetSpacings().ToString());
			SetAttribute("Paddings", slot.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", slot.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", slot.GetForeground());

			if(slot.KeepSolid)       { SetAttribute("KeepSolid", true); }
			if(slot.KeepWithNext)    { SetAttribute("KeepWithNext", true); }
			if(slot.StretchOnBreak)  { SetAttribute("StretchOnBreak", true); }
			if(slot.MinHeightOnBreak > 0) { SetAttribute("MinHeightOnBreak", slot.MinHeightOnBreak); }

			if(!b)  { SaveBorders("Borders"         , slot.GetBorders()); }
			if(!bg) { SaveBackground("Background"   , slot.GetBackground()); }
			if(!fg) { SaveForeground("Foreground"   , slot.GetForeground()); }
			}

		public override void Exit(Obmevel.Report.Slot.Slot slot)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Slot cell: box layout with width and alignment.
		/// </summary>
		public override void Process(Obmevel.Report.Slot.Cell cell)
			{
			_writer.WriteStartElement("Cell");

			SetAttribute("Id", cell.Id);
			SaveDataContext(cell.GetDataContext());

			SaveWidth(cell.GetWidth());

			bool b  = SaveBordersAsAttribute("Borders", cell.GetBorders());
			SetAttribute("Spacings", cell.GetSpacings().ToString());
			SetAttribute("Paddings", cell.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", cell.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", cell.GetForeground());

			SetAttribute("Alignment", cell.GetAlignment().ToString());

			if(!b)  { SaveBorders("Borders", cell.GetBorders()); }
			if(!bg) { SaveBackground("Background", cell.GetBackground()); }
			if(!fg) { SaveForeground("Foreground", cell.GetForeground()); }
			}

		public override void Exit(Obmevel.Report.Slot.Cell cell)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// List. Indent 20 and Interval 5 are the defaults left out. A Bullets child is always
		/// written, so any Binding child has to come after it.
		/// </summary>
		public override void Process(Obmevel.Report.List.List list)
			{
			_writer.WriteStartElement("List");

			SaveLocation(list.Location);
			SetAttribute("Id", list.Id);
			SaveDataContext(list.GetDataContext());

			if(list.TemplateSelector != null)
				{ SetAttribute("TemplateSelector", list.TemplateSelector.Id); }

			bool b  = SaveBindingAsAttribute("Binding", list.Binding);

			SaveWidth(list.GetWidth());

			SetAttribute("Spacings", list.GetSpacings().ToString());

			if(list.Indent   != 20) { SetAttribute("Indent", list.Indent); }
			if(list.Interval != 5)  { SetAttribute("Interval", list.Interval); }

			if(list.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(list.KeepWithNext) { SetAttribute("KeepWithNext", true); }

			SaveListBullets(list.GetBullets());

			if(!b)  { SaveBinding("Binding", list.Binding); }
			}

		public override void Exit(Obmevel.Report.List.List list)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes bullet type, template and the style reference that the collector registered while
		/// visiting the list.
		/// </summary>
		private void SaveListBullets(Bullets bullets)
			{
			_writer.WriteStartElement("Bullets");

			SetAttribute("Type"    , bullets.Type.ToString());
			SetAttribute("Template", bullets.Template);
			SetAttribute("Style", _collector.GetId(bullets.GetStyle()));

			_writer.WriteEndElement();
			}

		/// <summary>
		/// List item template: only id and keep flags.
		/// </summary>
		public override void Process(ItemTemplate template)
			{
			_writer.WriteStartElement("ItemTemplate");

			SetAttribute("Id", template.Id);

			if(template.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(template.KeepWithNext) { SetAttribute("KeepWithNext", true); }
			}

		public override void Exit(ItemTemplate template)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// List item: id, data context and keep flags.
		/// </summary>
		public override void Process(Item item)
			{
			_writer.WriteStartElement("Item");

			SetAttribute("Id", item.Id);
			SaveDataContext(item.GetDataContext());

			if(item.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(item.KeepWithNext) { SetAttribute("KeepWithNext", true); }
			}

		public override void Exit(Item item)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Tree. Connecting lines are written as the pen's compact text under "Lines"; a null pen
		/// writes nothing.
		/// </summary>
		public override void Process(Obmevel.Report.Tree.Tree tree)
			{
			_writer.WriteStartElement("Tree");

			SaveLocation(tree.Location);
			SetAttribute("Id", tree.Id);
			SaveDataContext(tree.GetDataContext());

			SaveWidth(tree.GetWidth());

			SetAttribute("Spacings", tree.GetSpacings().ToString());

			if(tree.Indent   != 20) { SetAttribute("Indent", tree.Indent); }
			if(tree.Interval != 5)  { SetAttribute("Interval", tree.Interval); }

			if(tree.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(tree.KeepWithNext) { SetAttribute("KeepWithNext", true); }

			SavePenAsAttribute("Lines", tree.GetLines().Pen);
			}

		public override void Exit(Obmevel.Report.Tree.Tree tree)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// A tree node records only its keep-solid flag besides id and data context.
		/// </summary>
		public override void Process(Node node)
			{
			_writer.WriteStartElement("Node");

			SetAttribute("Id", node.Id);
			SaveDataContext(node.GetDataContext());

			if(node.KeepSolid) { SetAttribute("KeepSolid", true); }
			}

		public override void Exit(Node node)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Flow container: box size, spacings and keep flags.
		/// </summary>
		public override void Process(Obmevel.Report.Flow.Flow flow)
			{
			_writer.WriteStartElement("Flow");

			SaveLocation(flow.Location);
			SetAttribute("Id", flow.Id);
			SaveDataContext(flow.GetDataContext());

			SaveWidth(flow.GetWidth());
			SaveHeight(flow.GetHeight());

			SetAttribute("Spacings", flow.GetSpacings().ToString());

			if(flow.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(flow.KeepWithNext) { SetAttribute("KeepWithNext", true); }
			}

		public override void Exit(Obmevel.Report.Flow.Flow flow)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Flow column: full box layout with borders, background, foreground and alignment.
		/// </summary>
		public override void Process(Obmevel.Report.Flow.Column column)
			{
			_writer.WriteStartElement("Column");

			SetAttribute("Id", column.Id);
			SaveDataContext(column.GetDataContext());

			SaveWidth(column.GetWidth());

			bool b  = SaveBordersAsAttribute("Borders", column.GetBorders());
			SetAttribute("Spacings", column.GetSpacings().ToString());
			SetAttribute("Paddings", column.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", column.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", column.GetForeground());

			SetAttribute("Alignment", column.GetAlignment().ToString());

			if(!b)  { SaveBorders("Borders", column.GetBorders()); }
			if(!bg) { SaveBackground("Background", column.GetBackground()); }
			if(!fg) { SaveForeground("Foreground", column.GetForeground()); }
			}

		public override void Exit(Obmevel.Report.Flow.Column column)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// A column break carries only its id and data context.
		/// </summary>
		public override void Process(ColumnBreak columnBreak)
			{
			_writer.WriteStartElement("ColumnBreak");

			SetAttribute("Id", columnBreak.Id);
			SaveDataContext(columnBreak.GetDataContext());
			}

		public override void Exit(ColumnBreak columnBreak)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Site: box layout whose only flag is KeepWithNext.
		/// </summary>
		public override void Process(Site site)
			{
			_writer.WriteStartElement("Site");

			SaveLocation(site.Location);
			SetAttribute("Id", site.Id);
			SaveDataContext(site.GetDataContext());

			SaveWidth(site.GetWidth());
			SaveHeight(site.GetHeight());

			bool b  = SaveBordersAsAttribute("Borders", site.GetBorders());
			SetAttribute("Spacings", site.GetSpacings().ToString());
			SetAttribute("Paddings", site.GetPaddings().ToString());

			bool bg = SaveBackgroundAsAttribute("Background", site.GetBackground());
			bool fg = SaveForegroundAsAttribute("Foreground", site.GetForeground());

			if(site.KeepWithNext) { SetAttribute("KeepWithNext", true); }

			if(!b)  { SaveBorders("Borders", site.GetBorders()); }
			if(!bg) { SaveBackground("Background", site.GetBackground()); }
			if(!fg) { SaveForeground("Foreground", site.GetForeground()); }
			}

		public override void Exit(Site site)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Label. Coordinates and text are always written, the angle only when non-zero. The font
		/// uses the normal variant, and the brush is written as an attribute or, failing that, as a
		/// child.
		/// </summary>
		public override void Process(Label label)
			{
			_writer.WriteStartElement("Label");

			SetAttribute("Id", label.Id);
			SaveDataContext(label.GetDataContext());

			SetAttribute("X", label.X);
			SetAttribute("Y", label.Y);
			SetAttribute("Text", label.Text);
			if(label.Angle != 0) { SetAttribute("Angle", label.Angle); }

			SaveFontAsAttribute("Font", label.Font, FontVariant.Normal);
			if(!SaveBrushAsAttribute("Brush", label.Brush))
				{ SaveBrush("Brush", label.Brush); }
			}

		public override void Exit(Label label)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Line endpoints are always written, even when zero.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Line line)
			{
			_writer.WriteStartElement("Line");

			SetAttribute("Id", line.Id);
			SaveDataContext(line.GetDataContext());

			SetAttribute("X1", line.X1);
			SetAttribute("Y1", line.Y1);
			SetAttribute("X2", line.X2);
			SetAttribute("Y2", line.Y2);

			SavePenAsAttribute("Pen", line.Pen);
			}

		public override void Exit(Obmevel.Report.Shapes.Line line)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Points use the point collection's own string form.
		/// </summary>
		public override void Process(Polyline polyline)
			{
			_writer.WriteStartElement("Polyline");

			SetAttribute("Id", polyline.Id);
			SaveDataContext(polyline.GetDataContext());

			SetAttribute("Points", polyline.Points.ToString());
			SavePenAsAttribute("Pen", polyline.Pen);
			}

		public override void Exit(Polyline polyline)
			{
			_writer.WriteEndElement();
			}

		public override void Process(Obmevel.Report.Shapes.Polygon polygon)
			{
			_writer.WriteStartElement("Polygon");

			SetAttribute("Id", polygon.Id);
			SaveDataContext(polygon.GetDataContext());

			SetAttribute("Points", polygon.Points.ToString());
			SavePenAsAttribute("Pen", polygon.Pen);
			if(!SaveBrushAsAttribute("Brush", polygon.Brush))
				{ SaveBrush("Brush", polygon.Brush); }
			}

		public override void Exit(Obmevel.Report.Shapes.Polygon polygon)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Rectangle. Radius and Angle are left out at zero.
		/// </summary>
		public override void Process(Rectangle rectangle)
			{
			_writer.WriteStartElement("Rectangle");

			SetAttribute("Id", rectangle.Id);
			SaveDataContext(rectangle.GetDataContext());

			SetAttribute("X", rectangle.X);
			SetAttribute("Y", rectangle.Y);
			SetAttribute("Width", rectangle.Width);
			SetAttribute("Height", rectangle.Height);
			if(rectangle.Radius != 0) { SetAttribute("Radius", rectangle.Radius); }
			if(rectangle.Angle != 0) { SetAttribute("Angle", rectangle.Angle); }

			SavePenAsAttribute("Pen", rectangle.Pen);
			if(!SaveBrushAsAttribute("Brush", rectangle.Brush))
				{ SaveBrush("Brush", rectangle.Brush); }
			}

		public override void Exit(Rectangle rectangle)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Ellipse: bounds always written, angle only when non-zero.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Ellipse ellipse)
			{
			_writer.WriteStartElement("Ellipse");

			SetAttribute("Id", ellipse.Id);
			SaveDataContext(ellipse.GetDataContext());

			SetAttribute("X", ellipse.X);
			SetAttribute("Y", ellipse.Y);
			SetAttribute("Width", ellipse.Width);
			SetAttribute("Height", ellipse.Height);
			if(ellipse.Angle != 0) { SetAttribute("Angle", ellipse.Angle); }

			SavePenAsAttribute("Pen", ellipse.Pen);
			if(!SaveBrushAsAttribute("Brush", ellipse.Brush))
				{ SaveBrush("Brush", ellipse.Brush); }
			}

		public override void Exit(Obmevel.Report.Shapes.Ellipse ellipse)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// An arc has no brush; only the outline pen is written.
		/// </summary>
		public override void Process(Arc arc)
			{
			_writer.WriteStartElement("Arc");

			SetAttribute("Id", arc.Id);
			SaveDataContext(arc.GetDataContext());

			SetAttribute("X", arc.X);
			SetAttribute("Y", arc.Y);
			SetAttribute("Width", arc.Width);
			SetAttribute("Height", arc.Height);
			SetAttribute("StartAngle", arc.StartAngle);
			SetAttribute("EndAngle", arc.EndAngle);
			if(arc.Angle != 0) { SetAttribute("Angle", arc.Angle); }

			SavePenAsAttribute("Pen", arc.Pen);
			}

		public override void Exit(Arc arc)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Pie: an arc with a fill brush, written as an attribute or a child.
		/// </summary>
		public override void Process(Pie pie)
			{
			_writer.WriteStartElement("Pie");

			SetAttribute("Id", pie.Id);
			SaveDataContext(pie.GetDataContext());

			SetAttribute("X", pie.X);
			SetAttribute("Y", pie.Y);
			SetAttribute("Width", pie.Width);
			SetAttribute("Height", pie.Height);
			SetAttribute("StartAngle", pie.StartAngle);
			SetAttribute("EndAngle", pie.EndAngle);
			if(pie.Angle != 0) { SetAttribute("Angle", pie.Angle); }

			SavePenAsAttribute("Pen", pie.Pen);
			if(!SaveBrushAsAttribute("Brush", pie.Brush))
				{ SaveBrush("Brush", pie.Brush); }
			}

		public override void Exit(Pie pie)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// A path writes its pen and brush as child elements rather than attributes, then one child
		/// per command in command order. These children come straight after Id and DataContext, so
		/// no attribute can follow them.
		/// </summary>
		public override void Process(Obmevel.Report.Shapes.Path path)
			{
			_writer.WriteStartElement("Path");

			SetAttribute("Id", path.Id);
			SaveDataContext(path.GetDataContext());

			SavePen("Pen", path.Pen);
			SaveBrush("Brush", path.Brush);

			// Only MoveTo, LineTo, CurveTo and ClosePath have cases; other command types produce
			// no output.
			foreach(ICommand command in path.Data.Commands)
				{
				switch(command.Type)
					{
					case CommandType.MoveTo:
						MoveToCommand m = (MoveToCommand)command;
	
						_writer.WriteStartElement("MoveTo");

						SetAttribute("X", m.X);
						SetAttribute("Y", m.Y);
	
						_writer.WriteEndElement();
						break;

					case CommandType.LineTo:
						LineToCommand l = (LineToCommand)command;
	
						_writer.WriteStartElement("LineTo");

						SetAttribute("X", l.X);
						SetAttribute("Y", l.Y);
	
						_writer.WriteEndElement();
						break;

					case CommandType.CurveTo:
						CurveToCommand c = (CurveToCommand)command;
	
						_writer.WriteStartElement("CurveTo");

						SetAttribute("X1", c.X1);
						SetAttribute("Y1", c.Y1);
						SetAttribute("X2", c.X2);
						SetAttribute("Y2", c.Y2);
						SetAttribute("X3", c.X3);
						SetAttribute("Y3", c.Y3);
	
						_writer.WriteEndElement();
						break;

					case CommandType.ClosePath:
						_writer.WriteStartElement("ClosePath");
	
						_writer.WriteEndElement();
						break;
					}
				}
			}

		public override void Exit(Obmevel.Report.Shapes.Path path)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Replays the canvas's recorded drawing stream as a series of child elements. Each record
		/// starts with one opcode byte, and that opcode's case reads its operands in a fixed order
		/// and writes them as attributes. Reads must stay in exactly the order the operands appear
		/// in the stream, or every later record is misread. Font, brush, pen and image records hold
		/// an int index into the report's shared lists, not the object.
		/// </summary>
		public override void Process(Canvas canvas)
			{
			_writer.WriteStartElement("Canvas");

			SaveLocation(canvas.Location);
			SetAttribute("Id", canvas.Id);
			SaveDataContext(canvas.GetDataContext());

			SaveWidth(canvas.GetWidth());
			SaveHeight(canvas.GetHeight());

			SetAttribute("Spacings", canvas.GetSpacings().ToString());

			if(canvas.KeepWithNext)
				{ SetAttribute("KeepWithNext", true); }

			// Rewinding to 0 makes the replay start at the first record, whatever an earlier
			// reader left.
			Canvas.Reader reader = new Canvas.Reader(canvas.Stream);

			reader.Stream.Position = 0;

			while (true)
				{
				int i = reader.ReadByte();
				// ReadByte returns -1 at the end of the stream, which ends the replay.
				if(i == -1) { break; }

				switch(i)
					{
					case 1:
						// The index points into report.Fonts. The collector registered every
						// report font, so SaveFont can resolve the id.
						SaveFont("Font", _report.Fonts[reader.ReadInt()], FontVariant.Normal);
						break;

					case 2:
						_writer.WriteStartElement("ResetFont");
						_writer.WriteEndElement();
						break;

					case 3:
						// Brushes are written here as full elements, never in compact form.
						SaveBrush("Brush", _report.Brushes[reader.ReadInt()]);
						break;

					case 4:
						_writer.WriteStartElement("ResetBrush");
						_writer.WriteEndElement();
						break;

					case 5:
						// The pen index points into report.Pens and is written as a full Pen
						// element.
						SavePen("Pen", _report.Pens[reader.ReadInt()]);
						break;

					case 6:
						_writer.WriteStartElement("ResetPen");
						_writer.WriteEndElement();
						break;

					case 7:
						_writer.WriteStartElement("CharSpacing");
						SetAttribute("Value", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 8:
						_writer.WriteStartElement("AlternateFill");
						SetAttribute("Value", reader.ReadBoolean());
						_writer.WriteEndElement();
						break;

					case 9:
						_writer.WriteStartElement("SaveClip");
						// Attributes are written in the same order their operands are read: X, Y,
						// Width, Height.
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 10:
						_writer.WriteStartElement("RestoreClip");
						_writer.WriteEndElement();
						break;

					case 11:
						_writer.WriteStartElement("SaveState");
						_writer.WriteEndElement();
						break;

					case 12:
						_writer.WriteStartElement("RestoreState");
						_writer.WriteEndElement();
						break;

					case 13:
						_writer.WriteStartElement("Transform");
						SetAttribute("M11", reader.ReadFloat());
						SetAttribute("M12", reader.ReadFloat());
						SetAttribute("M21", reader.ReadFloat());
						SetAttribute("M22", reader.ReadFloat());
						SetAttribute("OffsetX", reader.ReadFloat());
						SetAttribute("OffsetY", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 14:
						_writer.WriteStartElement("StartHyperlink");
						// A boolean flag picks the operand layout. True is followed by a reference
						// string; false is followed by a page index and an X, Y position.
						if(reader.ReadBoolean())
							{ SetAttribute("Reference", reader.ReadString()); }
						else
							{
							SetAttribute("PageIndex", reader.ReadInt());
							SetAttribute("X", reader.ReadFloat());
							SetAttribute("Y", reader.ReadFloat());
							}
						_writer.WriteEndElement();
						break;

					case 15:
						_writer.WriteStartElement("EndHyperlink");
						_writer.WriteEndElement();
						break;

					case 16:
						_writer.WriteStartElement("HyperlinkArea");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 17:
						_writer.WriteStartElement("String");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Text", reader.ReadString());
						_writer.WriteEndElement();
						break;

					case 18:
						_writer.WriteStartElement("Rectangle");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						// The paint mode is stored as one byte and written by its PaintMode enum
						// name.
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 19:
						_writer.WriteStartElement("RoundRect");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						SetAttribute("EW", reader.ReadFloat());
						SetAttribute("EH", reader.ReadFloat());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 20:
						_writer.WriteStartElement("Line");
						SetAttribute("X1", reader.ReadFloat());
						SetAttribute("Y1", reader.ReadFloat());
						SetAttribute("X2", reader.ReadFloat());
						SetAttribute("Y2", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 21:
						_writer.WriteStartElement("Lines");
						// A point list is read as one unit and written as its string form.
						SetAttribute("Points", reader.ReadPoints().ToString());
						_writer.WriteEndElement();
						break;

					case 22:
						_writer.WriteStartElement("Polygon");
						SetAttribute("Points", reader.ReadPoints().ToString());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 23:
						_writer.WriteStartElement("Ellipse");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 24:
						_writer.WriteStartElement("Arc");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						SetAttribute("StartAngle", reader.ReadFloat());
						SetAttribute("EndAngle", reader.ReadFloat());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 25:
						_writer.WriteStartElement("Pie");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						SetAttribute("StartAngle", reader.ReadFloat());
						SetAttribute("EndAngle", reader.ReadFloat());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 26:
						_writer.WriteStartElement("Chord");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						SetAttribute("StartAngle", reader.ReadFloat());
						SetAttribute("EndAngle", reader.ReadFloat());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 27:
						_writer.WriteStartElement("Curve");
						SetAttribute("Points", reader.ReadPoints().ToString());
						// The tension operand follows the points in the stream.
						SetAttribute("Tension", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 28:
						_writer.WriteStartElement("ClosedCurve");
						SetAttribute("Points", reader.ReadPoints().ToString());
						SetAttribute("Tension", reader.ReadFloat());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 29:
						_writer.WriteStartElement("Bezier");
						SetAttribute("X1", reader.ReadFloat());
						SetAttribute("Y1", reader.ReadFloat());
						SetAttribute("X2", reader.ReadFloat());
						SetAttribute("Y2", reader.ReadFloat());
						SetAttribute("X3", reader.ReadFloat());
						SetAttribute("Y3", reader.ReadFloat());
						SetAttribute("X4", reader.ReadFloat());
						SetAttribute("Y4", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 30:
						_writer.WriteStartElement("Beziers");
						SetAttribute("Points", reader.ReadPoints().ToString());
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 31:
						_writer.WriteStartElement("StartShape");
						SetAttribute("Mode", ((PaintMode)reader.ReadByte()).ToString());
						_writer.WriteEndElement();
						break;

					case 32:
						_writer.WriteStartElement("MoveTo");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 33:
						_writer.WriteStartElement("LineTo");
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 34:
						_writer.WriteStartElement("CurveTo");
						SetAttribute("X1", reader.ReadFloat());
						SetAttribute("Y1", reader.ReadFloat());
						SetAttribute("X2", reader.ReadFloat());
						SetAttribute("Y2", reader.ReadFloat());
						SetAttribute("X3", reader.ReadFloat());
						SetAttribute("Y3", reader.ReadFloat());
						_writer.WriteEndElement();
						break;

					case 35:
						_writer.WriteStartElement("ClosePath");
						_writer.WriteEndElement();
						break;

					case 36:
						_writer.WriteStartElement("EndShape");
						_writer.WriteEndElement();
						break;

					case 37:
						_writer.WriteStartElement("Image");
						// The image index is resolved through report.Images and then the
						// collector, which registered every report image.
						SetAttribute("Source", _collector.GetId(_report.Images[reader.ReadInt()]));
						SetAttribute("X", reader.ReadFloat());
						SetAttribute("Y", reader.ReadFloat());
						SetAttribute("Width", reader.ReadFloat());
						SetAttribute("Height", reader.ReadFloat());
						_writer.WriteEndElement();
						break;
					}
				}
			}

		public override void Exit(Canvas canvas)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Repeater. Interval 5 is the default left out, and any Binding child follows all
		/// attributes.
		/// </summary>
		public override void Process(Obmevel.Report.Repeater.Repeater repeater)
			{
			_writer.WriteStartElement("Repeater");

			SaveLocation(repeater.Location);
			SetAttribute("Id", repeater.Id);
			SaveDataContext(repeater.GetDataContext());

			if(repeater.TemplateSelector != null)
				{ SetAttribute("TemplateSelector", repeater.TemplateSelector.Id); }

			bool b  = SaveBindingAsAttribute("Binding", repeater.Binding);

			SaveWidth(repeater.GetWidth());

			SetAttribute("Spacings", repeater.GetSpacings().ToString());

			if(repeater.Interval != 5)  { SetAttribute("Interval", repeater.Interval); }

			if(repeater.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(repeater.KeepWithNext) { SetAttribute("KeepWithNext", true); }

			if(!b)  { SaveBinding("Binding", repeater.Binding); }
			}

		public override void Exit(Obmevel.Report.Repeater.Repeater repeater)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Repeater item template: only id and keep flags.
		/// </summary>
		public override void Process(Obmevel.Report.Repeater.ItemTemplate template)
			{
			_writer.WriteStartElement("ItemTemplate");

			SetAttribute("Id", template.Id);

			if(template.KeepSolid) { SetAttribute("KeepSolid", true); }

			if(template.KeepWithNext) { SetAttribute("KeepWithNext", true); }
			}

		public override void Exit(Obmevel.Report.Repeater.ItemTemplate template)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Page number. Template "{0}", Decimal format and Right alignment are defaults and are
		/// left out.
		/// </summary>
		public override void Process(PageNumber pageNumber)
			{
			_writer.WriteStartElement("PageNumber");

			SaveLocation(pageNumber.Location);
			SetAttribute("Id", pageNumber.Id);
			SaveDataContext(pageNumber.GetDataContext());

			SetAttribute("Style", _collector.GetId(pageNumber.GetStyle()));

			if(pageNumber.Template != "{0}")
				{ SetAttribute("Template", pageNumber.Template); }

			SetAttribute("Spacings", pageNumber.GetSpacings().ToString());
			
			if(pageNumber.Format    != NumberFormat.Decimal) 
				{ SetAttribute("Format", pageNumber.Format.ToString()); }

			if(pageNumber.Alignment != NumberAlignment.Right) 
				{ SetAttribute("Alignment", pageNumber.Alignment.ToString()); }
			}

		public override void Exit(PageNumber pageNumber)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Page reference adds a Reference target to the page-number pattern, with the same
		/// defaults.
		/// </summary>
		public override void Process(PageReference pageReference)
			{
			_writer.WriteStartElement("PageReference");

			SaveLocation(pageReference.Location);
			SetAttribute("Id", pageReference.Id);
			SaveDataContext(pageReference.GetDataContext());

			SetAttribute("Reference", pageReference.Reference);

			SetAttribute("Style", _collector.GetId(pageReference.GetStyle()));

			if(pageReference.Template != "{0}")
				{ SetAttribute("Template", pageReference.Template); }

			SetAttribute("Spacings", pageReference.GetSpacings().ToString());

			if(pageReference.Format    != NumberFormat.Decimal) 
				{ SetAttribute("Format", pageReference.Format.ToString()); }

			if(pageReference.Alignment != NumberAlignment.Right) 
				{ SetAttribute("Alignment", pageReference.Alignment.ToString()); }
			}

		public override void Exit(PageReference pageReference)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Page break. Range is left out when it is All.
		/// </summary>
		public override void Process(PageBreak pageBreak)
			{
			_writer.WriteStartElement("PageBreak");

			SetAttribute("Id", pageBreak.Id);
			SaveDataContext(pageBreak.GetDataContext());

			if(pageBreak.Range != MasterRange.All)
				{ SetAttribute("Range", pageBreak.Range.ToString()); }
			}

		public override void Exit(PageBreak pageBreak)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Gap. Its flags are written only when true.
		/// </summary>
		public override void Process(Gap gap)
			{
			_writer.WriteStartElement("Gap");

			SetAttribute("Id", gap.Id);
			SaveDataContext(gap.GetDataContext());

			SaveHeight(gap.GetHeight());

			if(gap.KeepWithNext) { SetAttribute("KeepWithNext", true); }

			if(gap.CollapseOnBreak) { SetAttribute("CollapseOnBreak", true); }
			}

		public override void Exit(Gap gap)
			{
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Writes Width as a plain number for direct widths and as the number followed by "%" for
		/// relative ones. Other width types write no attribute.
		/// </summary>
		private void SaveWidth(Width width)
			{
			switch(width.Type)
				{
				case WidthType.Direct:
					SetAttribute("Width", Converter.ToString(((DirectWidth)width).Value, 3));
					break;

				case WidthType.Relative:
					SetAttribute("Width", Converter.ToString(((RelativeWidth)width).Value, 3)+"%");
					break;
				}
			}

		/// <summary>
		/// Same scheme as widths: a plain number for direct heights, "%" appended for relative
		/// ones, nothing otherwise.
		/// </summary>
		private void SaveHeight(Height height)
			{
			switch(height.Type)
				{
				case HeightType.Direct:
					SetAttribute("Height", Converter.ToString(((DirectHeight)height).Value, 3));
					break;

				case HeightType.Relative:
					SetAttribute("Height", Converter.ToString(((RelativeHeight)height).Value, 3)+"%");
					break;
				}
			}

		/// <summary>
		/// Tries to express a full border set as one attribute and returns whether the caller is
		/// done. The compact form applies only when all four corner radii are equal. With a
		/// non-zero radius, all eight pens must be the same non-null pen, giving "pen; radius", or
		/// all null, giving "; radius". With a zero radius, the corners must have no pens: four
		/// equal side pens give the pen text, and four null side pens return true without writing.
		/// Any other mix returns false.
		/// </summary>
		private bool SaveBordersAsAttribute(string name, Borders borders)
			{
			Border bl = borders.GetLeft();
			Border br = borders.GetRight();
			Border bt = borders.GetTop();
			Border bb = borders.GetBottom();

			Pen pl = bl.Pen;
			Pen pr = br.Pen;
			Pen pt = bt.Pen;
			Pen pb = bb.Pen;

			Corners corners = borders.GetCorners();

			Corner cpl = corners.GetTopLeft();
			Corner cpr = corners.GetTopRight();
			Corner cbl = corners.GetBottomLeft();
			Corner cbr = corners.GetBottomRight();

			Pen cpenl = cpl.Pen;
			Pen cpenr = cpr.Pen;
			Pen cpenbl = cbl.Pen;
			Pen cpenbr = cbr.Pen;

			float rtl = cpl.Radius;
			float rtr = cpr.Radius;
			float rbl = cbl.Radius;
			float rbr = cbr.Radius;

			string value = null;

			// Radii of 4, 4, 4 and 0 fail this test and force the element form.
			if(rtl == rtr && rtl == rbl && rtl == rbr)
				{
				if(rtl != 0)
					{
					if(pl != null &&
						pl.Equals(pr) &&
						pl.Equals(pt) &&
						pl.Equals(pb) &&
						pl.Equals(cpenl) &&
						pl.Equals(cpenr) &&
						pl.Equals(cpenbl) &&
						pl.Equals(cpenbr))
						{ value = pl + "; " + Converter.ToString(rtl, 3); }
					else if(pl == null &&
						pr == null &&
						pt == null &&
						pb == null &&
						cpenl == null &&
						cpenr == null &&
						cpenbl == null &&
						cpenbr == null)
						{ value = "; " + Converter.ToString(rtl, 3); }
					}
				else
					{
					if(cpenl == null &&
						cpenr == null &&
						cpenbl == null &&
						cpenbr == null)
						{ if(pl != null &&
							pl.Equals(pr) &&
							pl.Equals(pt) &&
							pl.Equals(pb))
							{ value = pl.ToString(); }
						else if(pl == null &&
							pr == null &&
							pt == null &&
							pb == null)
							{ return true; }
						}
					}
				}

			if(value != null)
				{ SetAttribute(name, value); return true; }

			return false;
			}

		/// <summary>
		/// Element form of borders. Corners are tried as a compact attribute first, because the
		/// side pens are written as child elements right after.
		/// </summary>
		private void SaveBorders(string tag, Borders borders)
			{
			_writer.WriteStartElement(tag);

			bool b = SaveCornersAsAttribute("Corners", borders.Corners);

			SaveBorder("Left"  , borders.GetLeft());
			SaveBorder("Right" , borders.GetRight());
			SaveBorder("Top"   , borders.GetTop());
			SaveBorder("Bottom", borders.GetBottom());

			if(!b) { SaveCorners("Corners", borders.GetCorners());}

			_writer.WriteEndElement();
			}

		/// <summary>
		/// A side with no pen gets no child element.
		/// </summary>
		private void SaveBorder(string tag, Border border)
			{
			if(border.Pen == null) { return; }

			_writer.WriteStartElement(tag);

			SavePen(border.Pen);

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Compact corners, used only when all four radii match. A shared non-null pen gives the
		/// pen text, with "; radius" added when the radius is non-zero. All-null pens give ";
		/// radius", or write nothing and return true when the radius is 0. Mixed pens or radii
		/// return false.
		/// </summary>
		private bool SaveCornersAsAttribute(string name, Corners corners)
			{
			Corner cl = corners.GetTopLeft();
			Corner cr = corners.GetTopRight();
			Corner cbl = corners.GetBottomLeft();
			Corner cbr = corners.GetBottomRight();

			Pen pl = cl.Pen;
			Pen pr = cr.Pen;
			Pen pbl = cbl.Pen;
			Pen pbr = cbr.Pen;

			float rtl = cl.Radius;
			float rtr = cr.Radius;
			float rbl = cbl.Radius;
			float rbr = cbr.Radius;

			string value = null;

			if(rtl == rtr && rtl == rbl && rtl == rbr)
				{ 
				if(pl != null && 
					pl.Equals(pr) && 
					pl.Equals(pbl) && 
					pl.Equals(pbr))
					{
					value = pl.ToString();
					if(rtl != 0) { value += "; " + Converter.ToString(rtl, 3); }
					}
				else if(pl == null &&
					    pr == null && 
						pbl == null && 
						pbr == null)
					{
					if(rtl == 0) { return true; }
					value = "; " + Converter.ToString(rtl, 3);
					}
				}

			if(value != null) { SetAttribute(name, value); return true; }

			return false;
			}

		/// <summary>
		/// Element form of corners, with one child per corner that has a pen or a radius.
		/// </summary>
		private void SaveCorners(string tag, Corners corners)
			{
			_writer.WriteStartElement(tag);

			SaveCorner("TopLeft"    , corners.GetTopLeft());
			SaveCorner("TopRight"   , corners.GetTopRight());
			SaveCorner("BottomLeft" , corners.GetBottomLeft());
			SaveCorner("BottomRight", corners.GetBottomRight());

			_writer.WriteEndElement();
			}

		/// <summary>
		/// A corner with neither a pen nor a radius writes nothing. Otherwise its pen fields and
		/// any non-zero radius go on one element.
		/// </summary>
		private void SaveCorner(string tag, Corner corner)
			{
			if(corner.Pen == null && corner.Radius == 0) { return; }

			_writer.WriteStartElement(tag);

			SavePen(corner.Pen);
			if(corner.Radius != 0) { SetAttribute("Radius", corner.Radius); }
			
			_writer.WriteEndElement();
			}

		/// <summary>
		/// Returns true without writing when there is neither a brush nor a drawing, so no
		/// Background element follows.
		/// </summary>
		private bool SaveBackgroundAsAttribute(string name, Background background)
			{
			if(background.Brush == null && background.Drawing == null) { return true; }

			return SaveBrushAsAttribute(name, background.Brush, background.Drawing);
			}

		/// <summary>
		/// Element fallback for backgrounds, carrying both the brush and the drawing id.
		/// </summary>
		private void SaveBackground(string tag, Background background)
			{
			SaveBrush(tag, background.Brush, background.Drawing);
			}

		/// <summary>
		/// Writes the foreground drawing id when there is one, and returns true in both cases.
		/// </summary>
		private bool SaveForegroundAsAttribute(string name, Foreground foreground)
			{
			if(foreground.Drawing == null) { return true; }

			SetAttribute(name, foreground.Drawing.Id);
			return true;
			}

		private void SaveForeground(string tag, Foreground foreground)
			{
			}

		/// <summary>
		/// A binding whose string form is non-null fits in one attribute and is written even when
		/// empty. A null string form means the binding needs the element form. A null binding
		/// counts as handled.
		/// </summary>
		private bool SaveBindingAsAttribute(string name, DataBinding binding)
			{
			if(binding == null) { return true; }

			string value = binding.ToString();
			if(value     != null)
				{ 
				SetEmptyAttribute(name, value); 
				return true; 
				}

			return false;
			}

		/// <summary>
		/// Full binding element: the source id when present, Path even when empty, Format only when
		/// non-empty, and the formatter id when present.
		/// </summary>
		private void SaveBinding(string tag, DataBinding binding)
			{
			if(binding == null) { return; }

			_writer.WriteStartElement(tag);

			if(binding.Source  != null)
				{ SetAttribute("Source", binding.Source.Id); }

			SetEmptyAttribute("Path"  , binding.Path);
			SetAttribute("Format", binding.Format);

			if(binding.Formatter != null)
				{ SetAttribute("Formatter", binding.Formatter.Id); }

			_writer.WriteEndElement();
			}

		/// <summary>
		/// Unlike SetAttribute, writes empty strings and skips only null. It is used where an empty
		/// value has meaning, such as a binding path.
		/// </summary>
		private void SetEmptyAttribute(string name, string value)
			{
			if(value != null)
				{ _writer.WriteAttributeString(name, value); }
			}

		/// <summary>
		/// Null or empty strings produce no attribute. This is how unset values and unregistered
		/// ids drop out of the output.
		/// </summary>
		private void SetAttribute(string name, string value)
			{
			if(!string.IsNullOrEmpty(value))
				{ _writer.WriteAttributeString(name, value); }
			}

		/// <summary>
		/// Numbers and flags are always written; callers do any default skipping.
		/// </summary>
		private void SetAttribute(string name, int value)
			{
			_writer.WriteAttributeString(name, value.ToString());
			}

		/// <summary>
		/// Floats go through Converter with argument 3 rather than the default ToString.
		/// </summary>
		private void SetAttribute(string name, float value)
			{
			_writer.WriteAttributeString(name, Converter.ToString(value, 3));
			}

		/// <summary>
		/// Booleans become "True" or "False".
		/// </summary>
		private void SetAttribute(string name, bool value)
			{
			_writer.WriteAttributeString(name, value.ToString());
			}

		/// <summary>
		/// Dates use the converter's DateTimeFormatInfo as the format provider, so the output does
		/// not follow the current culture.
		/// </summary>
		private void SetAttribute(string name, DateTime value)
			{
			_writer.WriteAttributeString(name, 
				Convert.ToString(value, Converter.DateTimeFormatInfo));
			}

		/// <summary>
		/// Pre-pass visitor that registers every font, image, metafile and style reachable from the
		/// report and gives each a stable id. Each id is "Font", "Image", "Metafile" or "Style"
		/// followed by its 1-based position in registration order. The lists keep insertion order
		/// for the resource and style sections, and the dictionaries answer the writer's GetId
		/// calls. Registering a style also registers its font and any texture images in its
		/// brushes.
		/// </summary>
		private class Collector : Visitor
			{
			/// <summary>
			/// Maps a font stream and its length to the id already given, so separate font objects
			/// that share one stream are embedded once.
			/// </summary>
			private Dictionary<StreamHashKey, string>	_fim;
			/// <summary>
			/// Id for each font object, including named fonts, whose id is their name.
			/// </summary>
			private Dictionary<Font, string> 			_fontIds;
			private Dictionary<Graphics.Image, string> 	_imageIds;
			private Dictionary<Graphics.Metafile, string>		_metafileIds;
			private Dictionary<Style, string>	_styleIds;
			/// <summary>
			/// Embedded fonts only, in order; the list's count produces the next font id.
			/// </summary>
			private List<Font> 					_fonts;
			private List<Graphics.Image> 				_images;
			private List<Graphics.Metafile> 				_metafiles;
			private List<Style> styles;

			public Collector()
				{
				// 25 is only the initial capacity; the collections grow as needed.
				_fim         = new Dictionary<StreamHashKey, string>(25);
				_fontIds     = new Dictionary<Font, string>(25);
				_imageIds    = new Dictionary<Graphics.Image, string>(25);
				_metafileIds = new Dictionary<Graphics.Metafile, string>(25);
				_styleIds    = new Dictionary<Style, string>(25);

				_fonts       = new List<Font>();
				_images      = new List<Graphics.Image>();
				_metafiles   = new List<Graphics.Metafile>();
				styles      = new List<Style>();
				}

			public List<Font> Fonts                      { get { return _fonts; } }

			public List<Graphics.Image> Images                 { get { return _images; } }

			public List<Graphics.Metafile> Metafiles              { get { return _metafiles; } }

			public List<Style> Styles { get { return styles; } }

			/// <summary>
			/// Report-level pass. It registers all shared fonts and images and the texture images
			/// of shared brushes, so canvas records that index these lists can resolve their ids.
			/// </summary>
			public override void Process(Report report)
				{
				foreach(Font font in report.Fonts)
					{ AddFont(font); }

				foreach(Graphics.Image image in report.Images)
					{ AddImage(image); }

				foreach(Brush brush in report.Brushes)
					{ ProcessBrush(brush); }
				}

			/// <summary>
			/// Registers the text's style plus any drop cap and leader styles. AddStyle ignores
			/// null, so a drop cap without a style adds nothing.
			/// </summary>
			public override void Process(Obmevel.Report.Text.Text text)
				{
				AddStyle(text.GetStyle());

				if(text.DropCap != null) { AddStyle(text.DropCap.Style); }

				if(text.Leader != null) { AddStyle(text.Leader.Style); }
				}

			public override void Process(Run run)
				{
				AddStyle(run.Style);
				}

			public override void Process(Binder binder)
				{
				AddStyle(binder.Style);
				}

			public override void Process(Spacer spacer)
				{
				AddStyle(spacer.Style);
				}

			public override void Process(Obmevel.Report.Text.Blocks.Image image)
				{
				AddImage(image.Value);
				}

			public override void Process(Obmevel.Report.Text.Blocks.Metafile metafile)
				{
				AddMetafile(metafile.Value);
				}

			public override void Process(Image image)
				{
				AddImage(image.Value);
				}

			public override void Process(Metafile metafile)
				{
				AddMetafile(metafile.Value);
				}

			/// <summary>
			/// Background brushes are examined only for texture images; other brush types register
			/// nothing.
			/// </summary>
			public override void Process(Group group)
				{
				ProcessBrush(group.GetBackground().Brush);
				}

			public override void Process(Section.Section section)
				{
				ProcessBrush(section.GetBackground().Brush);
				}

			public override void Process(Obmevel.Report.Grid.Grid grid)
				{
				ProcessBrush(grid.GetBackground().Brush);
				}

			public override void Process(Obmevel.Report.Grid.Cell cell)
				{
				ProcessBrush(cell.GetBackground().Brush);
				}

			public override void Process(Obmevel.Report.Slot.Slot slot)
				{
				ProcessBrush(slot.GetBackground().Brush);
				}

			public override void Process(Obmevel.Report.Slot.Cell cell)
				{
				ProcessBrush(cell.GetBackground().Brush);
				}

			/// <summary>
			/// Registers the bullet style so SaveListBullets can refer to it by id.
			/// </summary>
			public override void Process(Obmevel.Report.List.List list)
				{
				AddStyle(list.Bullets.GetStyle());
				}

			public override void Process(Obmevel.Report.Flow.Column column)
				{
				ProcessBrush(column.GetBackground().Brush);
				}

			public override void Process(Site site)
				{
				ProcessBrush(site.GetBackground().Brush);
				}

			public override void Process(PageNumber pageNumber)
				{
				AddStyle(pageNumber.GetStyle());
				}

			public override void Process(PageReference pageReference)
				{
				AddStyle(pageReference.GetStyle());
				}

			/// <summary>
			/// Label fonts are registered directly, because a label carries a font rather than a
			/// style.
			/// </summary>
			public override void Process(Label label)
				{
				AddFont(label.Font);
				ProcessBrush(label.Brush);
				}

			public override void Process(Obmevel.Report.Shapes.Polygon polygon)
				{
				ProcessBrush(polygon.Brush);
				}

			public override void Process(Rectangle rectangle)
				{
				ProcessBrush(rectangle.Brush);
				}

			public override void Process(Obmevel.Report.Shapes.Ellipse ellipse)
				{
				ProcessBrush(ellipse.Brush);
				}

			public override void Process(Pie pie)
				{
				ProcessBrush(pie.Brush);
				}

			public override void Process(Obmevel.Report.Shapes.Path path)
				{
				ProcessBrush(path.Brush);
				}

			/// <summary>
			/// Only texture brushes refer to images; every other brush type is ignored.
			/// </summary>
			private void ProcessBrush(Brush brush)
				{
				if(brush == null) { return; }

				switch(brush.Type)
					{
					case BrushType.Texture:
						AddImage(((TextureBrush)brush).Image);
						break;

					case BrushType.TextureDirect:
						AddImage(((TextureDirectBrush)brush).Image);
						break;
					}
				}

			/// <summary>
			/// Registers a font once per object. Named fonts use their name as their id and are not
			/// added to the embed list. Other fonts that share the same stream object and length
			/// share one id. The first such font is added to _fonts and gets "Font" plus the new
			/// count ("Font1" for the first). Later fonts with the same stream reuse that id
			/// without being embedded again.
			/// </summary>
			private void AddFont(Font font)
				{
				if(font == null) { return; }

				if(_fontIds.ContainsKey(font) == false)
					{
					if(font is NamedFont)
						{
						_fontIds.Add(font, ((NamedFont)font).Name);
						return;
						}

					string id;

					// The stream length is cast to int to form the key.
					StreamHashKey key = new StreamHashKey(font.Stream, (int)font.Stream.Length);

					if(_fim.ContainsKey(key))
						{
						id = _fim[key];
						}
					else
						{
						_fonts.Add(font);
						id = "Font"+_fonts.Count.ToString();

						_fim.Add(key, id);
						}

					_fontIds.Add(font, id);
					}
				}

			/// <summary>
			/// Images are deduplicated by object only, not by stream; the first new image gets
			/// "Image1", the second "Image2".
			/// </summary>
			private void AddImage(Graphics.Image image)
				{
				if(image == null) { return; }

				if(_imageIds.ContainsKey(image) == false)
					{
					_images.Add(image);
					_imageIds.Add(image, "Image"+_images.Count.ToString());
					}
				}

			/// <summary>
			/// Metafiles are numbered the same way, by object, starting at "Metafile1".
			/// </summary>
			private void AddMetafile(Graphics.Metafile metafile)
				{
				if(metafile == null) { return; }

				if(_metafileIds.ContainsKey(metafile) == false)
					{
					_metafiles.Add(metafile);
					_metafileIds.Add(metafile, "Metafile"+_metafiles.Count.ToString());
					}
				}

			/// <summary>
			/// A style is added before its font and brushes are processed, so style ids follow
			/// first-seen order whatever the style refers to.
			/// </summary>
			private void AddStyle(Style style)
				{
				if(style == null) { return; }

				if(_styleIds.ContainsKey(style) == false)
					{
					styles.Add(style);
					_styleIds.Add(style, "Style"+styles.Count.ToString());

					AddFont(style.Font);
					ProcessBrush(style.Brush);
					ProcessBrush(style.Highlight);
					}
				}

			/// <summary>
			/// Returns null for null or unregistered fonts. Callers rely on SetAttribute skipping
			/// null to leave the attribute out.
			/// </summary>
			public string GetId(Font font)
				{
				if(font == null) { return null; }

				if(_fontIds.ContainsKey(font)) { return _fontIds[font]; }

				return null;
				}

			public string GetId(Graphics.Image image)
				{
				if(image == null) { return null; }

				if(_imageIds.ContainsKey(image)) { return _imageIds[image]; }

				return null;
				}

			public string GetId(Graphics.Metafile metafile)
				{
				if(metafile == null) { return null; }

				if(_metafileIds.ContainsKey(metafile)) { return _metafileIds[metafile]; }

				return null;
				}

			public string GetId(Style style)
				{
				if(style == null) { return null; }

				if(_styleIds.ContainsKey(style)) { return _styleIds[style]; }

				return null;
				}

			/// <summary>
			/// Dictionary key that pairs a stream object with a length. Equality compares the
			/// stream by reference and the length by value, and the hash combines the stream's hash
			/// with the length. Keys built from the same stream instance and length therefore
			/// match.
			/// </summary>
			private class StreamHashKey
				{
				private Stream _stream;
				private int    _size;

				public StreamHashKey(Stream stream, int size)
					{
					_stream = stream;
					_size   = size;
					}

				public Stream Stream { get { return _stream; } }

				public int Size { get { return _size; } }

				public override int GetHashCode()
					{
					// XOR of the two hashes. Equal keys always give equal hashes, which is what
					// Dictionary requires.
					return _stream.GetHashCode() ^ _size.GetHashCode();
					}

				public override bool Equals(object obj)
					{
					if(obj == null) { return false; }
					if(obj == this) { return true; }

					if(obj is StreamHashKey)
						{
						StreamHashKey key = (StreamHashKey)obj;
						// == on Stream compares references, so two separate streams with identical
						// bytes are different keys.
						if(_stream == key.Stream && 
							_size   == key.Size)
							{
							return true;
							}
						}

					return false;
					}
				}
			}
		}
	}
