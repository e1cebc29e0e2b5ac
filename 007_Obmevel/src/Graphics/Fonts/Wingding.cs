/*
 * Provides a font whose glyph data comes from an embedded resource, inflated once into a stream
 * shared by every Wingding instance. Each constructor passes that same stream and the requested
 * size to the Font base, so all sizes read one decompressed copy.
 */
using System.IO;
using System.Reflection;
using Obmevel.Utils;

namespace Obmevel.Graphics.Fonts
{
    public class Wingding : Font, IResource
    {
        #region IResource 成员

        public string ResourceName
        {
            get { return "Wingding"; }
        }

        #endregion

        #region 资源块
        /// <summary>
        /// 解码
        /// </summary>
        private class Resource
        {
            private Stream _stream;

            public Resource()
            {
                _stream = new Obmevel.Utils.Inflater.Engine().Inflate(
                    this.GetType().Assembly.GetManifestResourceStream("Obmevel.Graphics.Fonts.Wingding.fnt"));
            }

            public Stream Stream
            {
                get { return _stream; }
            }
        }

        /// <summary>
        /// The static initializer runs the inflation on first use of the class; if it throws, no
        /// Wingding can be constructed.
        /// </summary>
        private static Resource _resource = new Resource();
        #endregion

        public Wingding(float size)
            : base(_resource.Stream, size)
        { }
    }
}
