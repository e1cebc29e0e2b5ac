using System;
using System.Collections.Generic;

namespace Obmevel.Utils.Unicode.Bidi
{
	internal abstract class Engine<T>
	{
		protected T[] _buffer;
		protected int _capacity;
		protected int _length;

		protected bool _ordinary;

		// flags
		protected bool _hasArabic;
		protected bool _hasNSM;
		protected bool _hasDirectionalMarks;

		// params
		protected sbyte _baseLevel; // base embedding level

		// source data (not modified during processing)
		protected BidiType[] _initialTypes; // list of types before processing

		// receivers of processing results
		protected BidiType[] _resultTypes; // list of types after BD13
		protected sbyte[] _resultLevels; // list of resolved levels

		/// <summary>
		/// Initializes this engine.
		/// </summary>
		/// <returns> Ordinary mask of source text </returns>
		protected abstract byte Init();

		/// <summary>
		/// Constructs a engine.
		/// </summary>
		/// <param name="buffer"> Reference to source text buffer </param>
		/// <param name="length"> Length of source text buffer </param>
		public Engine(T[] buffer, int length)
		{
			_buffer = buffer;
			_length = length;
			_capacity = _length;
			_initialTypes = new BidiType[_capacity];
			byte mask = Init();

			// flags  
			_ordinary = !((mask & Defs.OrdinaryMask) == Defs.OrdinaryMask);
			_hasArabic = ((mask & Defs.ArabictMask) == Defs.ArabictMask);
			_hasNSM = ((mask & Defs.NSMMask) == Defs.NSMMask);
			_hasDirectionalMarks = ((mask & Defs.DirectionalMarkMask) == Defs.DirectionalMarkMask);
		}

		/// <summary>
		/// Ordinary mask of source text.
		/// </summary>
		public bool Ordinary
		{
			get { return _ordinary; }
		}

		/// <summary>
		/// Indicates whether source text contain any arabic symbols.
		/// </summary>
		public bool HasArabic
		{
			get { return _hasArabic; }
		}

		/// <summary>
		/// Indicates whether source text contain any NSM symbols.
		/// </summary>
		public bool HasNSM
		{
			get { return _hasNSM; }
		}

		/// <summary>
		/// Length of processed text.
		/// </summary>
		public int Length
		{
			get { return _length; }
		}

		/// <summary>
		/// Reference to internal buffer of processed text.
		/// </summary>
		public T[] Buffer
		{
			get { return _buffer; }
		}

		/// <summary>
		/// Array of BidiTypes of each character in source text.
		/// </summary>
		public BidiType[] InitialTypes
		{
			get { return _initialTypes; }
		}

		/// <summary>
		/// Array of BidiTypes of each character in text after processing.
		/// </summary>
		public BidiType[] ResultTypes
		{
			get { return _resultTypes; }
		}

		/// <summary>
		/// Array of embedding levels of each character in text after processing.
		/// </summary>
		public sbyte[] ResultLevels
		{
			get { return _resultLevels; }
		}

		/// <summary>
		/// Runs a engine with specified text direction.
		/// </summary>
		public void Run(BaseDirection direction)
		{
			//Determine base level
			switch (direction)
			{
				case BaseDirection.LTR:
					_baseLevel = 0;
					break;

				case BaseDirection.RTL:
					_baseLevel = 1;
					break;

				case BaseDirection.Unknown:
					_baseLevel = 0;

					// With no forced direction, the first strong character decides the base level:
					// L keeps 0, R or AL gives 1, and text with no strong character stays at 0.
					for (int i = 0; i < _length; i++)
					{
						BidiType initialType = _initialTypes[i];

						if (initialType == BidiType.L)
							break;

						if (initialType == BidiType.R || initialType == BidiType.AL)
						{
							_baseLevel = 1;
							break;
						}
					}

					break;
			}

			// The shortcut is taken only for base level 0; an RTL paragraph always runs the full
			// resolution even if the mask marks the text ordinary.
			_ordinary &= (_baseLevel == 0);

			if (_ordinary)
			{
				if (_hasDirectionalMarks)
					RemoveDirectionalMarks();

				return;
			}

			_resultTypes = new BidiType[_capacity];
			_resultLevels = new sbyte[_capacity];

			ProcessEmbeddings();

			//Find runs and send them to resolvers
			int i1 = 0;
			sbyte lastLevel = _baseLevel;

			// Splits the text into maximal runs of equal level; each run is resolved on its own,
			// in weak, neutral, implicit order, because each step reads the types the previous one
			// wrote.
			while (i1 < _length)
			{
				sbyte level = _resultLevels[i1];
				// The start-of-run type comes from the higher of this run's level and the previous
				// run's level (the base level for the first run); the end-of-run type uses the
				// next run's level, or the base level at the end of text.
				BidiType sor = GetLevelType(Math.Max(lastLevel, level));

				int j = i1 + 1;
				sbyte nextLevel = _baseLevel;
				for (; j < _length; j++)
				{
					sbyte l = _resultLevels[j];
					if (l != level)
					{
						nextLevel = l;
						break;
					}

				}

				BidiType eor = GetLevelType(Math.Max(nextLevel, level));

				ResolveWeakTypes(i1, j, sor, eor);
				ResolveNeutralTypes(i1, j, sor, eor, level);
				ResolveImplicitLevels(i1, j, level);

				i1 = j;
				lastLevel = level;
			}

			if (_hasDirectionalMarks)
				RemoveDirectionalMarks();

			// Runs after RemoveDirectionalMarks, so NSM positions are searched in the already
			// compacted arrays.
			if (_hasNSM)
				InvertNonspacingMarks();
		}

