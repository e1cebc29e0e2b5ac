/*
 * Records a vector path as an ordered list of move, line, cubic curve and close commands plus a
 * fill mode, and converts that list into other forms. These are a replay onto an IGraphics target,
 * a cached GDI+ GraphicsPath, a text form, a bounding rectangle and a deep copy. Playback and
 * ToNative walk the list alike, tracking the open figure's start and the current point. A line or
 * curve therefore begins where the last segment ended, and a close draws back to the start. The
 * command list and each command's coordinates stay editable through Commands. The native path is
 * built once per platform and then returned as is.
 */
using System;
using System.Collections.Generic;
using Obmevel.Utils;
using SD2D = System.Drawing.Drawing2D;
using ST = System.Text;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents a path.</summary>
 */
public class Path
{

/// <summary>
/// Each command reports this tag, and the walkers switch on it to cast back to the concrete class.
/// </summary>
public enum CommandType
{
	MoveTo, LineTo, CurveTo, ClosePath
}

/// <summary>
/// Maps one-to-one onto the GDI+ fill mode in ToNative; Winding also adds the "F 1 " prefix in
/// ToString.
/// </summary>
public enum FillMode
{
	Alternate, Winding
}

public interface ICommand
{
	CommandType Type { get; }
	/// <summary>
	/// Returns a new command with the same coordinates; Path.Clone relies on it for a deep copy.
	/// </summary>
	ICommand Clone();
}

public class CommandCollection: List<ICommand>
{
	public CommandCollection() {}
}

public class MoveToCommand: ICommand
{
	float _x;
	float _y;
	
	public MoveToCommand(float x, float y)
	{
		_x = x;
		_y = y;
	}

	public CommandType Type { get { return CommandType.MoveTo; } }

	public float X { get { return _x; } set { _x = value; } }

	public float Y { get { return _y; } set { _y = value; } }
	
	public ICommand Clone()
	{
		return new MoveToCommand(_x, _y);
	}
} //MoveToCommand class

public class LineToCommand: ICommand
{
	float _x;
	float _y;
	
	public LineToCommand(float x, float y)
	{
		_x = x;
		_y = y;
	}

	public CommandType Type { get { return CommandType.LineTo; } }

	public float X { get { return _x; } set { _x = value; } }

	public float Y { get { return _y; } set { _y = value; } }

	public ICommand Clone()
	{
		return new LineToCommand(_x, _y);
	}
} //LineToCommand class

/// <summary>
/// Stores the two control points and the end point of a cubic Bezier; its start is whatever the
/// current point is when the command is replayed.
/// </summary>
public class CurveToCommand: ICommand
{
	float _x1;
	float _y1;
	float _x2;
	float _y2;
	float _x3;
	float _y3;
	
	public CurveToCommand(float x1, float y1, float x2, float y2, float x3, float y3)
	{
		_x1 = x1;
		_y1 = y1;
		_x2 = x2;
		_y2 = y2;
		_x3 = x3;
		_y3 = y3;
	}

	public CommandType Type { get { return CommandType.CurveTo; } }

	public float X1 { get { return _x1; } set {_x1 = value; } }

	public float Y1 { get { return _y1; } set {_y1 = value; } }

	public float X2 { get { return _x2; } set {_x2 = value; } }

	public float Y2 { get { return _y2; } set { _y2 = value; } }

	public float X3 { get { return _x3; } set {_x3 = value; } }

	public float Y3 { get { return _y3; } set { _y3 = value; } }

	public ICommand Clone()
	{
		return new CurveToCommand(_x1, _y1, _x2, _y2, _x3, _y3);
	}
} //CurveToCommand class

public class ClosePathCommand: ICommand
{
	public CommandType Type { get { return CommandType.ClosePath; } }

