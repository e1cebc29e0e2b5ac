using System;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Представляет текстовое слово.
	/// </summary>
	class Word : Unit
	{
		protected Utils.CharBuffer _text;

		/// <summary>
		/// создает слово с заданным стилем.
		/// </summary>
		/// <param name="style"></param>
		public Word(Style style, Hyperlink hyperlink) : base(style, hyperlink)
		{
			// Each word starts with its own empty buffer. Text returns this same instance, so
			// callers fill the word by appending to it directly.
			_text = new Utils.CharBuffer();
		}

		/// <summary>
		/// Тип блока - Слово
		/// </summary>
		public override UnitType Type { get { return UnitType.Word; } }

		/// <summary>
		/// Текст слова
		/// </summary>
		public Utils.CharBuffer Text { get { return _text; } }
	}
}
