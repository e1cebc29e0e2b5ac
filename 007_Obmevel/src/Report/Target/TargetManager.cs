using System.Collections;
using Obmevel.Report.Text;

namespace Obmevel.Report.Target
{
	/// <summary>
	/// Manages collection of data objects.
	/// </summary>
	public class TargetManager : ITargetManager
	{
		private ITargetCollection _targets;
		/// <summary>
		/// Stays null until UpdateTargets runs. Until then GetTarget returns null for every name.
		/// </summary>
		private Hashtable _targetHash;

		/// <summary>
		/// Default parameterless constructor.
		/// </summary>
		public TargetManager()
		{
			_targets = new TargetCollection();
		}

		/// <summary>
		/// Getter of Targets collection.
		/// </summary>
		public ITargetCollection Targets
		{ get { return _targets; } }

		/// <summary>
		/// Adds new Target to common Targets collection.
		/// </summary>
		/// <returns>Added Target object.</returns>
		public ITarget AddTarget()
		{ Target re = new Target(); _targets.Add( re ); return re; }

		/// <summary>
		/// Gets <c>Target</c> for specified name.
		/// </summary>
		/// <param name="name">Unique name.</param>
		/// <returns>Target or null.</returns>
		public ITarget GetTarget( string name )
		{
			if ( name == null )
				return null;

			// Returns the targets as they were at the last UpdateTargets call. Names added or
			// changed since then are not seen.
			if ( _targetHash != null )
				return (ITarget) _targetHash[name];

			return null;
		}

		/// <summary>
		/// Gets list of <c>Target</c> for specified <c>Text</c>.
		/// </summary>
		/// <param name="text">Owner of target.</param>
		/// <returns>Targets collection.</returns>
		public ITargetCollection GetTargets( IText text )
		{
			// Always returns a new collection. It is empty for a null text or when nothing
			// matches.
			TargetCollection col = new TargetCollection();

			if ( text != null )
			{
				for ( int i = 0, len = _targets.Size; i < len; i++ )
				{
					ITarget target = _targets[i];
					// Matching is by reference, so a different text object with equal content does
					// not match.
					if ( target.Text == text )
						col.Add( target );
				}
			}

			return col;
		}

		/// <summary>
		/// Updates lists of relevant objects by probing
		/// Target collection.
		/// </summary>
		public void UpdateTargets()
		{
			// Rebuilt from scratch on each call. Targets with no name are skipped, and for
			// duplicate names the later target wins.
			_targetHash = new Hashtable(25);
			for ( int i = 0, len = _targets.Size; i < len; i++ )
			{
				ITarget target = _targets[i];
				if ( target.Name != null )
				{
					if (false == _targetHash.ContainsKey(target.Name))
						_targetHash.Add(target.Name, target);
					else
						_targetHash[target.Name] = target;
				}
			}
		}
	}
}
