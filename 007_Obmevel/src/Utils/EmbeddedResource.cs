/*
 * Loads a manifest resource from the assembly that defines this class, passes it through
 * Compressor.Inflate on first access, and caches the resulting stream for all later reads.
 */
using System.IO;
using System.Reflection;

namespace Obmevel.Utils
{
  internal class EmbeddedResource
  {
    private string _path;
    private MemoryStream _stream;

    public EmbeddedResource(string path)
    {
      _path = path;
    }

    public MemoryStream Stream
    {
      get
      {
        if (_stream == null)
        {
          _stream = Compressor.Inflate(GetType().Assembly.GetManifestResourceStream(_path));
        }
        return _stream;
      }
    }
  }
}
