/*
 * Builds an XPS package in memory from pages, fonts, images, link targets, bookmarks and metadata,
 * then writes it out. Drawing code registers resources through GetFont, GetImage and GetTarget,
 * which number each new item from the shared _indexes counters and reuse repeats. Generate then
 * has each part builder produce an XML or binary stream and hands those streams to a Packager in a
 * fixed order. Part names built here and in Font, Image and Target must agree, because
 * relationships and link targets refer to them by path. Generate nulls the collections afterwards,
 * so a Document produces output only once.
 */
using System;
using System.IO;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Utils;

namespace Obmevel.XPS
{
	internal class Document
	{
		private Obmevel.TTF.FontManager _ttfm;
		/// <summary>
		/// Running counters: slot 0 numbers fonts, slot 1 numbers images and slot 2 numbers
		/// targets. A new font or image gets relation id slot0 + slot1 after its own counter is
		/// incremented. For example, after one font and one image, a second font gets index 2 and
		/// rId3, so fonts and images never share an rId.
		/// </summary>
		private int[] _indexes;
		private List<Font> _fonts;
		private List<Image> _images;
		/// <summary>
		/// Maps a source Graphics font to its package font, so drawing with the same source object
		/// again reuses one embedded part.
		/// </summary>
		private Dictionary<Obmevel.Graphics.Font, Font> _fontHash;
		private Dictionary<Obmevel.Graphics.Image, Image> _imageHash;
		/// <summary>
		/// Keyed by Target equality (page reference and exact coordinates); each key maps to the
		/// first Target registered for that spot.
		/// </summary>
		private Dictionary<Target, Target> _targetHash;
		
		private Info _info;
		private PageCollection _pages;
		/// <summary>
		/// Root of the outline tree; its children are the top-level outline entries.
		/// </summary>
		private Bookmark _bookmarks;

		private bool _partial;
		/// <summary>
		/// Read by Font.GetData; while this is false, a font flagged as restricted throws instead
		/// of being embedded.
		/// </summary>
		private bool _allowToEmbedRestrictedFonts;

		public Document(Obmevel.TTF.FontManager ttfm)
		{
			_ttfm = ttfm;
			_indexes = new int[3];
			_fonts = new List<Font>(25);
			_images = new List<Image>(25);
			_fontHash = new Dictionary<Obmevel.Graphics.Font, Font>(100);
			_imageHash = new Dictionary<Obmevel.Graphics.Image, Image>(100);
			_targetHash = new Dictionary<Target, Target>(100);
			_info = new Info();
			_pages = new PageCollection();
			_bookmarks = new Bookmark(this);
		}

		public Info Info
		{
			get { return _info; }
		}

		public PageCollection Pages
		{
			get { return _pages; }
		}

		public bool Partial
		{
			get { return _partial; }
			set { _partial = value; }
		}

		public bool AllowToEmbedRestrictedFonts
		{
			get
			{
				return _allowToEmbedRestrictedFonts;
			}
			set
			{
				_allowToEmbedRestrictedFonts = value;
			}
		}

		#region Methods
		public Page AddPage()
		{
			// Uses a default page size of 612 by 792 in the units Page works in.
			return AddPage(612f, 792f);
		}

		public Page AddPage(float width, float height)
		{
			Page page = new Page(this, width, height);

			_pages.Add(page);

			return page;
		}

		public Bookmark AddBookmark(int pageIndex, float x, float y, string title)
		{
			return _bookmarks.AddBookmark(pageIndex, x, y, title);
		}
		#endregion

		#region Resources
		/// <summary>
		/// Returns the cached resource for a known source font. Otherwise it loads the TrueType
		/// font from the source stream and builds a candidate. If an already embedded font has the
		/// same Name, the candidate is dropped, the font counter is rolled back and the earlier
		/// font is returned, so source fonts with equal names share one part. Only a new font is
		/// added to the list and the cache.
		/// </summary>
		public Font GetFont(Obmevel.Graphics.Font font)
		{
			if (_fontHash.ContainsKey(font))
				return _fontHash[font];

			string name;
			Obmevel.TTF.Font ttFont = _ttfm.GetFont(font.Stream);
			Font f = new Font(this, ++(_indexes)[0], _indexes[0] + _indexes[1], ttFont);

			name = f.Name;

			foreach (Font f2 in _fonts)
			{
				if (name == f2.Name)
				{
					_indexes[0]--;

					return f2;
				}
			}

			_fonts.Add(f);
			_fontHash.Add(font, f);

			return f;
		}

		/// <summary>
		/// Images are cached only by source object, so two source images with equal content produce
		/// two parts.
		/// </summary>
		public Image GetImage(Obmevel.Graphics.Image image)
		{
			if (_imageHash.ContainsKey(image))
				return _imageHash[image];

			Image i = new Image(++(_indexes)[1], _indexes[0] + _indexes[1], image);

			_images.Add(i);
			_imageHash.Add(image, i);

			return i;
		}

