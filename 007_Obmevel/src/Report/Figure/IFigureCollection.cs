/*
 * Growable list of figures mirroring IBlockCollection: Buffer and Size give the used range,
 * GrowCapacity sets the growth step, Add returns an index, and Insert, Remove and Clear work by
 * position.
 */
using System;

namespace Obmevel.Report.Figure
{
	// public
	/// <summary>
	/// Коллекция объектов с описанием фигур
	/// </summary>
	public interface IFigureCollection
	{
		IFigure[] Buffer { get; }
		int Size { get; }
		int GrowCapacity { set; get; }
		IFigure this[int index] { set; get; }
		int Add(IFigure value);
		void Add(IFigure[] buffer);
		void Add(IFigure[] buffer, int size);
		void Add(IFigure[] buffer, int offset, int size);
		void Insert(IFigure value, int index);
		void Insert(IFigure[] buffer, int index);
		void Insert(IFigure[] buffer, int size, int index);
		void Insert(IFigure[] buffer, int offset, int size, int index);
		void Remove(int index);
		void Remove(int index, int count);
		void Clear();
	}
}
