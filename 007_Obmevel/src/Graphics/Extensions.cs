/*
 * Adds extension methods on IGraphics that forward to DrawRectangle or DrawEllipse with a fixed
 * PaintMode, so callers can fill a rectangle or ellipse, or clip to an ellipse, without passing
 * the mode.
 */
using System;
using Obmevel.Graphics;

namespace Obmevel.Graphics
{
    internal static class Extensions
    {
        public static void FillRectangle(this IGraphics gr, Single x, Single y, Single width, Single height)
        {
            gr.DrawRectangle(x, y, width, height, PaintMode.Fill);
        }
        public static void FillEllipse(this IGraphics gr, Single x, Single y, Single width, Single height)
        {
            gr.DrawEllipse(x, y, width, height, PaintMode.Fill);
        }

        public static void ClipEllipse(this IGraphics gr, Single x, Single y, Single width, Single height)
        {
            gr.DrawEllipse(x, y, width, height, PaintMode.Clip);
        }
    }
}
