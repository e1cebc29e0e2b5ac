/*
 * Represents a link annotation, a rectangular hot area that runs an Action when activated.
 * Neighbouring hot areas on the same line that share an action can be folded into one with
 * TryMerge before output. Write emits the annotation dictionary and points at the action by
 * reference.
 */
using System;
using System.Collections.Generic;

using Obmevel.Sparkle.Graphics;
using Obmevel.Sparkle.PDF.Atoms;
using Rectangle = Obmevel.Sparkle.Graphics.Rectangle;

namespace Obmevel.Sparkle.PDF
{
    internal class Annot : Object
    {
        private Rectangle _rectangle;
        private Action _action;

        public Annot(Rectangle rectangle, Action action)
        {
            _rectangle = rectangle;
            _action = action;
        }

        /// <summary>
        /// Merges only when the action compares equal with == and the vertical position and height
        /// match exactly. It returns false otherwise and leaves this annotation unchanged.
        /// </summary>
        public bool TryMerge(Rectangle rectangle, Action action)
        {
            // 响应高度必须一致.
            if (_action == action
                && _rectangle.Y == rectangle.Y
                && _rectangle.Height == rectangle.Height)
            {
                // 水平相邻且不产生间隙的矩形, 可以合并热点.
                int xRight = (int)((rectangle.X + rectangle.Width) * 1000) + 1;
                // Edges are compared in thousandths of a unit, truncated, and 1 is added to each
                // right edge, so the test is an interval overlap that tolerates a 0.001 gap.
                // Example: existing X=10, Width=5 spans 10000..15001, so a new rectangle at X=15
                // (15000) merges and one at X=15.01 (15010) does not. Overlapping and contained
                // rectangles also merge.
                int xLeft = (int)((_rectangle.X) * 1000);
                int x = (int)((rectangle.X) * 1000);
                int xNext = (int)((_rectangle.X + _rectangle.Width) * 1000) + 1;
                if (xRight >= xLeft && x <= xNext)
                {
                    // The stored rectangle is replaced by the Union result, so later merges test
                    // against the widened area.
                    _rectangle = _rectangle.Union(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);

                    return true;
                }
            }

            return false;
        }

        override public void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            Obmevel.Sparkle.PDF.Atoms.Dictionary dictionary = new Obmevel.Sparkle.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Type"), new Obmevel.Sparkle.PDF.Atoms.Name("Annot"));
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Subtype"), new Obmevel.Sparkle.PDF.Atoms.Name("Link"));
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Rect"), new Obmevel.Sparkle.PDF.Atoms.Rectangle(_rectangle));
            {
                Obmevel.Sparkle.PDF.Atoms.Array a = new Obmevel.Sparkle.PDF.Atoms.Array();
                // Border [0 0 0] sets zero corner radii and zero width, so no border is drawn. H
                // /N turns off highlighting when the link is activated.
                a.Add(new Obmevel.Sparkle.PDF.Atoms.Real(0));
                a.Add(new Obmevel.Sparkle.PDF.Atoms.Real(0));
                a.Add(new Obmevel.Sparkle.PDF.Atoms.Real(0));
                dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Border"), a);
            }
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("H"), new Obmevel.Sparkle.PDF.Atoms.Name("N"));
            // The action is written by reference, so it must be a separate document object with
            // its own id.
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("A"), new Obmevel.Sparkle.PDF.Atoms.Reference(_action));
            dictionary.Write(writer);

            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