		/// <summary>
		/// Takes the next target number before probing so the probe has an index. If an equal
		/// target already exists, the number is handed back and the existing target is returned, so
		/// repeated links to one spot share a single named LinkTarget.
		/// </summary>
		public Target GetTarget(Page page, float x, float y)
		{
			Target t = new Target(++(_indexes)[2], page, x, y);

			if (_targetHash.ContainsKey(t))
			{
				_indexes[2]--;

				return _targetHash[t];
			}

			_targetHash.Add(t, t);

			return t;
		}
		#endregion

		#region Generate
		//------------------------------------------------------------------
		public MemoryStream Generate()
		{
			// The stream's position is left at its end after Generate writes to it, so a caller
			// must rewind it before reading.
			MemoryStream stream = new MemoryStream();

			Generate(stream);

			return stream;
		}
		//------------------------------------------------------------------
		public void Generate(string fileName)
		{
			// FileMode.Create creates the file or truncates an existing one.
			FileStream fs = new FileStream(fileName, FileMode.Create);

			Generate(fs);
			fs.Close();
		}
		//------------------------------------------------------------------
		public void Generate(Stream stream)
		{
			// The package is assembled in its own MemoryStream and copied to the caller's stream
			// only after Seal, in one write.
			MemoryStream ms = new MemoryStream();
			Packager p = new Packager(ms);

			p.AddItem("_rels/.rels", GetPackageRelations());
			p.AddItem("docProps/core.xml", GetCoreProperties());
			p.AddItem("docProps/CustomProperties.xml", GetCustomProperties());

			// Font parts are written with a subset of the glyphs recorded by Font.GlyphWidth, so
			// all text must be measured before Generate runs.
			foreach (Font font in _fonts)
			{
				p.AddItem(font.ResourceName(false), font.GetData());
			}

			foreach (Image image in _images)
			{
				p.AddItem(image.ResourceName(false), image.GetData());
			}

			p.AddItem("[Content_Types].xml", GetContentTypes());
			p.AddItem("FixedDocumentSequence.fdseq", GetFixedDocumentSequence());
			p.AddItem("Documents/1/_rels/FixedDocument.fdoc.rels", GetDocumentRelations());
			p.AddItem("Documents/1/FixedDocument.fdoc", GetFixedDocument());

			// This part and its relationship in GetDocumentRelations use the same bookmark check,
			// so they appear together or not at all.
			if (_bookmarks.Content.Count > 0)
				p.AddItem("Documents/1/Structure/DocumentStructure.struct", GetDocumentStructure());

			// Page numbers start at 1 and follow collection order, matching the Source names that
			// GetFixedDocument writes.
			int i = 1;

			foreach (Page page in _pages)
			{
				p.AddItem("Documents/1/Pages/_rels/" + i + ".fpage.rels", GetPageRelations(page, i));

				page.FixContent();
				p.AddItem("Documents/1/Pages/" + i + ".fpage", page.Stream);
				page.Cleanup();
				i++;
			}

			p.Seal();

			stream.Write(ms.ToArray(), 0, (int)ms.Length);
			// Once these fields are nulled, any later call to Generate or to the resource methods
			// fails on them.
			_fonts = null;
			_images = null;
			_fontHash = null;
			_imageHash = null;
			_targetHash = null;
			_info = null;
			_pages = null;
			_bookmarks = null;
		}

		/// <summary>
		/// Root relationships: rId1 points to the document sequence and rId2 to the core properties
		/// part.
		/// </summary>
		private MemoryStream GetPackageRelations()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartDocument();
			w.StartElement("Relationships");
			w.SetAttribute("xmlns", "http://schemas.openxmlformats.org/package/2006/relationships");
			w.StartElement("Relationship");
			w.SetAttribute("Id", "rId1");
			w.SetAttribute("Type", "http://schemas.microsoft.com/xps/2005/06/fixedrepresentation");
			w.SetAttribute("Target", "FixedDocumentSequence.fdseq");
			w.EndElement();
			w.StartElement("Relationship");
			w.SetAttribute("Id", "rId2");
			w.SetAttribute("Type", "http://schemas.openxmlformats.org/package/2006/relationships/metadata/core-properties");
			w.SetAttribute("Target", "docProps/core.xml");
			w.EndElement();
			w.EndElement();
			w.EndDocument();
			w.Flush();

			return w.Stream;
		}

