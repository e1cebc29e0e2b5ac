/*
 * Single-byte element tags, each the ASCII code of a digit; for example, Info is '0', byte 48.
 */
namespace Obmevel.LEAF
{
	internal static class Elements
	{
		public const byte Info = (byte)'0';
		public const byte Bookmarks = (byte)'1';
		public const byte Font = (byte)'2';
		public const byte Brush = (byte)'3';
		public const byte Pen = (byte)'4';
		public const byte Image = (byte)'5';
		public const byte Page = (byte)'6';
		public const byte EOF = (byte)'7';
	}
}