		/// <summary>
		/// Resolves explicit/embedded levels and directions. Removes explicit codes.
		/// </summary>
		private void ProcessEmbeddings()
		{
			bool requiredDeletion = false;

			Stack<int> stack = new Stack<int>(); // saved embedding levels
			Stack<OverrideStatus> overstack = new Stack<OverrideStatus>(); // saved override statuses

			int embeddingLevel = _baseLevel;
			OverrideStatus status = OverrideStatus.Neutral;

			for (int i = 0; i < _length; i++)
			{
				BidiType initialType = _initialTypes[i];
				BidiType resultType = initialType;

				switch (initialType)
				{
					case BidiType.LRE:
					case BidiType.LRO:
						requiredDeletion = true;

						// LRE/LRO raise the level to the next even value; the check keeps the
						// result within the level ceiling, and an overflowing code is still marked
						// for deletion but changes nothing.
						if (embeddingLevel >= 59)
							break;

						// save stack
						stack.Push(embeddingLevel);
						overstack.Push(status);

						// Setting bit 0 then adding one gives the next even level greater than the
						// current one: 0 becomes 2, 1 becomes 2, 2 becomes 4.
						embeddingLevel |= 1;
						embeddingLevel++;

						if (initialType == BidiType.LRE)
							status = OverrideStatus.Neutral;
						else
							status = OverrideStatus.LTR;

						break;

					case BidiType.RLE:
					case BidiType.RLO:
						requiredDeletion = true;

						// RLE/RLO raise the level to the next odd value; past the ceiling the code
						// is ignored apart from being marked for deletion.
						if (embeddingLevel >= 60)
							break;

						stack.Push(embeddingLevel);
						overstack.Push(status);

						// Adding one then setting bit 0 gives the next odd level greater than the
						// current one: 0 becomes 1, 1 becomes 3, 2 becomes 3.
						embeddingLevel++;
						embeddingLevel |= 1;

						if (initialType == BidiType.RLE)
							status = OverrideStatus.Neutral;
						else
							status = OverrideStatus.RTL;

						break;

					case BidiType.PDF:
						requiredDeletion = true;

						// restore stack
						if (stack.Count > 0)
							embeddingLevel = stack.Pop();

						if (overstack.Count > 0)
							status = overstack.Pop();

						break;

					case BidiType.J:
						resultType = BidiType.R;
						break;

					case BidiType.LRM:
						resultType = BidiType.L;
						break;

					case BidiType.RLM:
						resultType = BidiType.R;
						break;

					case BidiType.BN:
						requiredDeletion = true;
						break;
				}

				//Set result levels
				if (status == OverrideStatus.Neutral)
					_resultTypes[i] = resultType;
				else
					if (status == OverrideStatus.LTR)
					_resultTypes[i] = BidiType.L;
				else
					_resultTypes[i] = BidiType.R;

				// Explicit codes still receive a level and type here; RemoveExplicitCodes drops
				// them afterwards, so the arrays stay index-aligned until then.
				_resultLevels[i] = (sbyte)embeddingLevel;
			}

			if (requiredDeletion)
				RemoveExplicitCodes();

		}

		private void RemoveExplicitCodes()
		{
			int i;
			int j = 0;

			for (i = 0; i < _length; i++)
			{
				BidiType initialType = _initialTypes[i];

				// Compacts all four arrays in step with one write index, so each kept character
				// keeps its own type and level; _length shrinks to the kept count.
				if (!Defs.ExplicitCodeMap[(int)initialType])
				{
					// Copy 
					_buffer[j] = _buffer[i];
					_initialTypes[j] = _initialTypes[i];
					_resultTypes[j] = _resultTypes[i];
					_resultLevels[j] = _resultLevels[i];

					j++;
				}
			}

			_length = j;
		}

