using System;
using System.IO;
using System.Reflection;

namespace Obmevel.Report.Data
{
	/// <summary>
	/// Binds an element to a value of its data context: Path names a property chain of the data
	/// object ("Customer.Name"), an empty path binds the data object itself. Source, when set,
	/// replaces the element's own context.
	/// </summary>
	public class DataBinding
	{
		private IDataContext _source;
		private string _path;
		private string _format;
		private IValueFormatter _formatter;

		public DataBinding(string path)
			: this(null, path, null, null)
		{
		}

		public DataBinding(IDataContext source, string path, string format, IValueFormatter formatter)
		{
			_source = source;
			_path = path;
			_format = format;
			_formatter = formatter;
		}

		public IDataContext Source { get { return _source; } set { _source = value; } }

		public string Path { get { return _path; } set { _path = value; } }

		public string Format { get { return _format; } set { _format = value; } }

		public IValueFormatter Formatter { get { return _formatter; } set { _formatter = value; } }

		/// <summary>
		/// Returns the bound value, or null when there is no context or a step of the path is
		/// null.
		/// </summary>
		public object Evaluate(IElement element)
		{
			IDataContext context = _source != null ? _source : element.DataContext;
			if (context == null)
				return null;

			object value = context.Data;
			if (String.IsNullOrEmpty(_path))
				return value;

			foreach (string name in _path.Split('.'))
			{
				if (value == null)
					return null;

				Type type = value.GetType();
				PropertyInfo property = type.GetProperty(name);
				if (property != null)
				{
					value = property.GetValue(value, null);
					continue;
				}
				FieldInfo field = type.GetField(name);
				if (field == null)
					throw new ArgumentException(String.Format("'{0}' has no member '{1}'.", type.Name, name), "Path");
				value = field.GetValue(value);
			}
			return value;
		}

		/// <summary>
		/// The bound value as text: through the formatter when there is one, else through Format
		/// as a composite format string ("{0:N2}"), else its plain string form.
		/// </summary>
		public string EvaluateToString(IElement element)
		{
			object value = Evaluate(element);
			if (_formatter != null)
				return _formatter.Format(value);
			if (value == null)
				return String.Empty;
			if (!String.IsNullOrEmpty(_format))
				return String.Format(_format, value);
			return value.ToString();
		}

		/// <summary>
		/// The bound value as an image: an image itself, or a stream, bytes or a file name to load
		/// one from.
		/// </summary>
		public Obmevel.Graphics.Image EvaluateToImage(IElement element)
		{
			object value = Evaluate(element);
			if (value == null || value is Obmevel.Graphics.Image)
				return (Obmevel.Graphics.Image)value;
			if (value is Stream)
				return new Obmevel.Graphics.Image((Stream)value);
			if (value is byte[])
				return new Obmevel.Graphics.Image(new MemoryStream((byte[])value));
			return new Obmevel.Graphics.Image(value.ToString());
		}

		public Obmevel.Graphics.Metafile EvaluateToMetafile(IElement element)
		{
			object value = Evaluate(element);
			if (value == null || value is Obmevel.Graphics.Metafile)
				return (Obmevel.Graphics.Metafile)value;
			if (value is Stream)
				return new Obmevel.Graphics.Metafile((Stream)value);
			if (value is byte[])
				return new Obmevel.Graphics.Metafile(new MemoryStream((byte[])value));
			return new Obmevel.Graphics.Metafile(value.ToString());
		}

		/// <summary>
		/// The short form "Path" or "Path;Format" that a report file keeps in one attribute, or
		/// null when a source or formatter needs the element form.
		/// </summary>
		public override string ToString()
		{
			if (_source != null || _formatter != null)
				return null;
			if (String.IsNullOrEmpty(_format))
				return _path != null ? _path : String.Empty;
			return _path + ";" + _format;
		}
	}
}
