/*
 * Describes a background made from an image: where the image comes from, its cached picture, and
 * how it is sized, aligned, offset and repeated. UpdateResources loads the picture on demand
 * through the report's resource manager and stores it in InternalImage, so later calls reuse it.
 * The copy constructor and Reset both mark the kind as Image.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Xml.Serialization;

using Obmevel.Drawing;
using Obmevel.Drawing.Imaging;
using Obmevel.Drawing.Imaging.Converters;
using Obmevel.Drawing.Imaging.Compressors;
using Obmevel.Report.Resources;

namespace Obmevel.Report
{
	// public
	public class ImageBackground : Background, IImageBackground
	{
		private string _source;
		/// <summary>
		/// The decoded picture; once it is set, UpdateResources keeps it and does no further
		/// loading.
		/// </summary>
		private System.Drawing.Image _internalImage;
		private IConverter _converter;
		private ICompressor _compressor;
		
		private float _width;
		private float _height;

		private HorizontalAlignment _horizontalAlignment;
		private VerticalAlignment _verticalAlignment;
		private float _offsetX;
		private float _offsetY;

		private RepeatMode _repeat;

		// public
		public ImageBackground()
		{
		}

		/// <summary>
		/// The image, converter and compressor objects are shared with the source, not cloned; a
		/// null source leaves this class's fields at their zero values.
		/// </summary>
		public ImageBackground(IImageBackground value) : base((IBackground)value)
		{
			if (value != null)
			{
				_type = BackgroundType.Image;
				_source = value.Source;
				_internalImage = value.InternalImage;
				
				_converter = value.Converter;
				_compressor = value.Compressor;

				_width = value.Width;
				_height = value.Height;

				_horizontalAlignment = value.HorizontalAlignment;
				_verticalAlignment = value.VerticalAlignment;
				_offsetX = value.OffsetX;
				_offsetY = value.OffsetY;

				_repeat = value.Repeat;
			}
		}

		// Методы
		// public
		public override void Reset()
		{
			base.Reset();

			_type = BackgroundType.Image;
			_source = null;
			_internalImage = null;
			
			_converter = null;
			_compressor = null;

			_width = 0.0f;
			_height = 0.0f;

			_horizontalAlignment = HorizontalAlignment.Left;
			_verticalAlignment = VerticalAlignment.Top;
			_offsetX = 0.0f;
			_offsetY = 0.0f;

			_repeat = RepeatMode.None;
		}

		/// <summary>
		/// Обновление кэшированной картинки фона
		/// </summary>
		/// <param name="report">Ссылка на отчет</param>
		/// <param name="ib">Ссылка на объект с описанием фона</param>
		public static void UpdateResources(IReport report, IImageBackground ib)
		{
			System.Drawing.Image img = ib.InternalImage;
			
			// Nothing loads when a picture is already cached or no Source is given; in that case
			// the same value is written back.
			if (img == null && ib.Source != null)
			{
				Resources.IImage resource = report.ResourceManager.GetImage(ib.Source);
				
				// An unknown Source is registered as a new image resource before loading.
				if (resource == null)
				{
					resource = report.ResourceManager.AddImage(ib.Source, null, null);
					report.ResourceManager.UpdateImages();
				}

				// A resource that already holds a picture is reused without loading.
				if (resource.Value == null)
				{
					if (resource.Stream != null)
					{
						img = System.Drawing.Image.FromStream(resource.Stream);
					}
					else
					{
						// File load errors are caught and leave img null; a null result is still
						// stored, so the next call tries again. Errors from loading the stream are
						// not caught.
						try
						{
							if (report.PathResolver != null)
							{
								// The Source goes through the report's resolver when one is set;
								// otherwise it is used as the path itself.
								img = System.Drawing.Image.FromFile(report.PathResolver.Resolve(ib.Source));
							}
							else
							{
								img = System.Drawing.Image.FromFile(ib.Source);
							}
						}
						catch {}
					}
					
					resource.Value = img;
				}
				else
				{
					img = resource.Value;
				}
			}

			// Stores the result on the background, so the next call returns early.
			ib.InternalImage = img;
		}

		// Свойства
		// public
		public string Source
		{
			set { _source = value; }
			get { return _source; }
		}

		public System.Drawing.Image InternalImage
		{
			set { _internalImage = value; }
			get { return _internalImage; }
		}

		public IConverter Converter
		{
			set { _converter = value; }
			get { return _converter; }
		}

		public ICompressor Compressor
		{
			set { _compressor = value; }
			get { return _compressor; }
		}

		public float Width
		{
			set { _width = value; }
			get { return _width; }
		}

		public float Height
		{
			set { _height = value; }
			get { return _height; }
		}

		public HorizontalAlignment HorizontalAlignment
		{
			set { _horizontalAlignment = value; }
			get { return _horizontalAlignment; }
		}

		public VerticalAlignment VerticalAlignment
		{
			set { _verticalAlignment = value; }
			get { return _verticalAlignment; }
		}

		public float OffsetX
		{
			set { _offsetX = value; }
			get { return _offsetX; }
		}

		public float OffsetY
		{
			set { _offsetY = value; }
			get { return _offsetY; }
		}

		public RepeatMode Repeat
		{
			set { _repeat = value; }
			get { return _repeat; }
		}
	}
}
