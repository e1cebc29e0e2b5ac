/*
 * Tracks, for each grid column, which cell occupies it, the area that cell was laid out in, and
 * how many rows it still spans. Row.Measure fills and reads the entries, and Next is called once
 * after each row.
 */
using System.Collections.Generic;
using Obmevel.Report.Projection;

namespace Obmevel.Report.Grid
{
    /// <summary>
    /// Grid row span manager.
    /// </summary>
    internal class SpanManager: List<SpanManager.Entry>
    {
        public class Entry
        {
            private int _skipCounter;
            private Cell _cell;
            private Area _area;

            public Entry()
            {
            }

            public Entry(int skipCounter, Cell cell, Area area)
            {
                _skipCounter = skipCounter;
                _cell = cell;
                _area = area;
            }

            public int SkipCounter
            {
                get { return _skipCounter; }
                set { _skipCounter = value; }
            }

            public Cell Cell
            {
                get { return _cell; }
                set { _cell = value; }
            }

            public Area Area
            {
                get { return _area;  }
                set { _area = value;  }
            }
        }

        /// <summary>
        /// Counters stop at zero. For example, a row span of 3 reads 3, 2 and 1 across its three
        /// rows, and 1 marks the last row of the span.
        /// </summary>
        public void Next()
        {
            foreach (Entry th in this)
            {
                int i = th.SkipCounter;
                if (i > 0)
                    th.SkipCounter--;
            }
        }
    }
    
}