		/// <summary>
		/// Writes each string field only when it is non-empty; the created date is always written.
		/// </summary>
		private MemoryStream GetCoreProperties()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartDocument();
			w.StartElement("cp:coreProperties");
			w.SetAttribute("xmlns:cp", "http://schemas.openxmlformats.org/package/2006/metadata/core-properties");
			w.SetAttribute("xmlns:dc", "http://purl.org/dc/elements/1.1/");
			w.SetAttribute("xmlns:dcterms", "http://purl.org/dc/terms/");
			w.SetAttribute("xmlns:dcmitype", "http://purl.org/dc/dcmitype/");
			w.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
			if (!string.IsNullOrEmpty(_info.Category))
			{
				w.StartElement("cp:category");
				w.WriteContent(_info.Category);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Creator))
			{
				w.StartElement("dc:creator");
				w.WriteContent(_info.Creator);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Title))
			{
				w.StartElement("dc:title");
				w.WriteContent(_info.Title);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Subject))
			{
				w.StartElement("dc:subject");
				w.WriteContent(_info.Subject);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Description))
			{
				w.StartElement("dc:description");
				w.WriteContent(_info.Description);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Keywords))
			{
				w.StartElement("cp:keywords");
				w.WriteContent(_info.Keywords);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Language))
			{
				w.StartElement("dc:language");
				w.WriteContent(_info.Language);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Status))
			{
				w.StartElement("cp:contentStatus");
				w.WriteContent(_info.Status);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Content))
			{
				w.StartElement("cp:contentType");
				w.WriteContent(_info.Content);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Version))
			{
				w.StartElement("cp:version");
				w.WriteContent(_info.Version);
				w.EndElement();
			}
			if (!string.IsNullOrEmpty(_info.Identifier))
			{
				w.StartElement("dc:identifier");
				w.WriteContent(_info.Identifier);
				w.EndElement();
			}
			w.StartElement("dcterms:created");
			w.SetAttribute("xsi:type", "dcterms:W3CDTF");
			w.WriteContent(_info.Created);
			w.EndElement();
			// A Modified value equal to or earlier than Created is left out.
			if (_info.Modified.CompareTo(_info.Created) > 0)
			{
				w.StartElement("dcterms:modified");
				w.SetAttribute("xsi:type", "dcterms:W3CDTF");
				w.WriteContent(_info.Modified);
				w.EndElement();
			}
			w.EndElement();
			w.EndDocument();
			w.Flush();

			return w.Stream;
		}

		/// <summary>
		/// Written without an XML declaration. Each Info.Properties entry becomes one Property
		/// element with Name and Value attributes, in dictionary enumeration order.
		/// </summary>
		private MemoryStream GetCustomProperties()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.WriteComment(" Created with Obmevel Report Writer 10.1.157 ");
			w.StartElement("CustomProperties");
			foreach (KeyValuePair<string, string> p in _info.Properties)
			{
				w.StartElement("Property");
				w.SetAttribute("Name", p.Key);
				w.SetAttribute("Value", p.Value);
				w.EndElement();
			}
			w.EndElement();
			w.Flush();

			return w.Stream;
		}

		/// <summary>
		/// Maps every extension used by parts of this package to a content type. core.xml needs an
		/// Override because its .xml extension would otherwise get the generic application/xml
		/// default.
		/// </summary>
		private MemoryStream GetContentTypes()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartDocument();
			w.StartElement("Types");
			w.SetAttribute("xmlns", "http://schemas.openxmlformats.org/package/2006/content-types");
			w.StartElement("Default");
			w.SetAttribute("Extension", "xml");
			w.SetAttribute("ContentType", "application/xml");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "rels");
			w.SetAttribute("ContentType", "application/vnd.openxmlformats-package.relationships+xml");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "fdseq");
			w.SetAttribute("ContentType", "application/vnd.ms-package.xps-fixeddocumentsequence+xml");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "fdoc");
			w.SetAttribute("ContentType", "application/vnd.ms-package.xps-fixeddocument+xml");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "fpage");
			w.SetAttribute("ContentType", "application/vnd.ms-package.xps-fixedpage+xml");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "png");
			w.SetAttribute("ContentType", "image/png");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "jpg");
			w.SetAttribute("ContentType", "image/jpeg");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "ttf");
			w.SetAttribute("ContentType", "application/vnd.ms-opentype");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "odttf");
			w.SetAttribute("ContentType", "application/vnd.ms-package.obfuscated-opentype");
			w.EndElement();
			w.StartElement("Default");
			w.SetAttribute("Extension", "struct");
			w.SetAttribute("ContentType", "application/vnd.ms-package.xps-documentstructure+xml");
			w.EndElement();
			w.StartElement("Override");
			w.SetAttribute("PartName", "/docProps/core.xml");
			w.SetAttribute("ContentType", "application/vnd.openxmlformats-package.core-properties+xml");
			w.EndElement();
			w.EndElement();
			w.EndDocument();
			w.Flush();

			return w.Stream;
		}

		/// <summary>
		/// Points at a single fixed document; every part path in this class assumes that document
		/// lives under Documents/1.
		/// </summary>
		private MemoryStream GetFixedDocumentSequence()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartElement("FixedDocumentSequence");
			w.SetAttribute("xmlns", "http://schemas.microsoft.com/xps/2005/06");
			w.StartElement("DocumentReference");
			w.SetAttribute("Source", "/Documents/1/FixedDocument.fdoc");
			w.EndElement();
			w.EndElement();
			w.Flush();

			return w.Stream;
		}

		private MemoryStream GetDocumentRelations()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartDocument();
			w.StartElement("Relationships");
			w.SetAttribute("xmlns", "http://schemas.openxmlformats.org/package/2006/relationships");
			if (_bookmarks.Content.Count > 0)
			{
				w.StartElement("Relationship");
				w.SetAttribute("Id", "rId1");
				w.SetAttribute("Type", "http://schemas.microsoft.com/xps/2005/06/documentstructure");
				w.SetAttribute("Target", "Structure/DocumentStructure.struct");
				w.EndElement();
			}
			w.EndElement();
			w.EndDocument();
			w.Flush();

			return w.Stream;
		}

		/// <summary>
		/// Lists each page part in order. A page with registered targets also lists their names, so
		/// outline entries can address them as FixedDocument.fdoc#TargetN.
		/// </summary>
		private MemoryStream GetFixedDocument()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartElement("FixedDocument");
			w.SetAttribute("xmlns", "http://schemas.microsoft.com/xps/2005/06");

			int i = 1;

			foreach (Page page in _pages)
			{
				w.StartElement("PageContent");
				w.SetAttribute("Source", "Pages/" + i + ".fpage");
				if (page.Targets.Count > 0)
				{
					w.StartElement("PageContent.LinkTargets");
					foreach (Target target in page.Targets)
					{
						w.StartElement("LinkTarget");
						w.SetAttribute("Name", target.ResourceName());
						w.EndElement();
					}
					w.EndElement();
				}
				w.EndElement();
				i++;
			}
			w.EndElement();
			w.Flush();

			return w.Stream;
		}

		private MemoryStream GetDocumentStructure()
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartDocument();
			w.StartElement("DocumentStructure");
			w.SetAttribute("xmlns", "http://schemas.microsoft.com/xps/2005/06/documentstructure");
			w.StartElement("DocumentStructure.Outline");
			w.StartElement("DocumentOutline");
			w.SetAttribute("xml:lang", "en-US");
			WriteBookmarks(w, _bookmarks.Content, 1);
			w.EndElement();
			w.EndElement();
			w.EndElement();
			w.EndDocument();
			w.Flush();

			return w.Stream;
		}

		/// <summary>
		/// Writes the tree depth-first as flat sibling OutlineEntry elements and encodes depth only
		/// in OutlineLevel. A top-level A with child B and sibling C comes out as A at level 1, B
		/// at level 2 and C at level 1. The target path is relative to the Structure folder.
		/// </summary>
		private void WriteBookmarks(Writer writer, BookmarkCollection bookmarks, int level)
		{
			foreach (Bookmark b in bookmarks)
			{
				writer.StartElement("OutlineEntry");
				writer.SetAttribute("OutlineLevel", level);
				writer.SetAttribute("Description", b.Title);
				writer.SetAttribute("OutlineTarget", "../FixedDocument.fdoc#" + b.Target.ResourceName());
				writer.EndElement();
				if (b.Content.Count > 0)
					WriteBookmarks(writer, b.Content, level + 1);
			}
		}

		/// <summary>
		/// Each font and image used on the page becomes a required-resource relationship whose Id
		/// is the resource's RelationId. Its Target is the relative resource path, resolved from
		/// the Pages folder.
		/// </summary>
		private MemoryStream GetPageRelations(Page page, int pageNo)
		{
			MemoryStream ms = new MemoryStream();
			Writer w = new Writer(ms);

			w.StartDocument();
			w.StartElement("Relationships");
			w.SetAttribute("xmlns", "http://schemas.openxmlformats.org/package/2006/relationships");
			foreach (Font font in page.Fonts)
			{
				w.StartElement("Relationship");
				w.SetAttribute("Id", font.RelationId());
				w.SetAttribute("Type", "http://schemas.microsoft.com/xps/2005/06/required-resource");
				w.SetAttribute("Target", font.ResourceName(true));
				w.EndElement();
			}
			foreach (Image image in page.Images)
			{
				w.StartElement("Relationship");
				w.SetAttribute("Id", image.RelationId());
				w.SetAttribute("Type", "http://schemas.microsoft.com/xps/2005/06/required-resource");
				w.SetAttribute("Target", image.ResourceName(true));
				w.EndElement();
			}
			w.EndElement();
			w.EndDocument();
			w.Flush();

			return w.Stream;
		}
		#endregion
	}
}
