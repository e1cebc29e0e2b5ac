/*
 * Supplies a font at a given size, named "Dummy", whose data is read from an embedded resource
 * stream.
 */
namespace Obmevel.Graphics.Fonts
{
    internal class Dummy : NamedFont
    {
        public Dummy(float size)
            : base(resource.Stream, size, "Dummy")
        {
        }

        private static readonly Utils.EmbeddedResource resource = new Utils.EmbeddedResource("Obmevel.Graphics.Fonts.Dummy.fnt");

    }
}
