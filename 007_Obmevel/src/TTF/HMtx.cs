/*
 * Loads the TrueType horizontal metrics table: NumberOfHMetrics pairs of advance width and left
 * side bearing, followed by one left side bearing for each remaining glyph. HHea and MaxP must be
 * set before Load because they supply both counts; if either is missing, Load reads nothing.
 */
namespace Obmevel.TTF
{
	internal class HMtx
	{
		private HHea _hHea;
		private MaxP _maxP;
		private Metric[] _metrics;
		private short[] _lsbs;
		
		public HHea HHea
		{
			set { _hHea = value; }
			get { return _hHea; }
		}
		
		public MaxP MaxP
		{
			set { _maxP = value; }
			get { return _maxP; }
		}

		public Metric[] Metrics
		{
			get { return _metrics; }
		}
		
		public short[] Lsbs
		{
			get { return _lsbs; }
		}

		public void Load(Obmevel.TTF.Reader reader)
		{
			//If it is null the data is not valid
			if(_hHea == null || _maxP == null) return;
			int count1 = _hHea.NumberOfHMetrics;
			// With 100 glyphs and 90 full metrics, 10 bare left side bearings follow the pairs.
			int count2 = _maxP.NumGlyphs - count1;
			
			// With no metrics nothing is read and Metrics stays null; when count2 is zero or less,
			// Lsbs stays null.
			if(count1 == 0) return;
			_metrics = new Metric[count1];
			for(int i=0; i<count1; i++)
			{
				ushort advanceWidth = reader.ReadUShort();
				short lsb = reader.ReadShort();
				_metrics[i] = new Metric(advanceWidth,lsb);
			}
			
			if(count2 > 0)
			{
				_lsbs = new short[count2];
				for(int i=0; i<count2; i++)
				{
					_lsbs[i] = reader.ReadShort();
				}
			}
		}
	}
}
