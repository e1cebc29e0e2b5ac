/*
 * Turns brush, pen and formatting-pattern definitions in an XML report description into graphics
 * objects and registered patterns. The brush and pen loaders copy attributes of the element under
 * the reader into a PropertyCollection, keyed "category.Name". A compact attribute split into
 * values is applied first, then separate attributes, then nested child elements, walked with
 * Next() until the matching end symbol. The Get methods then build objects from those keys: a
 * reference returns the linked object, and solid brushes and pens are cached so equal settings
 * share one instance. Text and table pattern loaders use the same layering and register each
 * pattern under its Id.
 */
using System;
using System.Globalization;
using System.Xml;

using Obmevel.Graphics;

using Obmevel.Utils;

using Obmevel.Report.Utils;
using Obmevel.Report.Document;
using Obmevel.Report.Document.Section;
using Obmevel.Report.Table;
using Obmevel.Report.Text;
using Obmevel.Report.Chart;
using Obmevel.Report.Content;

namespace Obmevel.Report.IO.XML
{
	internal partial class Reader
	{
		/// <summary>
		/// Collects one brush into properties under keys prefixed by category, reading attributes
		/// whose names start with path. For example, path "Fill" reads "Fill.Type" and
		/// "Fill.Color". An empty path means the reader sits on the brush's own element: attribute
		/// names are bare and its child elements are read too. Values already in properties serve
		/// as fallbacks, so a brush can be loaded in layers.
		/// </summary>
		private void LoadBrush(string category, string path, PropertyCollection properties)
		{
			// The dot is added once here so every key below reads "category.Name". A non-empty
			// path gets a dot as well, while an empty path stays empty so attribute names are used
			// bare.
			category += ".";
			if (path != "") path += ".";

			// Once an Id is stored, the brush is a reference and no further attributes are read,
			// so a reference from an earlier layer wins over later attributes. Child elements are
			// still walked below.
			if (!properties.ContainsKey(category + "Id"))
			{
				// A Reference attribute names a brush defined elsewhere, and its first character
				// is dropped before lookup, so "#Shade" is looked up as "Shade". A name missing
				// from _linkedBrushes is ignored. Because the else branch is skipped, no inline
				// attributes are read either.
				string Id = GetAttribute(path + "Reference", null);
				if (Id != null)
				{
					string _Id = Id.Substring(1);
					if (_linkedBrushes.ContainsKey(_Id))
						properties.SetValue(category + "Id", _Id);
				}
				else
				{
					// The Type attribute falls back to a type stored by an earlier layer, then to
					// "SolidColor".
					string type = GetAttribute(path + "Type",
								properties.GetValue(category + "Type", "SolidColor"));

					// A solid brush without a Color attribute adds nothing: the method ends here,
					// leaves properties as they were and reads no child elements.
					if ((type == "SolidColor") && !(ContainsAttribute(path + "Color")))
						return;

					// The type is stored first so that GetBrush can rebuild the brush even when
					// every other value comes from defaults.
					properties.SetValue(category + "Type", type);

					// Enum.Parse throws ArgumentException for a type name that is not a BrushType
					// member. In each case below, precedence runs from the attribute, to the value
					// stored earlier, to a fixed default.
					switch ((BrushType)Enum.Parse(typeof(BrushType), type))
					{
						case BrushType.SolidColor:
						{
							properties.SetValue(category + "Color",
												GetAttribute(path + "Color", 
												properties.GetValue(category + "Color", Colors.Black)));								
							break;
						}
						case BrushType.Hatch:
						{
							properties.SetValue(category + "Style",
												GetAttribute(path + "Style",
												properties.GetValue(category + "Style", "Cross")));
							properties.SetValue(category + "ForeColor",
												GetAttribute(path + "ForeColor", 
												properties.GetValue(category + "ForeColor", Colors.Black)));
							properties.SetValue(category + "BackColor",
												GetAttribute(path + "BackColor",
												properties.GetValue(category + "BackColor", Colors.Black)));
							break;
						}
						case BrushType.LinearGradient:
						{
							properties.SetValue(category + "StartColor",
												GetAttribute(path + "StartColor",
												properties.GetValue(category + "StartColor", Colors.Black)));
							properties.SetValue(category + "EndColor",
												GetAttribute(path + "EndColor",
												properties.GetValue(category + "EndColor", Colors.Black)));
							properties.SetValue(category + "Angle",
												GetAttribute(path + "Angle",
												properties.GetValue(category + "Angle", 0.0f)));
							break;
						}

						case BrushType.LinearGradientDirect:
						{
							// Both forms are read: first the compact attribute split into values,
							// then the attributes addressed through path + "Rectangle". The second
							// is applied last, so its values are written after the compact ones.
							// Center, focus and transform below follow the same pattern.
							LoadRectangle(category + "Rectangle", properties, Converter.Split(GetAttribute(path + "Rectangle", null)));
							LoadRectangle(category + "Rectangle", path + "Rectangle", properties);
							LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", null)));
							LoadMatrix(category + "Transform", path + "Transform", properties);
							break;
						}
						case BrushType.RadialGradient:
						{
							properties.SetValue(category + "StartColor",
												GetAttribute(path + "StartColor", 
												properties.GetValue(category + "StartColor", Colors.Black)));
							properties.SetValue(category + "EndColor",
												GetAttribute(path + "EndColor",
												properties.GetValue(category + "EndColor", Colors.Black)));
							properties.SetValue(category + "Angle",
												GetAttribute(path + "Angle",
												properties.GetValue(category + "Angle", 0.0f)));
							// Center and focus are seeded at (0.5, 0.5) before either form is
							// read, so GetPoint has a value even when the document gives none.
							SetPoint(category + "Center", properties, 0.5f, 0.5f);
							LoadPoint(category + "Center", properties, Converter.Split(GetAttribute(path + "Center", null)));
							LoadPoint(category + "Center", path + "Center", properties);
							properties.SetValue(category + "RadiusX",
												GetAttribute(path + "RadiusX",
												properties.GetValue(category + "RadiusX", 0.5f)));
							properties.SetValue(category + "RadiusY",
												GetAttribute(path + "RadiusY",
												properties.GetValue(category + "RadiusY", 0.5f)));
							SetPoint(category + "Focus", properties, 0.5f, 0.5f);
							LoadPoint(category + "Focus", properties, Converter.Split(GetAttribute(path + "Focus", null)));
							LoadPoint(category + "Focus", path + "Focus", properties);
							break;
						}
						case BrushType.RadialGradientDirect:
						{
							SetPoint(category + "Center", properties, 0.5f, 0.5f);
							LoadPoint(category + "Center", properties, Converter.Split(GetAttribute(path + "Center", null)));
							LoadPoint(category + "Center", path + "Center", properties);
							properties.SetValue(category + "RadiusX",
												GetAttribute(path + "RadiusX",
												properties.GetValue(category + "RadiusX", 0.5f)));
							properties.SetValue(category + "RadiusY",
												GetAttribute(path + "RadiusY",
												properties.GetValue(category + "RadiusY", 0.5f)));
							SetPoint(category + "Focus", properties, 0.5f, 0.5f);
							LoadPoint(category + "Focus", properties, Converter.Split(GetAttribute(path + "Focus", null)));
							LoadPoint(category + "Focus", path + "Focus", properties);
							LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", null)));
							LoadMatrix(category + "Transform", path + "Transform", properties);
							break;
						}
						case BrushType.Texture:
						{
							// Source, converter and compressor are kept as raw strings here. They
							// are split and resolved into objects only in GetBrush.
							properties.SetValue(category + "Source",
												GetAttribute(path + "Source",
												properties.GetValue(category + "Source", (string)null)));
							properties.SetValue(category + "Converter",
												GetAttribute(path + "Converter",
												properties.GetValue(category + "Converter", (string)null)));
							properties.SetValue(category + "Compressor",
												GetAttribute(path + "Compressor",
												properties.GetValue(category + "Compressor", (string)null)));
							properties.SetValue(category + "Angle",
												GetAttribute(path + "Angle",
												properties.GetValue(category + "Angle", 0.0f)));							
							properties.SetValue(category + "ScaleX",
												GetAttribute(path + "ScaleX",
												properties.GetValue(category + "ScaleX", 1.0f)));
							properties.SetValue(category + "ScaleY",
												GetAttribute(path + "ScaleY",
												properties.GetValue(category + "ScaleY", 1.0f)));
							properties.SetValue(category + "OffsetX",
												GetAttribute(path + "OffsetX",
												properties.GetValue(category + "OffsetX", 0.0f)));
							properties.SetValue(category + "OffsetY",
												GetAttribute(path + "OffsetY",
												properties.GetValue(category + "OffsetY", 0.0f)));
							break;
						}
						case BrushType.TextureDirect:
						{
							properties.SetValue(category + "Source",
												GetAttribute(path + "Source",
												properties.GetValue(category + "Source", (string)null)));
							properties.SetValue(category + "Converter",
												GetAttribute(path + "Converter",
												properties.GetValue(category + "Converter", (string)null)));
							properties.SetValue(category + "Compressor",
												GetAttribute(path + "Compressor",
												properties.GetValue(category + "Compressor", (string)null)));
							LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", null)));
							LoadMatrix(category + "Transform", path + "Transform", properties);
							break;
						}
					}
				}
			}

			// Children are read only when the brush has its own non-empty element. Attributes
			// taken from a parent element (non-empty path) never own children, and a self-closing
			// element has none.
			if ((_reader.IsEmptyElement) || (path != "")) return;

			// Advances through the brush's content until its end symbol. If Next reports no more
			// input, the method returns with whatever was gathered. Names not found in
			// _brushSymbols are skipped whatever their node type.
			while (true)
			{
				if (!Next()) return;

				if (_brushSymbols.ContainsKey(_reader.Name))
				{
					Int16 bs = _brushSymbols[_reader.Name];

					switch (_reader.NodeType)
					{				
						case XmlNodeType.Element :
						{
							switch (bs)
							{
								case (Int16)BrushSymbol.Blend:		// <Blend>
								{
									// A <Blend> child is the only source of a ColorBlend.
									// LoadBlend consumes the entries and returns on </Blend> or at
									// the end of input.
									properties.SetValue(category + "Blend", LoadBlend());
									break;
								}
								case (Int16)BrushSymbol.Center:		// <Center>
								{
									// Point, rectangle and matrix children are read with an empty
									// path, so they take values from the child's own attributes.
									// They are applied after the parent element's attributes.
									LoadPoint(category + "Center", "", properties);
									break;
								}
								case (Int16)BrushSymbol.Focus:		// <Focus>
								{
									LoadPoint(category + "Focus", "", properties);
									break;
								}
								case (Int16)BrushSymbol.Rectangle:	// <Rectangle>
								{
									LoadRectangle(category + "Rectangle", "", properties);
									break;
								}
								case (Int16)BrushSymbol.Transform:	// <Transform>
								{
									LoadMatrix(category + "Transform", "", properties);
									break;
								}
							}

							break;
						}
											
						// Other closing tags are passed over, and only the brush's end symbol
						// stops the walk.
						case XmlNodeType.EndElement :
						{
							if (bs == (Int16)BrushSymbol.End)		// </SolidColor>
								return;

							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// Builds the brush described by the keys under category, or returns null when neither an
		/// Id nor a Type was stored. The Id key is checked first, so a reference always takes
		/// precedence over inline settings.
		/// </summary>
		private Brush GetBrush(string category, PropertyCollection properties)
		{
			category += ".";
			
			if (properties.ContainsKey(category + "Id"))
			{
				string Id = properties.GetValue(category + "Id", null);
				// LoadBrush stores an Id only after finding it in _linkedBrushes, so this lookup
				// matches a brush it saw.
				return _linkedBrushes[Id];
			}

			if (properties.ContainsKey(category + "Type"))
			{
				string type = properties.GetValue(category + "Type", "SolidColor");

				switch ((BrushType)Enum.Parse(typeof(BrushType), type))
				{
					// Solid brushes go through the colour cache, so two categories with the same
					// colour receive the same SolidColorBrush object.
					case BrushType.SolidColor:
					{
						Color color = properties.GetValue(category + "Color", Colors.Black);
						return GetBrush(color);
					}

					case BrushType.Hatch:
					{
						HatchStyle		style		= (HatchStyle)Enum.Parse(typeof(HatchStyle),
														properties.GetValue(category + "Style", "Cross"));
						Color			foreColor	= properties.GetValue(category + "ForeColor", Colors.Black);
						Color			backColor	= properties.GetValue(category + "BackColor", Colors.Black);
						return new HatchBrush(style, foreColor, backColor);
					}

					case BrushType.LinearGradient:
					{
						float angle = properties.GetValue(category + "Angle", 0.0f);
						// A stored blend takes precedence, and StartColor and EndColor are then
						// ignored. Without a blend, the two-colour constructor is used with both
						// colours defaulting to black.
						ColorBlend blend = (ColorBlend)properties.GetValue(category + "Blend", (object)null);
						if (blend == null)
						{
							Color startColor = properties.GetValue(category + "StartColor", Colors.Black);
							Color endColor = properties.GetValue(category + "EndColor", Colors.Black);						
							return new LinearGradientBrush(startColor, endColor, angle);
						}
						else
						{
							return new LinearGradientBrush(blend, angle);
						}
					}

					// The direct gradient forms require a blend. Without a <Blend> child the case
					// breaks out and the method returns null.
					case BrushType.LinearGradientDirect:
					{
						ColorBlend blend = (ColorBlend)properties.GetValue(category + "Blend", (object)null);
						if (blend != null)
						{
							Rectangle rectangle = GetRectangle(category + "Rectangle", properties);
							Matrix transform = GetMatrix(category + "Transform", properties);						
							return new LinearGradientDirectBrush(blend, rectangle, transform);
						}
						break;
					}

					case BrushType.RadialGradient:
					{
						float angle = properties.GetValue(category + "Angle", 0.0f);
						RadialGradientBrush brush;
						ColorBlend blend = (ColorBlend)properties.GetValue(category + "Blend", (object)null);
						if (blend == null)
						{
							Color startColor = properties.GetValue(category + "StartColor", Colors.Black);
							Color endColor = properties.GetValue(category + "EndColor", Colors.Black);						
							brush = new RadialGradientBrush(startColor, endColor, angle);
						}
						else
						{
							brush = new RadialGradientBrush(blend, angle);
						}
						// Center, radii and focus are assigned after construction, whichever
						// constructor ran, so blend-based and two-colour radial brushes get the
						// same geometry. The radii default to 0.5.
						brush.Center = GetPoint(category + "Center", properties);
						brush.RadiusX = properties.GetValue(category + "RadiusX", 0.5f);
						brush.RadiusY = properties.GetValue(category + "RadiusY", 0.5f);
						brush.Focus = GetPoint(category + "Focus", properties);
						return brush;
					}
						
					case BrushType.RadialGradientDirect:
					{	
						ColorBlend blend = (ColorBlend)properties.GetValue(category + "Blend", (object)null);
						if (blend != null)
						{
							Point center = GetPoint(category + "Center", properties);
							float radiusX = properties.GetValue(category + "RadiusX", 0.5f);
							float radiusY = properties.GetValue(category + "RadiusY", 0.5f);
							Point focus = GetPoint(category + "Focus", properties);
							Matrix transform = GetMatrix(category + "Transform", properties);						
							return new RadialGradientDirectBrush(blend, center, radiusX, radiusY, focus, transform);
						}
						break;
					}

					case BrushType.Texture:
					{
						string source = properties.GetValue(category + "Source", (string)null);
						// The stored converter and compressor strings are split into values and
						// turned into objects here, then passed with the source to GetImage.
						// Missing values stay null strings until this point.
						Obmevel.Graphics.Image.Converters.Converter converter = LoadImageConverter(Converter.Split(properties.GetValue(category + "Converter", (string)null)));
						Obmevel.Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(Converter.Split(properties.GetValue(category + "Compressor", (string)null)));
						Image image = GetImage(source, converter, compressor);
						float angle = properties.GetValue(category + "Angle", 0.0f);						
						float scaleX = properties.GetValue(category + "ScaleX", 1.0f);
						float scaleY = properties.GetValue(category + "ScaleY", 1.0f);
						float offsetX = properties.GetValue(category + "OffsetX", 0.0f);
						float offsetY = properties.GetValue(category + "OffsetY", 0.0f);
						return new TextureBrush(image, angle, scaleX, scaleY, offsetX, offsetY);
					}

					// The direct texture form resolves the image the same way but takes only a
					// transform, with no angle, scale or offset.
					case BrushType.TextureDirect:
					{
						string source = properties.GetValue(category + "Source", (string)null);
						Obmevel.Graphics.Image.Converters.Converter converter = LoadImageConverter(Converter.Split(properties.GetValue(category + "Converter", (string)null)));
						Obmevel.Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(Converter.Split(properties.GetValue(category + "Compressor", (string)null)));
						Image image = GetImage(source, converter, compressor);
						Matrix transform = GetMatrix(category + "Transform", properties);
						return new TextureDirectBrush(image, transform);
					}
				}
			}

			// Reached when no type key exists, and also when a direct gradient has no blend.
			return null;
		}

		/// <summary>
		/// Reads the &lt;Entry&gt; children of a &lt;Blend&gt; element into a ColorBlend, in
		/// document order. A self-closing &lt;Blend/&gt; yields null, which GetBrush treats as no
		/// blend at all. End of input returns the entries read so far.
		/// </summary>
		private ColorBlend LoadBlend()
		{
			if (_reader.IsEmptyElement) return null;

			ColorBlend blend = new ColorBlend();

			while (true)
			{
				if (!Next()) return blend;

				if (_blendSymbols.ContainsKey(_reader.Name))
				{
					Int16 bs = _blendSymbols[_reader.Name];

					switch (_reader.NodeType)
					{						
						case XmlNodeType.Element :							
						{
							if (bs == (Int16)BlendSymbol.Entry)			// <Entry>
								LoadBlendEntry(blend);

							break;
						}

						case XmlNodeType.EndElement :
						{
							if (bs == (Int16)BlendSymbol.End)			// </Blend>
								return blend;

							break;
						}
					}
				}
			}	
		}
		
		private void LoadBlendEntry(ColorBlend blend)
		{
			// A missing Color becomes black and a missing Offset becomes 0. For example, an entry
			// with only Offset="0.5" adds black at 0.5.
			Color color = GetAttribute("Color", Colors.Black);
			float offset = GetAttribute("Offset", 0.0f);
			blend.Add(color, offset);
		}

		/// <summary>
		/// Creates at most one SolidColorBrush per distinct colour and caches it in _brushes on
		/// first request, so every caller asking for that colour shares the instance.
		/// </summary>
		private Brush GetBrush(Color color)
		{
			if (_brushes.ContainsKey(color)) return _brushes[color];
			
			SolidColorBrush brush = new SolidColorBrush(color);
			_brushes.Add(color, brush);
			return brush;
		}

		// ==== Контур ====

		private void LoadPen(string category, PropertyCollection properties, string[] values)
		{
			// Reads the compact pen form: positional values color, width, style, cap, join and
			// miter limit, each optional from the right. Null or empty input stores nothing. For
			// example, {"Black", "2", "Dash"} stores Color, Width and Style and returns before
			// Cap.
			if (values == null) return;
			
			int count = values.Length;
			if (count == 0) return;

			category += ".";

			string color = values[0];
			// A value starting with '#' that names a known linked pen makes the whole pen a
			// reference, and the remaining values are ignored. An unknown name falls through, and
			// the full string, '#' included, goes to Color.Parse.
			if (color[0] == '#')
			{
				string Id = color.Substring(1);
				if (_linkedPens.ContainsKey(Id))
				{
					properties.SetValue(category + "Id", Id);
					return;
				}
			}

			properties.SetValue(category + "Color", Color.Parse(color));

			if (count == 1) return;
			// Width passes through Converter.ToPoints rather than a plain float parse.
			properties.SetValue(category + "Width", Converter.ToPoints(values[1]));

			if (count == 2) return;
			properties.SetValue(category + "Style", values[2]);

			// Cap is checked against the LineCap names. A value that is not one stops parsing, so
			// the Join and MiterLimit after it are dropped too. Style gets no such check, so an
			// unknown style shows up only when GetPen parses it.
			if ((count == 3) || !Enum.IsDefined(typeof(LineCap), values[3])) return;
			properties.SetValue(category + "Cap", values[3]);

			if (count == 4) return;
			properties.SetValue(category + "Join", values[4]);

			if (count == 5) return;
			// The miter limit is parsed with Converter.NumberFormatInfo instead of the current
			// culture, so its number format does not depend on machine settings.
			properties.SetValue(category + "MiterLimit",
				Convert.ToSingle(values[5], Converter.NumberFormatInfo));
		}

		/// <summary>
		/// Reads a pen from separate attributes addressed through path plus a dot, e.g. path
		/// "Border" reads "Border.Color" and "Border.Width". Unlike LoadBrush, only attributes that
		/// are present get stored, so the defaults passed to GetAttribute are never stored. This
		/// lets GetPen tell an absent pen from one that uses defaults.
		/// </summary>
		private void LoadPen(string category, string path, PropertyCollection properties)
		{
			category += ".";

			// An Id already stored, for example by the compact form, blocks all attribute reading,
			// so a reference is never mixed with inline pen values.
			if (!properties.ContainsKey(category + "Id"))
			{
				if (path != "") path += ".";

				// Same reference rule as for brushes: the first character is dropped, and an
				// unknown name is ignored without falling back to inline attributes.
				string Id = GetAttribute(path + "Reference", null);
				if (Id != null)
				{
					string _Id = Id.Substring(1);
					if (_linkedPens.ContainsKey(_Id))
						properties.SetValue(category + "Id", _Id);
				}
				else
				{
					if (ContainsAttribute(path + "Color"))
						properties.SetValue(category + "Color",
											GetAttribute(path + "Color", Colors.Black));
					if (ContainsAttribute(path + "Width"))
						properties.SetValue(category + "Width",
											GetAttribute(path + "Width", 1.0f));
					if (ContainsAttribute(path + "Style"))
						properties.SetValue(category + "Style",
											GetAttribute(path + "Style", "Solid"));
					if (ContainsAttribute(path + "Cap"))
						properties.SetValue(category + "Cap",
											GetAttribute(path + "Cap", "Flat"));
					if (ContainsAttribute(path + "Join"))
						properties.SetValue(category + "Join",
											GetAttribute(path + "Join", "Miter"));
					if (ContainsAttribute(path + "MiterLimit"))
						properties.SetValue(category + "MiterLimit",
											GetAttribute(path + "MiterLimit", 10.0f));
				}
			}
		}

		/// <summary>
		/// A reference wins. Any one of the six value keys is enough to build a pen with the rest
		/// defaulted, and no keys at all give null. For example, only Width = 2 yields a black,
		/// solid, 2-wide pen with flat caps, miter joins and a limit of 10.
		/// </summary>
		private Pen GetPen(string category, PropertyCollection properties)
		{
			category += ".";

			if (properties.ContainsKey(category + "Id"))
			{
				string Id = properties.GetValue(category + "Id", null);				
				return _linkedPens[Id];
			}
			else if (properties.ContainsKey(category + "Color") ||
					 properties.ContainsKey(category + "Width") ||
					 properties.ContainsKey(category + "Style") ||
					 properties.ContainsKey(category + "Cap") ||
					 properties.ContainsKey(category + "Join") ||
					 properties.ContainsKey(category + "MiterLimit"))
			{
				Color color = properties.GetValue(category + "Color", Colors.Black);
				float width = properties.GetValue(category + "Width", 1.0f);				
				// Enum.Parse throws ArgumentException for style, cap or join strings that name no
				// member. The attribute loader stores all three unchecked, and the compact loader
				// checks only the cap.
				DashStyle style = (DashStyle)Enum.Parse(typeof(DashStyle),
									properties.GetValue(category + "Style", "Solid"));
				LineCap cap = (LineCap)Enum.Parse(typeof(LineCap),
									properties.GetValue(category + "Cap", "Flat"));
				LineJoin join = (LineJoin)Enum.Parse(typeof(LineJoin),
									properties.GetValue(category + "Join", "Miter"));
				float miterLimit = properties.GetValue(category + "MiterLimit", 10.0f);
				return GetPen(color, width, style, cap, join, miterLimit);
			}

			return null;
		}

		/// <summary>
		/// Pens are cached by a key built from all six settings, so identical settings return the
		/// same Pen instance from _pens.
		/// </summary>
		private Pen GetPen(Color color, float width, DashStyle style, LineCap cap, LineJoin join, float miterLimit)
		{
			Pen.HashKey hashKey = new Pen.HashKey(color, width, style, cap, join, miterLimit);
			if (_pens.ContainsKey(hashKey)) return _pens[hashKey];

			Pen pen = new Pen(color, width, style, cap, join, miterLimit);
			_pens.Add(hashKey, pen);
			return pen;
		}
		
		// ==== Шаблоны ====

		private void LoadPatterns()
		{				
			// Walks <Patterns> and hands each recognised child to its loader. The loaders consume
			// their own content, so this loop resumes after each pattern. A self-closing element
			// or the end of input ends the walk.
			if (_reader.IsEmptyElement) return;

			while (true)
			{
				if (!Next()) return;

				if (_patternsSymbols.ContainsKey(_reader.Name))
				{
					Int16 ps = _patternsSymbols[_reader.Name];

					switch (_reader.NodeType)
					{						
						case XmlNodeType.Element :
						{
							switch (ps)
							{
								case (Int16)PatternsSymbol.TextPattern:		// <TextPattern>
								{
									LoadTextPattern();
									break;
								}
								case (Int16)PatternsSymbol.TablePattern:	// <TablePattern>
								{
									LoadTablePattern();
									break;
								}
								case (Int16)PatternsSymbol.GridPattern:		// <GridPattern>
								{
									LoadGridPattern();
									break;
								}
								case (Int16)PatternsSymbol.FlowPattern:		// <FlowPattern>
								{
									LoadFlowPattern();
									break;
								}
								case (Int16)PatternsSymbol.ListPattern:		// <ListPattern>
								{
									LoadListPattern();
									break;
								}
								case (Int16)PatternsSymbol.TreePattern:		// <TreePattern>
								{
									LoadTreePattern();
									break;
								}
							}

							break;
						}

						case XmlNodeType.EndElement :
						{
							if (ps == (Int16)PatternsSymbol.End)		// </Patterns>
								return;

							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// Builds a text pattern and registers it under its Id attribute. All attributes are read
		/// first, while the reader still sits on &lt;TextPattern&gt;, because walking the child
		/// elements moves the reader away.
		/// </summary>
		private void LoadTextPattern()
		{
			string Id = GetAttribute("Id", null);
			Text.Pattern p = new Text.Pattern();
			// Style, heading and interval are set directly on p. The heading defaults to "Normal",
			// and an unknown heading name makes Enum.Parse throw.
			p.Style = LoadStyle(p.Style);
			p.Heading	= (TextHeading)Enum.Parse(typeof(TextHeading),
						GetAttribute("Heading", "Normal"));
			p.Interval	= GetAttribute("Interval", 0.0f);
			// Общие свойства
			PropertyCollection properties = new PropertyCollection();
			// Each group goes into the shared collection twice: the compact attribute split into
			// values, then attributes addressed through the group name. Child elements later add a
			// third layer.
			LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
			LoadAlignment("Alignment", "Alignment", properties);
			LoadTextIndents("Indents", properties, Converter.Split(GetAttribute("Indents", null)));
			LoadTextIndents("Indents", "Indents", properties);
			LoadTextTabs("Tabs", properties, Converter.Split(GetAttribute("Tabs", null)));
			LoadTextTabs("Tabs", "Tabs", properties);
			LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));
			LoadBorders("Borders", "Borders", properties);
			LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
			LoadSpacings("Spacings", "Spacings", properties);
			LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
			LoadPaddings("Paddings", "Paddings", properties);
			LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));
			LoadBackground("Background", "Background", properties);

			// A self-closing <TextPattern/> skips the walk and goes straight to resolving the
			// stored values.
			if (!_reader.IsEmptyElement)
			{
				bool loop = true;

				while (loop)
				{
					// If input ends inside the pattern, the method returns here and the pattern is
					// never added to _textPatterns.
					if (!Next()) return;

					if (_textPatternSymbols.ContainsKey(_reader.Name))
					{
						Int16 tps = _textPatternSymbols[_reader.Name];

						switch (_reader.NodeType)
						{						
							case XmlNodeType.Element :
							{
								switch (tps)
								{
									case (Int16)TextPatternSymbol.Alignment:	// <Alignment>
									{
										// Child groups are read with an empty path, so their own
										// attributes are written after the parent's layers for the
										// same keys.
										LoadAlignment("Alignment", "", properties);
										break;
									}
									case (Int16)TextPatternSymbol.Indents:		// <Indents>
									{
										LoadTextIndents("Indents", "", properties);
										break;
									}
									case (Int16)TextPatternSymbol.Tabs:			// <Tabs>
									{
										LoadTextTabs("Tabs", "", properties);
										break;
									}
									case (Int16)TextPatternSymbol.Borders:		// <Borders>
									{
										LoadBorders("Borders", "", properties);
										break;
									}
									case (Int16)TextPatternSymbol.Spacings:		// <Spacings>
									{
										LoadSpacings("Spacings", "", properties);
										break;
									}
									case (Int16)TextPatternSymbol.Paddings:		// <Paddings>
									{
										LoadPaddings("Paddings", "", properties);
										break;
									}
									case (Int16)TextPatternSymbol.Background:	// <Background>
									{
										LoadBackground("Background", "", properties);
										break;
									}
								}
								
								break;
							}

							// Only the pattern's own end symbol stops the loop, and closing tags
							// with other symbols are passed over.
							case XmlNodeType.EndElement :
							{
								if (tps == (Int16)TextPatternSymbol.End)		// </TextPattern>
									loop = false;
								
								break;
							}
						}
					}
				}
			}

			TextAlignment		alignment;
			Indents				indents;
			Tabs				tabs;
			Borders				borders;
			Spacings			spacings;
			Paddings			paddings;
			Background			background;

			// Resolution runs once, after every layer has been stored, so attributes and child
			// elements all contribute to the result.
			alignment = GetTextAlignment("Alignment", properties);
			indents = GetTextIndents("Indents", properties);
			tabs = GetTextTabs("Tabs", properties);
			borders = GetBorders("Borders", properties);
			spacings = GetSpacings("Spacings", properties);
			paddings = GetPaddings("Paddings", properties);
			background = GetBackground("Background", properties);	
			
			// Only non-null results replace the pattern's parts, so groups that resolve to null
			// keep whatever the new Pattern already holds.
			if (alignment != null) p.Alignment = alignment;
			if (indents != null) p.Indents = indents;
			if (tabs != null) p.Tabs = tabs;
			if (borders != null) p.Borders = borders;
			if (spacings != null) p.Spacings = spacings;
			if (paddings != null) p.Paddings = paddings;
			if (background != null) p.Background = background;

			// The pattern is registered under the Id read at the start, and only after it is fully
			// built.
			_textPatterns.Add(Id, p);
		}

		/// <summary>
		/// Same scheme as LoadTextPattern for a table pattern, without alignment, indents or tabs.
		/// It adds header, footer, divider and row sub-patterns.
		/// </summary>
		private void LoadTablePattern()
		{
			string Id = GetAttribute("Id", null);
			Table.Pattern p = new Table.Pattern();
			// Общие свойства
			PropertyCollection properties = new PropertyCollection();
			LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));
			LoadBorders("Borders", "Borders", properties);
			LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
			LoadSpacings("Spacings", "Spacings", properties);
			LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
			LoadPaddings("Paddings", "Paddings", properties);
			LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));
			LoadBackground("Background", "Background", properties);

			if (!_reader.IsEmptyElement)
			{
				bool loop = true;

				while (loop)
				{
					// Input ending here returns before registration. Sub-patterns filled so far
					// stay on an object that is never added to _tablePatterns.
					if (!Next()) return;

					if (_tablePatternSymbols.ContainsKey(_reader.Name))
					{
						Int16 tps = _tablePatternSymbols[_reader.Name];

						switch (_reader.NodeType)
						{						
							case XmlNodeType.Element :
							{
								switch (tps)
								{
									case (Int16)TablePatternSymbol.Header:		// <Header>
									{
										// The sub-pattern loaders write into p.Header and the
										// other parts that p already holds, so nothing needs to be
										// assigned back afterwards.
										LoadTableHeaderPattern(p.Header);
										break;
									}
									case (Int16)TablePatternSymbol.Footer:		// <Footer>
									{
										LoadTableFooterPattern(p.Footer);
										break;
									}
									case (Int16)TablePatternSymbol.Divider:		// <Divider>
									{
										LoadTableDividerPattern(p.Divider);
										break;
									}
									case (Int16)TablePatternSymbol.Borders:		// <Borders>
									{
										LoadBorders("Borders", "", properties);
										break;
									}
									case (Int16)TablePatternSymbol.Spacings:	// <Spacings>
									{
										LoadSpacings("Spacings", "", properties);
										break;
									}
									case (Int16)TablePatternSymbol.Paddings:	// <Paddings>
									{
										LoadPaddings("Paddings", "", properties);
										break;
									}
									case (Int16)TablePatternSymbol.Background:	// <Background>
									{
										LoadBackground("Background", "", properties);
										break;
									}
									case (Int16)TablePatternSymbol.Row:			// <Row>
									{
										LoadTableRowPattern(p.Row);										
										break;
									}
								}
								
								break;
							}

							case XmlNodeType.EndElement :
							{
								if (tps == (Int16)TablePatternSymbol.End)		// </TablePattern>
									loop = false;
								
								break;
							}
						}
					}
				}
			}
			
			Borders				borders;
			Spacings			spacings;
			Paddings			paddings;
			Background			background;

			borders = GetBorders("Borders", properties);
			spacings = GetSpacings("Spacings", properties);
			paddings = GetPaddings("Paddings", properties);
			background = GetBackground("Background", properties);	
			
			if (borders != null) p.Borders = borders;
			if (spacings != null) p.Spacings = spacings;
			if (paddings != null) p.Paddings = paddings;
			if (background != null) p.Background = background;

			_tablePatterns.Add(Id, p);
		}

		/// <summary>
		/// Fills the header sub-pattern. Repeat comes from its attribute, defaulting to false.
		/// Vertical spacings come next, compact form first and then separate attributes, followed
		/// by &lt;Spacings&gt; and &lt;Cell&gt; children. The footer, divider and row loaders below
		/// have the same shape with their own symbol tables.
		/// </summary>
		private void LoadTableHeaderPattern(Table.Pattern.HeaderPattern header)
		{
			header.Repeat = GetAttribute("Repeat", false);
			// Общие свойства
			PropertyCollection properties = new PropertyCollection();
			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
			LoadVerticalSpacings("Spacings", "Spacings", properties);

			if (!_reader.IsEmptyElement)
			{
				bool loop = true;

				while (loop)
				{
					// On early end of input, the gathered spacings are never applied, although
					// Repeat and any cell settings have already been written to header.
					if (!Next()) return;

					if (_tableHeaderPatternSymbols.ContainsKey(_reader.Name))
					{
						Int16 ths = _tableHeaderPatternSymbols[_reader.Name];

						switch (_reader.NodeType)
						{						
							case XmlNodeType.Element :
							{
								switch (ths)
								{
									case (Int16)TableHeaderPatternSymbol.Spacings:	// <Spacings>
									{
										LoadVerticalSpacings("Spacings", "", properties);
										break;
									}
									// Every <Cell> child loads into the single header.Cell object
									// rather than adding another one.
									case (Int16)TableHeaderPatternSymbol.Cell:		// <Cell>
									{
										LoadTableCellPattern(header.Cell);
										break;
									}
								}
								
								break;
							}

							case XmlNodeType.EndElement :
							{
								if (ths == (Int16)TableHeaderPatternSymbol.End)	// </HeaderPattern>
									loop = false;
								
								break;
							}
						}
					}
				}
			}
			
			VerticalSpacings	spacings;
			spacings = GetVerticalSpacings("Spacings", properties);
			
			// A null result leaves header.Spacings as it was.
			if (spacings != null) header.Spacings = spacings;
		}

		/// <summary>
		/// Footer counterpart of the header loader; Repeat again defaults to false.
		/// </summary>
		private void LoadTableFooterPattern(Table.Pattern.FooterPattern footer)
		{
			footer.Repeat = GetAttribute("Repeat", false);
			// Общие свойства
			PropertyCollection properties = new PropertyCollection();
			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
			LoadVerticalSpacings("Spacings", "Spacings", properties);

			if (!_reader.IsEmptyElement)
			{
				bool loop = true;

				while (loop)
				{
					if (!Next()) return;

					if (_tableFooterPatternSymbols.ContainsKey(_reader.Name))
					{
						Int16 tfs = _tableFooterPatternSymbols[_reader.Name];

						switch (_reader.NodeType)
						{						
							case XmlNodeType.Element :
							{
								switch (tfs)
								{
									case (Int16)TableFooterPatternSymbol.Spacings:	// <Spacings>
									{
										LoadVerticalSpacings("Spacings", "", properties);
										break;
									}
									case (Int16)TableFooterPatternSymbol.Cell:		// <Cell>
									{
										LoadTableCellPattern(footer.Cell);
										break;
									}
								}
								
								break;
							}

							case XmlNodeType.EndElement :
							{
								if (tfs == (Int16)TableFooterPatternSymbol.End)	// </FooterPattern>
									loop = false;
								
								break;
							}
						}
					}
				}
			}
			
			VerticalSpacings	spacings;
			spacings = GetVerticalSpacings("Spacings", properties);
			
			if (spacings != null) footer.Spacings = spacings;
		}

		/// <summary>
		/// Divider counterpart: its flag attribute is Inner, defaulting to false, in place of
		/// Repeat.
		/// </summary>
		private void LoadTableDividerPattern(Table.Pattern.DividerPattern divider)
		{
			divider.Inner = GetAttribute("Inner", false);
			// Общие свойства
			PropertyCollection properties = new PropertyCollection();
			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
			LoadVerticalSpacings("Spacings", "Spacings", properties);

			if (!_reader.IsEmptyElement)
			{
				bool loop = true;

				while (loop)
				{
					if (!Next()) return;

					if (_tableDividerPatternSymbols.ContainsKey(_reader.Name))
					{
						Int16 tds = _tableDividerPatternSymbols[_reader.Name];

						switch (_reader.NodeType)
						{						
							case XmlNodeType.Element :
							{
								switch (tds)
								{
									case (Int16)TableDividerPatternSymbol.Spacings:	// <Spacings>
									{
										LoadVerticalSpacings("Spacings", "", properties);
										break;
									}
									case (Int16)TableDividerPatternSymbol.Cell:		// <Cell>
									{
										LoadTableCellPattern(divider.Cell);
										break;
									}
								}
								
								break;
							}

							case XmlNodeType.EndElement :
							{
								if (tds == (Int16)TableDividerPatternSymbol.End)// </DividerPattern>
									loop = false;
								
								break;
							}
						}
					}
				}
			}
			
			VerticalSpacings	spacings;
			spacings = GetVerticalSpacings("Spacings", properties);
			
			if (spacings != null) divider.Spacings = spacings;
		}

		/// <summary>
		/// Row counterpart with no flag attribute. It reads only vertical spacings and the shared
		/// row.Cell.
		/// </summary>
		private void LoadTableRowPattern(Table.Pattern.RowPattern row)
		{
			// Общие свойства
			PropertyCollection properties = new PropertyCollection();
			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
			LoadVerticalSpacings("Spacings", "Spacings", properties);

			if (!_reader.IsEmptyElement)
			{
				bool loop = true;

				while (loop)
				{
					if (!Next()) return;

					if (_tableRowPatternSymbols.ContainsKey(_reader.Name))
					{
						Int16 trs = _tableRowPatternSymbols[_reader.Name];

						switch (_reader.NodeType)
						{						
							case XmlNodeType.Element :
							{
								switch (trs)
								{
									case (Int16)TableRowPatternSymbol.Spacings:	// <Spacings>
									{
										LoadVerticalSpacings("Spacings", "", properties);
										break;
									}
									case (Int16)TableRowPatternSymbol.Cell:		// <Cell>
									{										
										LoadTableCellPattern(row.Cell);
										break;
									}
								}
								
								break;
							}

							case XmlNodeType.EndElement :
							{
								if (trs == (Int16)TableRowPatternSymbol.End)	// </RowPattern>
									loop = false;
								
								break;
							}
						}
					}
				}
			}
			
			VerticalSpacings	spacings;
			spacings = GetVerticalSpacings("Spacings", properties);
			
			if (spacings != null) row.Spacings = spacings;
		}
	}
}
