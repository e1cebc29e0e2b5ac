using System.Collections;

namespace Obmevel.Report.Style
{
	/// <summary>
	/// Manages collection of data objects.
	/// </summary>
	public class StyleManager : IStyleManager
	{
		private IStyleCollection _styles;
		/// <summary>
		/// Stays null until UpdateStyles runs. Until then GetStyle returns null for every name.
		/// </summary>
		private Hashtable _styleHash;

		/// <summary>
		/// Default parameterless constructor.
		/// </summary>
		public StyleManager()
		{
			_styles = new StyleCollection();
		}

		/// <summary>
		/// Getter of Styles collection.
		/// </summary>
		public IStyleCollection Styles
		{ get { return _styles; } }

		/// <summary>
		/// Getter of default Style.
		/// </summary>
		public IStyle DefaultStyle
		{
			get { return Text.Text.DefaultStyle; }
		}

		/// <summary>
		/// Adds new Style to common Styles collection.
		/// </summary>
		/// <returns>Added Style object.</returns>
		public IStyle AddStyle()
		{ Style st = new Style(); _styles.Add( st ); return st; }

		/// <summary>
		/// Gets <c>Style</c> by its name.
		/// </summary>
		/// <param name="name">Style name.</param>
		/// <returns>Style.</returns>
		public IStyle GetStyle( string name )
		{
			if ( name == null )
				return null;

			// Returns the styles as they were at the last UpdateStyles call. Names added or
			// changed since then are not seen.
			if ( _styleHash != null )
				return (IStyle)_styleHash[name];

			return null;
		}

		/// <summary>
		/// Updates lists of relevant objects by probing
		/// Style collection.
		/// </summary>
		public void UpdateStyles()
		{
			// Rebuilt from scratch on each call. Styles with no name are skipped, and for
			// duplicate names the later style wins.
			_styleHash = new Hashtable(25);
			for ( int i = 0, len = _styles.Size; i < len; i++ )
			{
				IStyle st = _styles[i];
				if ( st.Name != null )
				{
					if (false == _styleHash.ContainsKey(st.Name))
						_styleHash.Add(st.Name, st);
					else
						_styleHash[st.Name] = st;
				}
			}
		}
	}
}