		private void RemoveDirectionalMarks()
		{
			int i;
			int j = 0;

			for (i = 0; i < _length; i++)
			{
				BidiType initialType = _initialTypes[i];

				if (!Defs.DirectionalMarkMap[(int)initialType])
				{
					// Copy 
					_buffer[j] = _buffer[i];


					_initialTypes[j] = _initialTypes[i];
					// In the ordinary path the result arrays were never allocated, so only the
					// buffer and initial types are compacted.
					if (!_ordinary)
					{
						_resultTypes[j] = _resultTypes[i];
						_resultLevels[j] = _resultLevels[i];
					}

					j++;
				}
			}

			_length = j;

			_hasDirectionalMarks = false;
		}

		#region invert nonspacing marks (resolve reflections)

		/// <summary>
		/// Resolves reflections.
		/// </summary>
		private void InvertNonspacingMarks()
		{
			// Scans backwards; for an NSM at an odd level, the preceding non-NSM base character
			// and the marks after it are reversed as one block, so the marks stay with their base
			// when the run is displayed reversed. The scan then resumes before that block. If an
			// even-level character is hit first, nothing is reversed.
			for (int i = _length - 1; i >= 0; i--)
			{
				// Find NSM
				if (_initialTypes[i] != BidiType.NSM)
					continue;

				// Odd level?
				if (GetLevelType(_resultLevels[i]) != BidiType.R)
					continue;

				// Find start sequence
				int j = i - 1;

				for (; j >= 0; j--)
				{
					// Even level?
					if (GetLevelType(_resultLevels[j]) == BidiType.L)
						break;

					if (_initialTypes[j] != BidiType.NSM)
					{
						Invert(j, i - j + 1);
						break;
					}
				}

				i = j;
			}
		}

		#endregion

		#region resolve weak types (W1...W7)
		void ResolveWeakTypes(int start, int end, BidiType sor, BidiType eor)
		{
			// W1: NSM
			BidiType prev = sor;
			for (int i = start; i < end; i++)
			{
				BidiType type = _resultTypes[i];
				if (type == BidiType.NSM)
					_resultTypes[i] = prev;
				else
					prev = type;
			}

			// W2: EN to AN
			for (int i = start; i < end; i++)
			{
				if (_resultTypes[i] == BidiType.EN)
				{
					// W2 looks back only to the run start; the nearest strong type decides, and
					// only AL turns EN into AN. With no strong type before it, EN stays.
					for (int j = i - 1; j >= start; j--)
					{
						BidiType type = _resultTypes[j];
						if (type == BidiType.AL || type == BidiType.L || type == BidiType.R)
						{
							if (type == BidiType.AL)
								_resultTypes[i] = BidiType.AN;

							break;
						}
					}
				}
			}

			//W3: AL to R
			for (int i = start; i < end; i++)
				if (_resultTypes[i] == BidiType.AL)
					_resultTypes[i] = BidiType.R;

			// W4: ES and CS rules
			for (int i = start + 1; i < end - 1; i++)
			{
				BidiType type = _resultTypes[i];

				// When ES or CS, check context of characters
				if (type != BidiType.ES && type != BidiType.CS)
					continue;

				BidiType prevType = _resultTypes[i - 1];
				BidiType nextType = _resultTypes[i + 1];

				if (prevType == BidiType.EN && nextType == BidiType.EN)
				{
					_resultTypes[i] = BidiType.EN;
					continue;
				}

				if (type == BidiType.CS)
					if (prevType == BidiType.AN && nextType == BidiType.AN)
						_resultTypes[i] = BidiType.AN;
			}

			// W5: ET rule for EN
			for (int i = start; i < end; i++)
			{
				if (_resultTypes[i] == BidiType.ET)
				{
					// record begin of ET-sequence
					int j = i + 1;

					// find end of ET-sequence
					for (; j < end; j++)
					{
						if (_resultTypes[j] != BidiType.ET)
							break;
					}

					BidiType prevType = sor;
					if (i > start)
						prevType = _resultTypes[i - 1];

					BidiType nextType = eor;
					if (j < end)
						nextType = _resultTypes[j];

					// A whole ET sequence becomes EN when a neighbouring character is EN, with sor
					// or eor standing in at the run edges. For example, "$$5" gives EN EN EN.
					if (prevType == BidiType.EN || nextType == BidiType.EN)
						for (; i < j; i++)
							_resultTypes[i] = BidiType.EN;

					// Skips past the sequence already examined; the loop increment then moves one
					// further, which is harmless because position j was the non-ET character.
					i = j;
				}
			}

			//  W6: ES and CS
			// after applying W5!
			for (int i = start; i < end; i++)
			{
				BidiType type = _resultTypes[i];
				if (type == BidiType.CS || type == BidiType.ES || type == BidiType.ET)
					_resultTypes[i] = BidiType.ON;
			}

			// W7: EN to L if prev is L
			for (int i = start; i < end; i++)
			{
				if (_resultTypes[i] != BidiType.EN)
					continue;

				prev = sor;
				for (int j = i - 1; j >= start; j--)
				{
					BidiType type = _resultTypes[j];
					if (type == BidiType.L || type == BidiType.R)
					{
						prev = type;
						break;
					}
				}

				if (prev == BidiType.L)
					_resultTypes[i] = BidiType.L;
			}
		}


