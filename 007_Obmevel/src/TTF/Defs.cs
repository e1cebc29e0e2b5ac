namespace Obmevel.TTF
{
	internal static class Defs
	{
		#region Font

		//Flags derived from 
		//http://partners.adobe.com/public/developer/en/font/5178.PDFFontInfo.pdf

		/// <summary>
		/// Stem vertical stroke minimum
		/// </summary>
		public const int StemVerticalMinimum = 50;

		/// <summary>
		/// Stem vertical stroke light
		/// </summary>
		public const int StemVerticalLight = 71;

		/// <summary>
		/// Stem vertical stroke normal
		/// </summary>
		public const int StemVerticalNormal = 109;

		/// <summary>
		/// Stem vertical stroke semibold
		/// </summary>
		public const int StemVerticalSemibold = 135;

		/// <summary>
		/// Stem vertical stroke bold
		/// </summary>
		public const int StemVerticalBold = 165;

		/// <summary>
		/// Stem vertical stroke extrabold
		/// </summary>
		public const int StemVerticalExtrabold = 201;

		/// <summary>
		/// Stem vertical stroke black
		/// </summary>
		public const int StemVerticalBlack = 241;

		/// <summary>
		/// Lookup table for EntrySelector
		/// </summary>
		public static int[] EntrySelector = new int[] {
			0, 0, 1, 1, 2, 2, 2, 2,
			3, 3, 3, 3, 3, 3, 3, 3,
			4, 4, 4, 4, 4, 4, 4, 4,
			4, 4, 4, 4, 4, 4
		};

		/// <summary>
		/// Italic font
		/// </summary>
		public const uint FSSelectionItalic = 0x00000001;

		/// <summary>
		/// Bold font
		/// </summary>
		public const uint FSSelectionBold = 0x00000020;

		/// <summary>
		/// Regular font
		/// </summary>
		public const uint FSSelectionRegular = 0x00000040;

		/// <summary>
		/// All glyphs have the same width
		/// </summary>
		public const uint FixedWidth = 0x00000001;

		/// <summary>
		/// Serif font
		/// </summary>
		public const uint Serif = 0x00000001;

		/// <summary>
		/// Symbolic font
		/// </summary>
		public const uint Symbolic = 0x00000004;

		/// <summary>
		/// Script font
		/// </summary>
		public const uint Script = 0x00000008;

		/// <summary>
		/// Nonsymbolic font
		/// </summary>
		public const uint Nonsymbolic = 0x00000020;

		/// <summary>
		/// Italic font
		/// </summary>
		public const uint Italic = 0x00000040;

		/// <summary>
		/// Synthesized font because it doesn't have a bold font
		/// </summary>
		public const uint ForceBold = 0x00040000;
		#endregion

		/// <summary>
		/// TrueType Collection tag
		/// </summary>
		public static int TagTTC = 0x66637474;

		#region TrueType tags
		/// <summary>
		/// CVT
		/// </summary>
		public static uint TagCVT = 0x63767420;

		/// <summary>
		/// CMap
		/// </summary>
		public static uint TagCMap = 0x636D6170;

		/// <summary>
		/// FPGM
		/// </summary>
		public static uint TagFPGM = 0x6670676D;

		/// <summary>
		/// Glyf
		/// </summary>
		public static uint TagGlyf = 0x676C7966;

		/// <summary>
		/// Head
		/// </summary>
		public static uint TagHead = 0x68656164;

		/// <summary>
		/// HHea
		/// </summary>
		public static uint TagHHea = 0x68686561;

		/// <summary>
		/// HMtx
		/// </summary>
		public static uint TagHMtx = 0x686D7478;

		/// <summary>
		/// Loca
		/// </summary>
		public static uint TagLoca = 0x6C6F6361;

		/// <summary>
		/// MaxP
		/// </summary>
		public static uint TagMaxP = 0x6D617870;

		/// <summary>
		/// Name
		/// </summary>
		public static uint TagName = 0x6E616D65;

		/// <summary>
		/// OS/2
		/// </summary>
		public static uint TagOS2 = 0x4F532F32;

		/// <summary>
		/// Post
		/// </summary>
		public static uint TagPost = 0x706F7374;

		/// <summary>
		/// Prep
		/// </summary>
		public static uint TagPrep = 0x70726570;
		#endregion

		#region OpenType tags
		/// <summary>
		/// CFF
		/// </summary>
		public static uint TagCFF = 0x43464620;
		#endregion

		#region Uncategorized tags
		/// <summary>
		/// RestrictedEmbedding
		/// </summary>
		public const ushort RestrictedEmbedding = 0x0002;

		/// <summary>
		/// PreviewAndPrintEmbedding
		/// </summary>
		public const ushort PreviewAndPrintEmbedding = 0x0004;

		/// <summary>
		/// EditableEmbedding
		/// </summary>
		public const ushort EditableEmbedding = 0x0008;

		/// <summary>
		/// Arg1And2AreWords
		/// </summary>
		public const uint Arg1And2AreWords = 0x0001;

		/// <summary>
		/// WeHaveAScale
		/// </summary>
		public const uint WeHaveAScale = 0x0008;

		/// <summary>
		/// MoreComponents
		/// </summary>
		public const uint MoreComponents = 0x0020;

		/// <summary>
		/// WeHaveAnXAndYScale
		/// </summary>
		public const uint WeHaveAnXAndYScale = 0x0040;

		/// <summary>
		/// WeHaveATwoByTwo
		/// </summary>
		public const uint WeHaveATwoByTwo = 0x0080;
		#endregion

		#region Structural codes
		/// <summary>
		/// Font platforms
		/// </summary>
		public static class FontPlatform
		{
			/// <summary>
			/// Apple
			/// </summary>
			public const int Apple = 0;

			/// <summary>
			/// Mac
			/// </summary>
			public const int Mac = 1;

			/// <summary>
			/// ISO
			/// </summary>
			public const int ISO = 2;

			/// <summary>
			/// Win
			/// </summary>
			public const int Win = 3;
		}

		/// <summary>
		/// Ms font encoding Ids
		/// </summary>
		public static class WinEncodingId
		{
			public const int Symbol = 0;
			public const int Text = 1;
		}
		#endregion

		/// <summary>
		/// Maximum name record Id
		/// </summary>
		public const int MaxNameRecords = 7;
	}
}
