/*
 * Extends the shared graphics contract with read-only access to a Page.
 */
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Pkcs;
using System.Drawing;

using Obmevel.Graphics;

namespace Obmevel.XPS
{
    /// <summary>
    /// The base is fully qualified because this interface has the same simple name.
    /// </summary>
    internal interface IGraphics : Obmevel.Graphics.IGraphics
    {
        Page Page { get; }
    }
}