		#endregion

		#region resolve neutral types (N1...N2)

		/// <summary>
		///  Resolves neutral types (N1...N2)
		/// </summary>
		void ResolveNeutralTypes(int start, int end, BidiType sor, BidiType eor, sbyte level)
		{
			BidiType e = GetLevelType(level);

			for (int i = start; i < end; i++)
			{
				BidiType type = _resultTypes[i];

				if (Defs.NeutralMap[(int)type])
				{
					int j = i + 1;

					for (; j < end; j++)
					{
						if (!Defs.NeutralMap[(int)_resultTypes[j]])
							break;
					}

					BidiType prevType = sor;
					if (i > start)
					{
						prevType = _resultTypes[i - 1];

						// For neutral resolution, numbers act as R on either side of a neutral
						// sequence.
						if (prevType == BidiType.AN || prevType == BidiType.EN)
							prevType = BidiType.R;
					}

					BidiType nextType = eor;
					if (j < end)
					{
						nextType = _resultTypes[j];

						if (nextType == BidiType.AN || nextType == BidiType.EN)
							nextType = BidiType.R;
					}

					// A neutral sequence takes the direction of its surroundings when both sides
					// agree; otherwise it takes the embedding direction of the run.
					BidiType resolvedType = e;
					if (prevType == nextType)
						resolvedType = prevType;

					for (; i < j; i++)
						_resultTypes[i] = resolvedType;
				}
			}
		}

		#endregion

		#region resolve implicit levels (I1...I2)

		/// <summary>
		/// Resolves implicit levels (I1...I2)
		/// </summary>
		void ResolveImplicitLevels(int start, int end, sbyte level)
		{
			// For all characters with even (left-to-right) embedding direction
			if ((level & 1) == 0)
			{

				for (int i = start; i < end; i++)
				{
					BidiType type = _resultTypes[i];

					if (type != BidiType.L)
					{
						// I1: Even R: level + 1
						if (type == BidiType.R)
						{
							// Implicit levels: at level 2, R becomes 3 and AN/EN become 4; at
							// level 1, L, EN and AN become 2.
							_resultLevels[i] += 1;
						}
						else
						{
							// I1: Even AN/EN: level + 2
							_resultLevels[i] += 2;
						}
					}
				}
			}
			else
			{
				// I2: Odd, L and EN/AN: level + 1
				for (int i = start; i < end; i++)
					if (_resultTypes[i] != BidiType.R)
						_resultLevels[i]++;
			}
		}

		#endregion


		void Grow()
		{
			// Doubling the capacity; a zero capacity grows to one so an empty buffer can still
			// take an insert.
			_capacity = Math.Max(1, _capacity << 1);

			T[] buf = new T[_capacity];

			Array.Copy(_buffer, buf, _length);

			_buffer = buf;

			BidiType[] initialTypes = new BidiType[_capacity];

			Array.Copy(_initialTypes, initialTypes, _length);

			_initialTypes = initialTypes;

			// Result arrays exist only for non-ordinary text, so they are copied only then; Insert
			// and Remove skip them for the same reason.
			if (_ordinary)
				return;

			BidiType[] resultTypes = new BidiType[_capacity];

			Array.Copy(_resultTypes, resultTypes, _length);

			_resultTypes = resultTypes;


			sbyte[] resultLevels = new sbyte[_capacity];

			Array.Copy(_resultLevels, resultLevels, _length);

			_resultLevels = resultLevels;
		}


