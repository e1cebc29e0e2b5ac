/*
 * Builds a Report, or adds to one, from XML read forward-only through an XmlTextReader. Read
 * clears all the per-document lookup tables, then hands each Report or Fragment element to a
 * loader. Each container loader loops on Next, maps element names to small ids through a symbol
 * table, and calls a child loader per element; it returns on an end tag whose id is 1. Resources,
 * colors, pens, brushes, fonts and styles are stored by Id so that later elements can refer to
 * them with a '#' prefix, which means definitions must come before their uses in the document.
 * Fonts and inline styles are cached by key so that equal definitions share one instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Graphics.Codecs;
using Obmevel.Compression.Flate.Inflater;
using Obmevel.Report.Fonts.TrueType;
using Obmevel.Report.Text;

namespace Obmevel.Report.IO.XML
{
	internal partial class Reader
	{
		public Reader(Report report)
		{
			_report = report; 
			// The inflater is created once per Reader and reused for every compressed attachment
			// and resource payload.
			_flateCompressor = new Compression.Flate.Inflater.Engine();
		}

		/// <summary>
		/// Chains to the first constructor so that the inflater is created here as well.
		/// </summary>
		public Reader(Report report, Container container) : this(report)
		{
			_container = container;
		}

		public void Read(XmlTextReader reader)
		{
			_reader = reader; 

			// Every table is recreated on each Read, so an Id from an earlier document can never
			// resolve in a later one; 25 is only the initial capacity.
			_resources = new Dictionary<string,byte[]>(25);
			_linkedColors = new Dictionary<string,Color>(25);
			_linkedPens = new Dictionary<string,Pen>(25);
			_linkedBrushes = new Dictionary<string,Brush>(25);
			_linkedFonts = new Dictionary<string,Font>(25);
			_inlineStyles = new Dictionary<Style.ShortHashKey,Style>(25);
			_fonts = new Dictionary<Font.HashKey,Font>(25);
			_brushes = new Dictionary<Color,Brush>(25);
			_pens = new Dictionary<Pen.HashKey,Pen>(25);
			_images = new Dictionary<Image.HashKey,Image>(25);
			_metafiles = new Dictionary<string,Metafile>(25);
			_containers = new Dictionary<string,IContainer>(25);
			_styles = new Dictionary<string,Style>(25);
			_textPatterns = new Dictionary<string,Text.Pattern>(25);
			_tablePatterns = new Dictionary<string,Table.Pattern>(25);
			_gridPatterns = new Dictionary<string,Grid.Pattern>(25);
			_flowPatterns = new Dictionary<string,Flow.Pattern>(25);
			_listPatterns = new Dictionary<string,List.Pattern>(25);
			_treePatterns = new Dictionary<string,Tree.Pattern>(25);

			// Both names are checked on every node, so one stream can hold a Report, a Fragment or
			// both, and reading continues until Next returns false.
			while( Next() )
			{
				if( _reader.Name == "Report" )
					LoadReport(); 
				if( _reader.Name == "Fragment" )
					LoadFragment(); 
			}
		}

		#region Loaders
		private void LoadReport()
		{
			// A self-closing element has no end tag, so looping here would consume the following
			// siblings instead of stopping.
			if( _reader.IsEmptyElement )
				return; 
			while( Next() )
			{
				// Nodes whose names are not in the table are skipped, so unknown elements and
				// their contents are passed over without error.
				if( !_reportSymbols.ContainsKey(_reader.Name) )
					continue;
				// Ids 2 to 13 pick a section loader; each section is read as it is met, so colors,
				// pens and brushes must appear before the styles and sections that reference them.
				short id = _reportSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						switch( id )
						{
							case 2 :
								LoadInfo(_report.Info);
								break;
							case 3 :
								LoadPreferences(_report.Preferences);
								break;
							case 4 :
								LoadAttachments();
								break;
							case 5 :
								LoadResources();
								break;
							case 6 :
								LoadColors();
								break;
							case 7 :
								LoadPens();
								break;
							case 8 :
								LoadBrushes();
								break;
							case 9 :
								LoadFonts();
								break;
							case 10 :
								LoadStyles();
								break;
							case 11 :
								LoadPatterns();
								break;
							case 12 :
								LoadBookmarks();
								break;
							case 13 :
								LoadSections();
								break;
						}
						break;

					case XmlNodeType.EndElement:
						// Id 1 is taken as the closing tag of the report itself; end tags with
						// other ids are ignored.
						if( id == 1 )
							return;
						break;
				}
			}
		}

		/// <summary>
		/// Accepts a smaller set of sections than LoadReport: there are no info, preferences,
		/// attachments, bookmarks or sections, but there is a body.
		/// </summary>
		private void LoadFragment()
		{
			if( _reader.IsEmptyElement )
				return; 
			while( Next() )
			{
				if( !_fragmentSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _fragmentSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						switch( id )
						{
							case 2 :
								LoadResources();
								break;
							case 3 :
								LoadColors();
								break;
							case 4 :
								LoadPens();
								break;
							case 5 :
								LoadBrushes();
								break;
							case 6 :
								LoadFonts();
								break;
							case 7 :
								LoadStyles();
								break;
							case 8 :
								LoadPatterns();
								break;
							case 9 :
								LoadBody();
								break;
						}
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		private void LoadInfo(IInfo info)
		{
			// Attributes belong to the start tag, so they are read before the empty-element check.
			// Each call passes the current value as its default, which means a missing attribute
			// leaves that property unchanged.
			info.Title = GetAttribute("Title", info.Title);
			info.Subject = GetAttribute("Subject", info.Subject);
			info.Author = GetAttribute("Author", info.Author);
			info.Manager = GetAttribute("Manager", info.Manager);
			info.Company = GetAttribute("Company", info.Company);
			info.Creator = GetAttribute("Creator", info.Creator);
			info.Copyright = GetAttribute("Copyright", info.Copyright);
			info.Category = GetAttribute("Category", info.Category);
			info.Keywords = GetAttribute("Keywords", info.Keywords);
			info.Comments = GetAttribute("Comments", info.Comments);
			info.Created = GetAttribute("Created", info.Created);
			info.Modified = GetAttribute("Modified", info.Modified);
			
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_infoSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _infoSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadInfoProperty(info);
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		private void LoadInfoProperty(IInfo info)
		{
			// A missing Name or Value becomes an empty string, and the property is added anyway.
			string name = GetAttribute("Name", String.Empty);
			string value = GetAttribute("Value", String.Empty);
			info.AddProperty(name, value);
		}

		/// <summary>
		/// The nested loaders are overloads chosen by the static type of the PDF, XPS or Printing
		/// preferences object passed in.
		/// </summary>
		private void LoadPreferences(Preferences.IPreferences preferences)
		{
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_preferencesSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _preferencesSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						switch( id )
						{
							case 2 :
								LoadPreferences(preferences.PDF);
								break;
							case 3 :
								LoadPreferences(preferences.XPS);
								break;
							case 4 :
								LoadPreferences(preferences.Printing);
								break;
						}
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		private void LoadPreferences(Preferences.PDF.IPreferences preferences)
		{
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_pdfSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _pdfSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						switch( id )
						{
							case 2 :
								LoadInfo(preferences.Info);
								break;
							case 3 :
								LoadViewer(preferences.Viewer);
								break;
							case 4 :
								LoadEncryptor(preferences.Encryptor);
								break;
						}
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		private void LoadInfo(Preferences.PDF.IInfo info)
		{
			// Unlike ShowCreator, a missing AuthorType resets to "Author" rather than keeping the
			// current value; Enum.Parse throws if the text is not a member name.
			info.AuthorType = (Preferences.PDF.AuthorType) Enum.Parse(typeof(Preferences.PDF.AuthorType),GetAttribute("AuthorType","Author"));
			info.ShowCreator = GetAttribute("ShowCreator",info.ShowCreator);
		}

		private void LoadViewer(Preferences.PDF.IViewer viewer)
		{
			viewer.HideToolbar = GetAttribute("HideToolbar",viewer.HideToolbar);
			viewer.HideMenubar = GetAttribute("HideMenubar",viewer.HideMenubar);
			viewer.HideWindowUI = GetAttribute("HideWindowUI",viewer.HideWindowUI);
			viewer.FitWindow = GetAttribute("FitWindow",viewer.FitWindow);
			viewer.CenterWindow = GetAttribute("CenterWindow",viewer.CenterWindow);
		}

		private void LoadEncryptor(Preferences.PDF.IEncryptor encryptor)
		{
			// Cipher is parsed from the start tag before the empty-element check; a missing
			// attribute becomes "Default".
			encryptor.Cipher = (Preferences.PDF.Cipher) Enum.Parse(typeof(Preferences.PDF.Cipher),GetAttribute("Cipher","Default"));
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_encryptorSymbols.ContainsKey(_reader.Name) )
					continue; 
				short id = _encryptorSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						switch( id )
						{
							case 2 :
								LoadPassword(encryptor.Password);
								break;
							case 3 :
								LoadPermissions(encryptor.Permissions);
								break;
						}
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		private void LoadPassword(Preferences.PDF.IPassword password)
		{
			password.Owner = GetAttribute("Owner",password.Owner);
			password.User = GetAttribute("User",password.User);
		}

		private void LoadPermissions(Preferences.PDF.IPermissions permissions)
		{
			permissions.Add = GetAttribute("Add",permissions.Add);
			permissions.Copy = GetAttribute("Copy",permissions.Copy);
			permissions.Modify = GetAttribute("Modify",permissions.Modify);
			permissions.Print = GetAttribute("Print",permissions.Print);
		}

		private void LoadPreferences(Preferences.XPS.IPreferences preferences)
		{
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_xpsSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _xpsSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadInfo(preferences.Info);
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		private void LoadInfo(Preferences.XPS.IInfo info)
		{
			info.CreatorType = (Preferences.XPS.CreatorType) Enum.Parse(typeof(Preferences.XPS.CreatorType),GetAttribute("CreatorType","Creator"));
		}

		private void LoadPreferences(Preferences.Printing.IPreferences preferences)
		{
			// Printing preferences come only from attributes. The enums use "Default" when the
			// attribute is missing, and FitToMargins keeps its current value.
			preferences.PaperSize = (Preferences.Printing.PaperSize) Enum.Parse(typeof(Preferences.Printing.PaperSize),GetAttribute("PaperSize","Default"));
			preferences.PaperOrientation = (Preferences.Printing.PaperOrientation) Enum.Parse(typeof(Preferences.Printing.PaperOrientation),GetAttribute("PaperOrientation","Default"));
			preferences.FitToMargins = GetAttribute("FitToMargins",preferences.FitToMargins);
		}

		private void LoadAttachments()
		{
			if( _reader.IsEmptyElement )
				return; 
			while( Next() )
			{
				if( !_attachmentsSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _attachmentsSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadAttachment();
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )  
							return;
						break;
				}
			}
		}

		/// <summary>
		/// An attachment written as a self-closing element attaches nothing. A missing Name,
		/// MimeType or Description is passed on as null.
		/// </summary>
		private void LoadAttachment()
		{
			if( _reader.IsEmptyElement )
				return; 
			string name = GetAttribute("Name",(string) null);
			string mimeType = GetAttribute("MimeType",(string) null);
			string description = GetAttribute("Description",(string) null);
			
			MemoryStream ms = new MemoryStream();
			byte[] buffer = new byte[100000];
			// ReadBase64 is called repeatedly into a 100000-byte buffer while the reader is on an
			// Attachment node, and the decoded chunks are appended in order.
			while( !_reader.EOF && _reader.Name == "Attachment" )
			{
				int read = _reader.ReadBase64(buffer,0,buffer.Length);
				if( read > 0 )
					ms.Write(buffer,0,read);
			}
			// The stream is rewound so the inflater reads from the start; the whole decoded
			// payload is then inflated before it is attached.
			ms.Position = 0;
			ms = _flateCompressor.Inflate(ms); 
			_report.AttachFile(ms,name,mimeType,description);
		}

		private void LoadResources()
		{
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_resourcesSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _resourcesSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						switch( id )
						{
							case 2 :
								LoadResource(ResourceType.Font);
								break;
							case 3 :
								LoadResource(ResourceType.Image);
								break;
							case 4 :
								LoadResource(ResourceType.Metafile);
								break;
						}
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		/// <summary>
		/// The empty-element return comes before the Id check, so a self-closing resource is
		/// skipped even when its Id is missing or a duplicate.
		/// </summary>
		private void LoadResource(ResourceType type)
		{
			if( _reader.IsEmptyElement )
				return;
			string id = GetAttribute("Id",(string) null);
			// A missing, empty or repeated Id throws ArgumentException, because later '#id'
			// references must resolve to exactly one payload.
			if( String.IsNullOrEmpty(id) || _resources.ContainsKey(id) )
				throw new ArgumentException("Id");
			MemoryStream ms = new MemoryStream();
			byte[] buffer = new byte[100000];
			// The element name is matched against the enum name, for example ResourceType.Metafile
			// against "Metafile".
			string tag = type.ToString();
			while( !_reader.EOF && _reader.Name == tag )
			{
				int read = _reader.ReadBase64(buffer,0,buffer.Length);
				if( read > 0 )
					ms.Write(buffer,0,read);
			}
			// Image payloads are stored exactly as decoded from base64; font and metafile payloads
			// are inflated first.
			if( type != ResourceType.Image )
			{
				ms.Position = 0;
				ms = _flateCompressor.Inflate(ms); 
			}
			_resources.Add(id,ms.ToArray());
		}

		private void LoadColors()
		{
			if( _reader.IsEmptyElement )
				return; 
			while( Next() )
			{
				if( !_colorsSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _colorsSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadColor();
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		/// <summary>
		/// Colors have no children, so only attributes are read. A missing Value becomes
		/// Colors.Black, while a missing or repeated Id throws.
		/// </summary>
		private void LoadColor()
		{
			string id = GetAttribute("Id",(string) null);
			if( String.IsNullOrEmpty(id) || _linkedColors.ContainsKey(id) )
				throw new ArgumentException("Id");
			Color color = GetAttribute("Value",Colors.Black);
			_linkedColors.Add(id,color);
		}

		private void LoadPens()
		{
			if( _reader.IsEmptyElement )
				return; 
			while( Next() )
			{
				if( !_pensSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _pensSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadPen();
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		/// <summary>
		/// Pen properties are gathered under the "Pen." prefix from unprefixed attributes and then
		/// built. If GetPen returns null, no entry is added, and a later '#id' to this pen will not
		/// resolve.
		/// </summary>
		private void LoadPen()
		{
			string id = GetAttribute("Id",(string) null);
			if( String.IsNullOrEmpty(id) || _linkedPens.ContainsKey(id) )
				throw new ArgumentException("Id");
			PropertyCollection properties = new PropertyCollection();
			LoadPen("Pen","",properties);
			Pen pen = GetPen("Pen",properties);
			if( pen != null )
				_linkedPens.Add(id,pen);
		}

		private void LoadBrushes()
		{
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_brushesSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _brushesSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadBrush();
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		/// <summary>
		/// Works like LoadPen, collecting properties under the "Brush." prefix.
		/// </summary>
		private void LoadBrush()
		{
			string id = GetAttribute("Id",(string) null);
			if( String.IsNullOrEmpty(id) || _linkedBrushes.ContainsKey(id) )
				throw new ArgumentException("Id");
			PropertyCollection properties = new PropertyCollection();
			LoadBrush("Brush","",properties);
			Brush brush = GetBrush("Brush",properties);
			if( brush != null )
				_linkedBrushes.Add(id,brush);
		}

		private void LoadFonts()
		{
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_fontsSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _fontsSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadFont();
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		/// <summary>
		/// Works like LoadPen, collecting properties under the "Font." prefix; GetFont here may
		/// return an already cached Font for the same name, size and style.
		/// </summary>
		private void LoadFont()
		{
			string id = GetAttribute("Id",(string) null);
			if( String.IsNullOrEmpty(id) || _linkedFonts.ContainsKey(id) )
				throw new ArgumentException("Id");
			PropertyCollection properties = new PropertyCollection();
			LoadFont("Font","",properties);
			Font font = GetFont("Font",properties);
			if( font != null )
				_linkedFonts.Add(id,font);
		}
		
		private void LoadStyles()
		{
			if( _reader.IsEmptyElement )
				return;
			while( Next() )
			{
				if( !_stylesSymbols.ContainsKey(_reader.Name) )
					continue;
				short id = _stylesSymbols[_reader.Name];
				switch( _reader.NodeType )
				{
					case XmlNodeType.Element:
						if( id == 2 )
							LoadStyle();
						break;

					case XmlNodeType.EndElement:
						if( id == 1 )
							return;
						break;
				}
			}
		}

		/// <summary>
		/// A style's properties are built in layers, with each later layer overriding the earlier
		/// one: shorthand attributes such as Font="Arial 10 Bold", then dotted attributes such as
		/// Font.Name, then Font, Brush and Highlight child elements. Only after that is the Style
		/// built.
		/// </summary>
		private void LoadStyle()
		{
			string id = GetAttribute("Id",(string) null);
			if( String.IsNullOrEmpty(id) || _styles.ContainsKey(id) )
				throw new ArgumentException("Id");

			PropertyCollection properties = new PropertyCollection();
			// Spacing values are staged in the property bag with a default of 0 and copied onto
			// the style at the end.
			properties.SetValue("CharSpacing",GetAttribute("CharSpacing",0f));
			properties.SetValue("WordSpacing",GetAttribute("WordSpacing",0f));

			// Shorthand first, then the dotted form. The dotted read is skipped when the shorthand
			// already linked a '#id' font, because LoadFont does nothing once "Font.Id" is set.
			LoadFont("Font",properties,Obmevel.Utils.Converter.Split(GetAttribute("Font",(string) null)));
			LoadFont("Font","Font",properties);
			LoadBrush("Brush",properties,Obmevel.Utils.Converter.Split(GetAttribute("Brush",(string) null)));
			LoadBrush("Brush","Brush",properties);
			LoadBrush("Highlight",properties,Obmevel.Utils.Converter.Split(GetAttribute("Highlight",(string) null)));
			LoadBrush("Highlight","Highlight",properties);

			if( !_reader.IsEmptyElement )
			{
				bool process = true;
				while( process )
				{
					// If the stream ends before the style's end tag, the method returns here and
					// the style is never added.
					if( !Next() )
						return; 
					if( !_styleSymbols.ContainsKey(_reader.Name) )
						continue;
					short i = _styleSymbols[_reader.Name];
					switch( _reader.NodeType )
					{
						case XmlNodeType.Element:
							switch( i )
							{
								case 2 :
									LoadFont("Font","",properties);
									break;
								case 3 :
									LoadBrush("Brush","",properties);
									break;
								case 4 :
									LoadBrush("Highlight","",properties);
									break;
							}
							break;

						case XmlNodeType.EndElement:
							if( i == 1 )
								process = false;
							break;
					}
				}
			}

			// With no font data at all, GetFont falls back to Arial at size 12; a brush that
			// resolves to null becomes black.
			Font font = GetFont("Font",properties);
			Brush brush = GetBrush("Brush",properties);
			if( brush == null )
				brush = Brushes.Black;

			Style style = new Style(font,brush);
			// These checks run in order, so the last true flag wins; for example, Subscript and
			// SmallCaps both set gives SmallCaps. These flags never enter FontStyle in GetFont.
			if( properties.GetValue("Font.Subscript",false) )
				style.FontVariant = FontVariant.Subscript;
			if( properties.GetValue("Font.Superscript",false) )
				style.FontVariant = FontVariant.Superscript;
			if( properties.GetValue("Font.AllCaps",false) )
				style.FontVariant = FontVariant.AllCaps;
			if( properties.GetValue("Font.SmallCaps",false) )
				style.FontVariant = FontVariant.SmallCaps;
			style.Highlight = GetBrush("Highlight",properties);
			style.CharSpacing = properties.GetValue("CharSpacing",0f);
			style.WordSpacing = properties.GetValue("WordSpacing",0f);
			_styles.Add(id,style);
		}

		/// <summary>
		/// A null or unknown id returns the shared default text style instead of throwing.
		/// </summary>
		private Style GetStyle(string id)
		{
			if( id != null && _styles.ContainsKey(id) )
				return _styles[id];
			return Text.Text.DefaultStyle;
		}

		/// <summary>
		/// Inline styles are cached by font and brush, so runs with the same pair share one Style
		/// instance.
		/// </summary>
		private Style GetStyle(Font font, Brush brush)
		{
			Style.ShortHashKey key = new Style.ShortHashKey(font,brush);
			if( _inlineStyles.ContainsKey(key) )
			{
				return _inlineStyles[key];
			}
			Style style = new Style(font,brush);
			_inlineStyles.Add(key,style);
			return style;
		}

		/// <summary>
		/// Parses the shorthand font tokens. Token 0 is a name or a '#id'; token 1 is a size
		/// converted to points; later tokens become true flags. For example, "Arial 10 Bold Italic"
		/// sets Name=Arial, Size to the points value of "10", Bold=true and Italic=true.
		/// </summary>
		private void LoadFont(string category, PropertyCollection properties, string[] values)
		{
			if( values == null )
				return; 
			int count = values.Length; 
			if( count == 0 )
				return; 
			category += ".";
			string name = values[0]; 
			// A '#' token whose id is not a linked font falls through, and the whole token, '#'
			// included, is stored as the font name.
			if( name[0] == '#' )
			{
				string id = name.Substring(1);
				if( _linkedFonts.ContainsKey(id) )
				{
					properties.SetValue(category + "Id",id);
					return;
				}
			}
			properties.SetValue(category + "Name",name);
			if( count == 1 )
				return; 
			properties.SetValue(category + "Size",Obmevel.Utils.Converter.ToPoints(values[1]));
			for( int i = 2 ; i < count ; i++ )
			{
				properties.SetValue(category + values[i],true);
			}
		}

		/// <summary>
		/// Reads dotted attributes such as path + ".Name" into category + "Name". When an Id is
		/// already set, this whole step is skipped so that a linked font is not mixed with inline
		/// settings.
		/// </summary>
		private void LoadFont(string category, string path, PropertyCollection properties)
		{
			category += ".";

			if( !properties.ContainsKey(category + "Id") )
			{
				if( path != "" )
					path += "."; 
				// The first character of Reference is dropped, which is the '#' by convention. An
				// unknown id sets nothing and also skips every other font attribute.
				string id = GetAttribute(path + "Reference",(string) null);
				if( id != null )
				{
					id = id.Substring(1);
					if( _linkedFonts.ContainsKey(id) )
						properties.SetValue(category + "Id",id);
				}
				else
				{
					// Style tokens are applied first, so the explicit Bold, Italic and similar
					// attributes below can still override them. Each attribute defaults to the
					// value already in the bag, or to Arial, 12 or false, so every key ends up
					// set.
					LoadFontStyle(category,properties,Obmevel.Utils.Converter.Split(GetAttribute(path + "Style",(string) null)));
					properties.SetValue(category + "Source",GetAttribute(path + "Source",properties.GetValue(category + "Source",(string) null)));
					properties.SetValue(category + "Name",GetAttribute(path + "Name",properties.GetValue(category + "Name","Arial")));
					properties.SetValue(category + "Size",GetAttribute(path + "Size",properties.GetValue(category + "Size",12f)));
					properties.SetValue(category + "Bold",GetAttribute(path + "Bold",properties.GetValue(category + "Bold",false)));
					properties.SetValue(category + "Italic",GetAttribute(path + "Italic",properties.GetValue(category + "Italic",false)));
					properties.SetValue(category + "Strikeout",GetAttribute(path + "Strikeout",properties.GetValue(category + "Strikeout",false)));
					properties.SetValue(category + "DoubleStrikeout",GetAttribute(path + "DoubleStrikeout",properties.GetValue(category + "DoubleStrikeout",false)));
					properties.SetValue(category + "Underline",GetAttribute(path + "Underline",properties.GetValue(category + "Underline",false)));
					properties.SetValue(category + "DoubleUnderline",GetAttribute(path + "DoubleUnderline",properties.GetValue(category + "DoubleUnderline",false)));
					properties.SetValue(category + "Subscript",GetAttribute(path + "Subscript",properties.GetValue(category + "Subscript",false)));
					properties.SetValue(category + "Superscript",GetAttribute(path + "Superscript",properties.GetValue(category + "Superscript",false)));
					properties.SetValue(category + "AllCaps",GetAttribute(path + "AllCaps",properties.GetValue(category + "AllCaps",false)));
					properties.SetValue(category + "SmallCaps",GetAttribute(path + "SmallCaps",properties.GetValue(category + "SmallCaps",false)));
					// Embed and Subset are written only when present, because GetFont uses the
					// presence of the key to tell "unspecified" from false.
					if( ContainsAttribute(path + "Embed") )
						properties.SetValue(category + "Embed",GetAttribute(path + "Embed",properties.GetValue(category + "Embed",false)));
					if( ContainsAttribute(path + "Subset") )
						properties.SetValue(category + "Subset",GetAttribute(path + "Subset",properties.GetValue(category + "Subset",false)));
				}
			}
		}

		/// <summary>
		/// Each token becomes a true flag under the category; for example, "Bold Underline" sets
		/// Font.Bold and Font.Underline.
		/// </summary>
		private void LoadFontStyle(string category, PropertyCollection properties, string[] values)
		{
			if( values == null )
				return; 
			foreach( string value in values )
			{
				properties.SetValue(category + value,true);
			}
		}

		private Font GetFont(string category, PropertyCollection properties)
		{
			category += ".";

			// A linked id returns the shared linked Font unchanged, ignoring any other keys in the
			// bag.
			if( properties.ContainsKey(category + "Id") )
			{
				string linkId = properties.GetValue(category + "Id",(string) null);
				return _linkedFonts[linkId];
			}
			string fontSource = properties.GetValue(category + "Source",(string) null);
			string fontName = properties.GetValue(category + "Name","Arial");
			float fontSize = properties.GetValue(category + "Size",12f);
			FontStyle fontStyle = FontStyle.Regular;
			// Only these six flags are combined into FontStyle; Subscript, Superscript, AllCaps
			// and SmallCaps are left for the Style to apply.
			if( properties.GetValue(category + "Bold",false) )
				fontStyle |= FontStyle.Bold;
			if( properties.GetValue(category + "Italic",false) )
				fontStyle |= FontStyle.Italic;
			if( properties.GetValue(category + "Strikeout",false) )
				fontStyle |= FontStyle.Strikeout;
			if( properties.GetValue(category + "DoubleStrikeout",false) )
				fontStyle |= FontStyle.DoubleStrikeout;
			if( properties.GetValue(category + "Underline",false) )
				fontStyle |= FontStyle.Underline;
			if( properties.GetValue(category + "DoubleUnderline",false) )
				fontStyle |= FontStyle.DoubleUnderline;
			Font font = GetFont(fontName,fontSize,fontStyle,fontSource);
			// Embed and Subset are set on the Font that is returned. Because that instance may
			// come from the cache, the change is seen by every user with the same name, size and
			// style.
			if( properties.ContainsKey(category + "Embed") )
				font.Preferences.Embed = properties.GetValue(category + "Embed",false);
			if( properties.ContainsKey(category + "Subset") )
				font.Preferences.Subset = properties.GetValue(category + "Subset",false);
			return font;
		}

		private Font GetFont(string name, float size, FontStyle style, string source)
		{
			// The source is not part of the key, so for a given name, size and style the first
			// source seen is used for every later request.
			Font.HashKey key = new Font.HashKey(name,size,style);
			if( _fonts.ContainsKey(key) )
			{
				return _fonts[key];
			}
			Font font;
			if( source != null )
			{
				// A "#id" source takes bytes from the resources loaded earlier; the dictionary
				// indexer throws KeyNotFoundException if that id was never loaded.
				if( source[0] == '#' )
				{
					font = new Font(name,size,style,_resources[source.Substring(1)]);
				}
				else
				{
					// "Loader:" is seven characters, so the text after it is passed to the
					// report's FontLoader. This branch does not pass the name, size or style
					// arguments to the loader.
					if( _report.FontLoader != null && source.StartsWith("Loader:"))
					{
						font = _report.FontLoader.Load(source.Substring(7));
					}
					else
					{
						// A plain source is treated as a path and goes through the report's
						// PathResolver when one is set, or is used as given otherwise.
						if( _report.PathResolver != null )
							font = new Font(name,size,style,_report.PathResolver.Resolve(source));
						else
							font = new Font(name,size,style,source);
					}
					
				}
			}
			else
			{
				font = new Font(name,size,style);
			}
			_fonts.Add(key,font);
			return font;
		}

		/// <summary>
		/// Chooses the brush kind by token count. One token gives a solid color or a '#id' link.
		/// Two give a linear gradient from start to end. Three give a hatch if the first token
		/// names a HatchStyle, otherwise a gradient with an angle; for example, "Red Blue 45" gives
		/// angle 45. Any other count sets nothing.
		/// </summary>
		private void LoadBrush(string category, PropertyCollection properties, string[] values)
		{
			if( values == null )
				return; 
			category += ".";
			switch( values.Length )
			{
				case 1 : 
					string color = values[0];
					// A '#' token that is not a known brush id is passed whole to Color.Parse as a
					// color.
					if( color[0] == '#' )
					{
						string colorId = color.Substring(1);
						if( _linkedBrushes.ContainsKey(colorId) )
						{
							properties.SetValue(category + "Id",colorId);
							break;
						}
					}
					properties.SetValue(category + "Type","SolidColor");
					properties.SetValue(category + "Color",Color.Parse(color));
					break; 
				case 2 :
					properties.SetValue(category + "Type","LinearGradient");
					properties.SetValue(category + "StartColor",Color.Parse(values[0]));
					properties.SetValue(category + "EndColor",Color.Parse(values[1]));
					break;
				case 3 : 
					if( Enum.IsDefined(typeof(HatchStyle),values[0]) )
					{
						properties.SetValue(category + "Type","Hatch");
						properties.SetValue(category + "Style",values[0]);
						properties.SetValue(category + "ForeColor",Color.Parse(values[1]));
						properties.SetValue(category + "BackColor",Color.Parse(values[2]));
					}
					else
					{
						properties.SetValue(category + "Type","LinearGradient");
						properties.SetValue(category + "StartColor",Color.Parse(values[0]));
						properties.SetValue(category + "EndColor",Color.Parse(values[1]));
						// The angle is parsed with the converter's number format, so the decimal
						// separator does not depend on the current culture.
						properties.SetValue(category + "Angle",Convert.ToSingle(values[2],Obmevel.Utils.Converter.NumberFormatInfo));
					}
					break; 
			}
		}
		#endregion  
	}
}
