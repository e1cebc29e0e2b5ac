using System.Collections.Generic;

namespace Obmevel.Utils
{
	/// <summary>
	/// CharRangeCollection is a strongly typed collection of CharRange objects. 
	/// </summary>
	public class CharRangeCollection : List<CharRange>
    {
        /// <summary>
        /// Starts empty; keeps ranges in insertion order and allows duplicates.
        /// </summary>
        public CharRangeCollection()
            : base()
        {
        }
	}
}
