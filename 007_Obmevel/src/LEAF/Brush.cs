/*
 * Wraps a graphics brush with the numeric index the document gave it, and writes its definition to
 * the output at most once. The record starts with the brush element tag, the index and the brush
 * type as a byte, followed by fields that depend on the type. The gradient types end with their
 * color blend. The texture types refer to their image by the index the document assigns to that
 * image.
 */
using System;
using Obmevel.Graphics;

namespace Obmevel.LEAF
{
    internal class Brush
    {
        #region Fields

        private int _index;
        private Obmevel.Graphics.Brush _brush;
        /// <summary>
        /// Set after the first Write, so later calls for the same brush write nothing.
        /// </summary>
        private bool _published;

        #endregion

        #region Constructor

        public Brush(int index, Obmevel.Graphics.Brush brush)
        {
            _index = index;
            _brush = brush;
        }

        #endregion

        #region Properties

        public int Index
        {
            get { return _index; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Only the two texture cases use the document argument. There GetImage returns the image's
        /// existing record, or registers a new one with the next image index. Only that index is
        /// written here, not the image data.
        /// </summary>
        public void Write(Writer writer, Document document)
        {
            if (!_published)
            {
                writer.Write(Elements.Brush);
                writer.Write(_index);
                writer.Write((byte)_brush.Type);

                // A brush type with no case here still gets its tag, index and type byte, with no
                // further fields, and is still marked as published.
                switch (_brush.Type)
                {
                    case BrushType.SolidColor:
                        // Each cast relies on Type matching the concrete brush class; a mismatch
                        // throws InvalidCastException.
                        SolidColorBrush solidColorBrush = (SolidColorBrush)_brush;
                        writer.Write(solidColorBrush.Color);
                        break;
                    case BrushType.LinearGradient:
                        LinearGradientBrush linearGradientBrush = (LinearGradientBrush)_brush;
                        writer.Write(linearGradientBrush.Angle);
                        WriteBlend(writer, linearGradientBrush.Blend);
                        break;
                    case BrushType.LinearGradientDirect:
                        LinearGradientDirectBrush linearGradientDirectBrush = (LinearGradientDirectBrush)_brush;
                        writer.Write(linearGradientDirectBrush.Rectangle);
                        writer.Write(linearGradientDirectBrush.Transform);
                        WriteBlend(writer, linearGradientDirectBrush.Blend);
                        break;
                    case BrushType.RadialGradient:
                        RadialGradientBrush radialGradientBrush = (RadialGradientBrush)_brush;
                        writer.Write(radialGradientBrush.Angle);
                        writer.Write(radialGradientBrush.Center);
                        writer.Write(radialGradientBrush.Radius);
                        writer.Write(radialGradientBrush.Focus);
                        WriteBlend(writer, radialGradientBrush.Blend);
                        break;
                    case BrushType.RadialGradientDirect:
                        RadialGradientDirectBrush radialGradientDirectBrush = (RadialGradientDirectBrush)_brush;
                        writer.Write(radialGradientDirectBrush.Center);
                        writer.Write(radialGradientDirectBrush.Radius);
                        writer.Write(radialGradientDirectBrush.Focus);
                        writer.Write(radialGradientDirectBrush.Transform);
                        WriteBlend(writer, radialGradientDirectBrush.Blend);
                        break;
                    case BrushType.Texture:
                        TextureBrush textureBrush = (TextureBrush)_brush;
                        Image imageA = document.GetImage(textureBrush.Image);
                        writer.Write(imageA.Index);
                        writer.Write(textureBrush.Angle);
                        writer.Write(textureBrush.Scale);
                        writer.Write(textureBrush.Offset);
                        break;
                    case BrushType.TextureDirect:
                        TextureDirectBrush textureDirectBrush = (TextureDirectBrush)_brush;
                        Image imageB = document.GetImage(textureDirectBrush.Image);
                        writer.Write(imageB.Index);
                        writer.Write(textureDirectBrush.Transform);
                        break;
                }

                _published = true;
            }
        }

        /// <summary>
        /// Writes the number of entries, then a color and an offset for each entry in enumeration
        /// order. An empty blend produces just a zero count.
        /// </summary>
        private void WriteBlend(Writer writer, ColorBlend blend)
        {
            writer.Write(blend.Count);
            foreach (ColorBlend.Entry item in blend)
            {
                writer.Write(item.Color);
                writer.Write(item.Offset);
            }
        }

        #endregion
    }
}