		public void Insert(int index, T item, BidiType initialType, BidiType resultType, sbyte resultLevel)
		{
			if (index < 0 || index > _length)
				return;

			// A full buffer is replaced by a larger copy, so a reference taken earlier from Buffer
			// no longer sees inserts.
			if (_length >= _capacity)
				Grow();

			int i = index + 1;
			int j = _length - index;

			_length++;

			Array.Copy(_buffer, index, _buffer, i, j);
			Array.Copy(_initialTypes, index, _initialTypes, i, j);
			_buffer[index] = item;
			_initialTypes[index] = initialType;

			if (_ordinary)
				return;

			Array.Copy(_resultTypes, index, _resultTypes, i, j);
			Array.Copy(_resultLevels, index, _resultLevels, i, j);
			_resultTypes[index] = resultType;
			_resultLevels[index] = resultLevel;
		}

		private void Remove(int index)
		{
			if (index < 0 || index >= _length)
				return;

			int i = index + 1;
			int j = _length - i;

			_length--;

			Array.Copy(_buffer, i, _buffer, index, j);
			Array.Copy(_initialTypes, i, _initialTypes, index, j);


			if (_ordinary)
				return;

			Array.Copy(_resultTypes, i, _resultTypes, index, j);
			Array.Copy(_resultLevels, i, _resultLevels, index, j);
		}

		public void Remove(int index, int cnt)
		{
			// Bounds checking
			if (cnt <= 0 || index < 0 || index >= _length)
				return;

			// Clamps the count to the characters left, so removing past the end removes only up to
			// _length.
			if (index + cnt > _length)
				cnt = _length - index;

			int i = index + cnt;
			int j = _length - i;

			_length -= cnt;

			Array.Copy(_buffer, i, _buffer, index, j);
			Array.Copy(_initialTypes, i, _initialTypes, index, j);

			if (_ordinary)
				return;

			Array.Copy(_resultTypes, i, _resultTypes, index, j);
			Array.Copy(_resultLevels, i, _resultLevels, index, j);
		}

		public void Invert(int index, int cnt)
		{
			// Bounds checking
			if (cnt <= 0 || index < 0 || index >= _length)
				return;

			if (index + cnt > _length)
				cnt = _length - index;

			Array.Reverse(_buffer, index, cnt);
			Array.Reverse(_initialTypes, index, cnt);

			if (_ordinary)
				return;

			Array.Reverse(_resultTypes, index, cnt);
			Array.Reverse(_resultLevels, index, cnt);
		}





		/// <summary>
		/// Returns, for the inclusive range start..end, indices relative to start in visual order;
		/// identity when the text is ordinary.
		/// </summary>
		public int[] GetDisplayOrder(int start, int end)
		{
			int i;

			int cnt = (end - start) + 1;

			int[] newOrder = new int[cnt];

			for (i = 0; i < cnt; i++)
				newOrder[i] = i;

			// optimization
			if (_ordinary)
				return newOrder;

			sbyte[] levels = new sbyte[cnt];

			Array.Copy(_resultLevels, start, levels, 0, cnt);

			// Resets the level of WS characters at the end of a text
			// to the paragraph level
			i = cnt - 1;
			// Trailing whitespace takes the paragraph level, so it stays at the logical end of the
			// line rather than moving with the reversed text.
			for (int j = end; j >= start; j--)
			{
				if (!Defs.WhitespaceMap[(int)_initialTypes[j]])
					break;

				levels[i] = _baseLevel;
				i--;
			}

			// find highest and lowest levels
			sbyte highestLevel = 0;
			// lowestLevel tracks only odd levels, so reversal stops at the lowest odd level; for
			// example, with levels 0,1,2 the passes are 2 and then 1.
			sbyte lowestLevel = 63;
			for (i = 0; i < cnt; i++)
			{
				sbyte level = levels[i];

				if (highestLevel < level)
					highestLevel = level;

				if ((level & 1) != 0 && lowestLevel > level)
					lowestLevel = level;
			}

			// reordering
			for (int level = highestLevel; level >= lowestLevel; level--)
			{
				for (i = 0; i < cnt; i++)
				{
					// At each level from highest down, every maximal run at or above that level is
					// reversed; "AB" at level 1 yields order 1,0.
					if (levels[i] >= level)
					{
						// Look for sequence of consecutive values
						int j = i + 1;
						for (; j < cnt; j++)
						{
							if (levels[j] < level)
								break;
						}

						// Reverse this sequence
						Array.Reverse(newOrder, i, j - i);

						// Continue the search
						i = j;
					}
				}
			}

			return newOrder;
		}

		/// <summary>
		/// Returns type of text on them specific embedding level.
		/// </summary>
		/// <param name="level">Embedding level</param>
		/// <returns>BidiType.L if specified level is even or BidiType.R is is odd</returns>
		BidiType GetLevelType(int level)
		{
			if ((level & 1) == 0)
				return BidiType.L;

			return BidiType.R;
		}
	}
}
