namespace Obmevel.TTF
{
	/// <summary>
	///  Defines <b>Metric</b> class.
	/// </summary>
	internal struct Metric
	{
		// constructors

		#region Metric

		/// <summary>
		/// Defines <b>Metric</b> constructor.
		/// </summary>
		/// <param name="advanceWidth">advance width</param>
		/// <param name="lsb">left side bearing</param>
		public Metric(ushort advanceWidth, short lsb)
		{
      // Advance width is unsigned and left side bearing is signed, matching the TrueType
      // horizontal metric pair.
      AdvanceWidth = advanceWidth;
      Lsb = lsb;
    }

    #endregion
	
	  // fields

    #region AdvanceWidth

    /// <summary>
    /// Defines metric <b>AdvanceWidth</b> field.
    /// </summary>
    public ushort AdvanceWidth;

    #endregion

    #region Lsb

    /// <summary>
    /// Defines metric <b>Lsb</b> field.
    /// </summary>
    public short Lsb;

		#endregion
	}
}
