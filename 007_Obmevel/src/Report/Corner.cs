/*
 * Holds a pen and a non-negative radius for a corner, and builds one from text whose first
 * semicolon-separated part is parsed as the pen and whose optional second part is the radius in
 * points. The two-argument constructor and the Radius setter both reject negative radii, so a
 * radius set through them stays at zero or above.
 */
using System;

namespace Obmevel.Report
{
    public class Corner
    {
        private Obmevel.Graphics.Pen _pen;
        private float                _radius;

        public Corner()
        {
        }

        public Corner(Obmevel.Graphics.Pen pen, float radius)
        {
            // Zero is accepted and means a square corner; only values below zero throw, and they
            // throw before any field is assigned.
            if (radius < 0)
            {
                throw new ArgumentOutOfRangeException("radius", "[0.0, ...]");
            }

            _pen = pen;
            _radius = radius;
        }

        public Obmevel.Graphics.Pen Pen
        {
            get
            {
                return _pen;
            }

            set
            {
                _pen = value;
            }
        }

        public float Radius
        {
            get
            {
                return _radius;
            }

            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
                }

                _radius = value;
            }
        }

        public static Corner Parse(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                throw new ArgumentException("s");
            }

            // The first part always becomes the pen, so text like "x;4" yields a pen from "x" and
            // a radius from "4".
            string[] values = Obmevel.Utils.Converter.Split(s, ';');

            var pen = Obmevel.Graphics.Pen.Parse(values[0]);

            // With no second part the radius defaults to 0; parts after the second are never read.
            if (values.Length == 1)
            {
                return new Corner(pen, 0);
            }

            // The converted radius still goes through the constructor, so a negative length in the
            // text throws ArgumentOutOfRangeException.
            float radius = Obmevel.Utils.Converter.ToPoints(values[1]);

            return new Corner(pen, radius);
        }
    }
}
