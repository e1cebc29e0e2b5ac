using System;
using Obmevel.Utils;

namespace Obmevel.Report
{
	/// <summary>
	/// Задает набор отступов
	/// </summary>
	public class Spacings
	{
		/// <summary>
		/// All four fields start at zero, so the parameterless constructor gives a set with no
		/// spacing, which ToString reports as null.
		/// </summary>
		private float _left;
		private float _right;
		private float _top;
		private float _bottom;

		#region Конструкторы класса

		/// <summary>
		/// Создает новый набор отступов
		/// </summary>
		public Spacings()
		{
		}

		/// <summary>
		/// Создает новый набор отступов одного размера
		/// </summary>
		/// <param name="value">все отступы</param>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public Spacings(float value)
		{
			// Negative spacing is rejected here and in every setter, so all four fields stay at
			// zero or above.
			if (value < 0) throw new ArgumentOutOfRangeException("value", "[0.0, ...]");

			_left = value;
			_right = value;
			_top = value;
			_bottom = value;
		}

		/// <summary>
		/// Создает новый набор отступов
		/// </summary>
		/// <param name="h">горизонтальные отступы</param>
		/// <param name="v">вертикальные отступы</param>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public Spacings(float h, float v)
		{
			// Both values are checked before any field is assigned, so a bad vertical value leaves
			// nothing half set.
			if (h < 0) throw new ArgumentOutOfRangeException("h", "[0.0, ...]");
			if (v < 0) throw new ArgumentOutOfRangeException("v", "[0.0, ...]");

			_left = h;
			_right = h;
			_top = v;
			_bottom = v;
		}

		/// <summary>
		/// Создает новый набор отступов
		/// </summary>
		/// <param name="left">левый отступ</param>
		/// <param name="right">правый отступ</param>
		/// <param name="top">верхний отступ</param>
		/// <param name="bottom">нижний отступ</param>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public Spacings(float left, float right, float top, float bottom)
		{
			if (left < 0) throw new ArgumentOutOfRangeException("left", "[0.0, ...]");
			if (right < 0) throw new ArgumentOutOfRangeException("right", "[0.0, ...]");
			if (top < 0) throw new ArgumentOutOfRangeException("top", "[0.0, ...]");
			if (bottom < 0) throw new ArgumentOutOfRangeException("bottom", "[0.0, ...]");

			_left = left;
			_right = right;
			_top = top;
			_bottom = bottom;
		}

		#endregion

		#region Свойства класса

		/// <summary>
		/// Задает величину всех отступов
		/// </summary>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public float All
		{
			// This property can only be set; reading back needs the individual sides.
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException(null, "[0.0, ...]");

				_left = value;
				_right = value;
				_top = value;
				_bottom = value;
			}
		}

		/// <summary>
		/// Задает величину горизонтальных отступов
		/// </summary>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public float Horizontal
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException(null, "[0.0, ...]");

				_left = value;
				_right = value;
			}
		}

		/// <summary>
		/// Задает величину вертикальных отступов
		/// </summary>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public float Vertical
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException(null, "[0.0, ...]");

				_top = value;
				_bottom = value;
			}
		}

		/// <summary>
		/// Объявляет величину левого отступа
		/// </summary>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public float Left
		{
			get
			{
				return _left;
			}
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException(null, "[0.0, ...]");

				_left = value;
			}
		}

		/// <summary>
		/// Объявляет величину правого отступа
		/// </summary>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public float Right
		{
			get
			{
				return _right;
			}
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException(null, "[0.0, ...]");

				_right = value;
			}
		}

		/// <summary>
		/// Объявляет величину верхнего отступа
		/// </summary>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public float Top
		{
			get
			{
				return _top;
			}
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException(null, "[0.0, ...]");

				_top = value;
			}
		}

		/// <summary>
		/// Объявляет величину нижнего отступа
		/// </summary>
		/// <exception cref="ArgumentOutOfRangeException"></exception>
		public float Bottom
		{
			get
			{
				return _bottom;
			}
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException(null, "[0.0, ...]");

				_bottom = value;
			}
		}

		#endregion

		#region public Methods

		/// <summary>
		/// Возвращает строку, описывающую объект. 
		/// </summary>
		/// <returns>Строка, описывающая объект</returns>
		public override string ToString()
		{
			// An all-zero set returns null rather than text, so callers can omit the attribute;
			// Parse does not accept null back.
			if (_left == 0 && _right == 0 && _top == 0 && _bottom == 0) return null;

			string s;
			// The shortest form that Parse can read back is chosen: one value when all sides
			// match, two when left equals right and top equals bottom, otherwise four.
			if (_left == _right && _top == _bottom)
			{
				if (_left == _top)
				{
					s = Converter.ToString(_left, 3);
				}
				else
				{
					// Example: left = right = 5 and top = bottom = 10 gives "5, 10", the
					// horizontal value first, matching the two-argument constructor.
					s = Converter.ToString(_left, 3) + ", " + Converter.ToString(_top, 3);
				}
			}
			else
			{
				// The four-value order is left, right, top, bottom, the same order Parse passes to
				// the four-argument constructor.
				s = Converter.ToString(_left, 3) + ", " + Converter.ToString(_right, 3) + ", " + Converter.ToString(_top, 3) + ", " + Converter.ToString(_bottom, 3);
			}

			return s;
		}

		/// <summary>
		/// Анализирует текстовое описание и создает объект
		/// </summary>
		/// <param name="s">Текстовое описание расположения</param>
		/// <returns>Набор отступов</returns>
		public static Spacings Parse(string s)
		{
			// Null or empty text throws instead of giving a zero set; a zero set has no text form
			// of its own.
			if (string.IsNullOrEmpty(s)) throw new ArgumentException("s");

			string[] ss = Converter.Split(s);
			switch (ss.Length)
			{
				// The number of parts chooses the constructor: one for all sides, two for
				// horizontal then vertical, four for each side.
				case 1: return new Spacings(Converter.ToPoints(ss[0]));
				case 2: return new Spacings(Converter.ToPoints(ss[0]), Converter.ToPoints(ss[1]));
				case 4: return new Spacings(Converter.ToPoints(ss[0]), Converter.ToPoints(ss[1]), Converter.ToPoints(ss[2]), Converter.ToPoints(ss[3]));
			}

			// A count of three, or more than four, falls through to a zero set without any error.
			return new Spacings();
		}

		#endregion
	}
}