	public ICommand Clone()
	{
		return new ClosePathCommand();
	}
} //ClosePathCommand class


FillMode _mode;
CommandCollection _commands;

/// <summary>
/// Native path cache indexed by the integer value of Native.Platform, allocated on the first
/// ToNative call.
/// </summary>
private object[] _nativePaths;


public Path()
{
	_mode = FillMode.Alternate;
	_commands = new CommandCollection();
}

public FillMode Mode { get { return _mode; } set { _mode = value; } }

public CommandCollection Commands { get { return _commands; } }


public void MoveTo(float x, float y)
{
	_commands.Add(new MoveToCommand(x, y));
}

public void LineTo(float x, float y)
{
	_commands.Add(new LineToCommand(x, y));
}

public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
{
	_commands.Add(new CurveToCommand(x1, y1, x2, y2, x3, y3));
}

public void ClosePath()
{
	_commands.Add(new ClosePathCommand());
}

/// <summary>
/// Replays the commands onto the target. A LineTo or CurveTo with no open figure starts one at the
/// current point, and ClosePath draws an explicit line back to the figure's MoveTo before closing.
/// </summary>
internal void Playback(IGraphics graphics)
{
	// bHasPath is true while a figure is open, x0,y0 is that figure's start, and xr,yr is the
	// current point.
	bool bHasPath = false;
	float x0 = 0, y0 = 0;
	float xr = 0, yr = 0;

	foreach (ICommand cmd in _commands)
	{
		switch (cmd.Type)
		{
		case CommandType.MoveTo:
		{
			MoveToCommand mt = (MoveToCommand)cmd;
			// Each MoveTo starts a new figure there, and ClosePath returns to it.
			x0 = mt.X;
			y0 = mt.Y;
			graphics.MoveTo(x0, y0);
			bHasPath = true;
			xr = mt.X;
			yr = mt.Y;
		}
			break;
		case CommandType.LineTo:
		{
			LineToCommand lt = (LineToCommand)cmd;
			if (!bHasPath)
			{
				graphics.MoveTo(xr, yr);
				bHasPath = true;
			}
			graphics.LineTo(lt.X, lt.Y);
			xr = lt.X;
			yr = lt.Y;
		}
			break;
		case CommandType.CurveTo:
		{
			CurveToCommand ct = (CurveToCommand)cmd;
			if (!bHasPath)
			{
				graphics.MoveTo(xr, yr);
				bHasPath = true;
			}
			graphics.CurveTo(ct.X1, ct.Y1, ct.X2, ct.Y2, ct.X3, ct.Y3);
			xr = ct.X3;
			yr = ct.Y3;
		}
			break;
		case CommandType.ClosePath:
			if (bHasPath)
			{
				graphics.LineTo(x0, y0);
				graphics.ClosePath();
				bHasPath = false;
			}

			// This runs even when no figure was open, so a following LineTo or CurveTo starts a
			// new figure at the last figure's start point.
			xr = x0;
			yr = y0;
			break;
		}
	}
}

/// <summary>
/// Takes the min and max over the stored points. A curve that follows another point adds both
/// control points and its end point, so the box can be larger than the drawn curve. ClosePath adds
/// nothing, and an empty path gives a zero rectangle at 0,0. For example, MoveTo(1,2) then
/// LineTo(4,-1) gives x 1..4 and y -1..2, so the result is Rectangle(1,-1,3,3).
/// </summary>
public Rectangle GetBounds()
{
	float xMin = 0;
	float yMin = 0;
	float xMax = 0;
	float yMax = 0;

	bool bFirst = true;

	foreach (ICommand cmd in _commands)
	{
		switch (cmd.Type)
		{
		case CommandType.MoveTo:
		{
			MoveToCommand mt = (MoveToCommand)cmd;
			// The first point seeds all four limits so the initial zeros are not counted as a
			// point.
			if (bFirst)
			{
				xMin = mt.X;
				yMin = mt.Y;
				xMax = xMin;
				yMax = yMin;
				bFirst = false;
			}
			else
			{
				xMin = Math.Min(xMin, mt.X);
				yMin = Math.Min(yMin, mt.Y);
				xMax = Math.Max(xMax, mt.X);
				yMax = Math.Max(yMax, mt.Y);
			}
		}
			break;
		case CommandType.LineTo:
		{
			LineToCommand lt = (LineToCommand)cmd;
			if (bFirst)
			{
				xMin = lt.X;
				yMin = lt.Y;
				xMax = xMin;
				yMax = yMin;
				bFirst = false;
			}
			else
			{
				xMin = Math.Min(xMin, lt.X);
				yMin = Math.Min(yMin, lt.Y);
				xMax = Math.Max(xMax, lt.X);
				yMax = Math.Max(yMax, lt.Y);
			}
		}
			break;
		case CommandType.CurveTo:
		{
			CurveToCommand ct = (CurveToCommand)cmd;
			if (bFirst)
			{
				xMin = ct.X1;
				yMin = ct.Y1;
				xMax = xMin;
				yMax = yMin;
				bFirst = false;
			}
			else
			{
				xMin = Math.Min(xMin, ct.X1);
				yMin = Math.Min(yMin, ct.Y1);
				xMax = Math.Max(xMax, ct.X1);
				yMax = Math.Max(yMax, ct.Y1);

				xMin = Math.Min(xMin, ct.X2);
				yMin = Math.Min(yMin, ct.Y2);
				xMax = Math.Max(xMax, ct.X2);
				yMax = Math.Max(yMax, ct.Y2);

				xMin = Math.Min(xMin, ct.X3);
				yMin = Math.Min(yMin, ct.Y3);
				xMax = Math.Max(xMax, ct.X3);
				yMax = Math.Max(yMax, ct.Y3);
			}
		}
			break;
		}
	}

	return new Rectangle(xMin, yMin, xMax - xMin, yMax - yMin);
}

/// <summary>
/// Each command is cloned, so editing the copy's coordinates leaves this path unchanged. The native
/// cache is not copied and is rebuilt when needed.
/// </summary>
public Path Clone()
{
	Path path = new Path();
	path._mode = _mode;

	foreach (ICommand cmd in _commands)
		path.Commands.Add(cmd.Clone());

	return path;
}

/// <summary>
/// Writes "M x, y" for moves and "Z" for closes. "L" or "C" is written only when the command type
/// changes, followed by coordinate pairs, with single spaces between commands. For example, MoveTo,
/// LineTo, LineTo, ClosePath gives "M x, y L x, y x, y Z".
/// </summary>
public override string ToString()
{
	CharBuffer cb = new CharBuffer();

	if (_mode == FillMode.Winding)
		cb.Add("F 1 ");

	// Starting from MoveTo ensures that a first line or curve still gets its letter.
	CommandType prevType = CommandType.MoveTo;

	int k = _commands.Count;
	foreach (ICommand cmd in _commands)
	{
		switch (cmd.Type)
		{
		case CommandType.MoveTo:
		{
			MoveToCommand mt = (MoveToCommand)cmd;
			cb.Add("M ");
			cb.Add(Converter.ToString(mt.X, 3));
			cb.Add(", ");
			cb.Add(Converter.ToString(mt.Y, 3));
		}
			break;
		case CommandType.LineTo:
		{
			LineToCommand lt = (LineToCommand)cmd;
			if (prevType != CommandType.LineTo)
				cb.Add("L ");
			cb.Add(Converter.ToString(lt.X, 3));
			cb.Add(", ");
			cb.Add(Converter.ToString(lt.Y, 3));
		}
			break;
		case CommandType.CurveTo:
		{
			CurveToCommand ct = (CurveToCommand)cmd;
			if (prevType != CommandType.CurveTo)
				cb.Add("C ");
			cb.Add(Converter.ToString(ct.X1, 3));
			cb.Add(", ");
			cb.Add(Converter.ToString(ct.Y1, 3));
			cb.Add(" ");
			cb.Add(Converter.ToString(ct.X2, 3));
			cb.Add(", ");
			cb.Add(Converter.ToString(ct.Y2, 3));
			cb.Add(" ");
			cb.Add(Converter.ToString(ct.X3, 3));
			cb.Add(", ");
			cb.Add(Converter.ToString(ct.Y3, 3));
		}
			break;
		case CommandType.ClosePath:
			cb.Add("Z");
			break;
		}
		// k counts down the commands still to write, so no space follows the last one.
		if (--k > 0)
			cb.Add(' ');
		prevType = cmd.Type;
	}
	return cb.ToString();
}

internal virtual object ToNative(Native.Platform platform)
{
	object native = null;

	if (_nativePaths != null)
		native = _nativePaths[(int)platform];
	else
		_nativePaths = new object[Native.PlatformCount];

	if (native != null)
		return native;

	switch (platform)
	{
	case Native.Platform.GDIPlus:
	{
		// GDI+ segments take explicit start points, so xr,yr must hold the end of the previous
		// segment. The open-figure and close rules match Playback.
		SD2D.GraphicsPath gp = new SD2D.GraphicsPath();

		bool bHasPath = false;
		float x0 = 0, y0 = 0;
		float xr = 0, yr = 0;

		foreach (ICommand cmd in _commands)
		{
			switch (cmd.Type)
			{
			case CommandType.MoveTo:
			{
				MoveToCommand mt = (MoveToCommand)cmd;
				x0 = mt.X;
				y0 = mt.Y;
				// StartFigure leaves the previous figure unclosed; only a ClosePath command closes
				// one.
				gp.StartFigure();
				bHasPath = true;
				xr = mt.X;
				yr = mt.Y;
			}
				break;
			case CommandType.LineTo:
			{
				LineToCommand lt = (LineToCommand)cmd;
				if (!bHasPath)
				{
					gp.StartFigure();
					bHasPath = true;
				}
				gp.AddLine(xr, yr, lt.X, lt.Y);
				xr = lt.X;
				yr = lt.Y;
			}
				break;
			case CommandType.CurveTo:
			{
				CurveToCommand ct = (CurveToCommand)cmd;
				if (!bHasPath)
				{
					gp.StartFigure();
					bHasPath = true;
				}
				gp.AddBezier(xr, yr, ct.X1, ct.Y1, ct.X2, ct.Y2, ct.X3, ct.Y3);
				xr = ct.X3;
				yr = ct.Y3;
			}
				break;
			case CommandType.ClosePath:
				if (bHasPath)
				{
					// The closing line runs from the current point back to the start, even when
					// the two already coincide.
					gp.AddLine(xr, yr, x0, y0);
					gp.CloseFigure();
					bHasPath = false;
				}

				xr = x0;
				yr = y0;
				break;
			}
		}

		if (_mode == FillMode.Alternate)
			gp.FillMode = SD2D.FillMode.Alternate;
		else
			gp.FillMode = SD2D.FillMode.Winding;
		native = gp;
	}
		break;
	case Native.Platform.Other:
		// Other platforms get null and nothing is cached.
		return null;
	}

	_nativePaths[(int)platform] = native;
	return native;
}

} //Path class

}//namespace
