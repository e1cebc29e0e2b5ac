/*
 * One page of a section: it holds the page's top-level compositions and draws them in list order,
 * so later ones paint over earlier ones. Projection.Update assigns AbsoluteIndex and
 * RelativeIndex.
 */
namespace Obmevel.Report.Projection
{
	internal class Page
	{
		private Section _section;
		private int _absoluteIndex;
		private int _relativeIndex;
		private float _width;
		private float _height;
		private CompositionCollection _compositions;

		public Page(Section section, float width, float height)
		{
			_section = section;
			_width = width;
			_height = height;
			_compositions = new CompositionCollection();
		}

		public Section Section
		{
			get { return _section; }
		}

		public float Width
		{
			get { return _width; }
		}

		public float Height
		{
			get { return _height; }
		}

		public CompositionCollection Compositions
		{
			get { return _compositions; }
		}

		public int AbsoluteIndex
		{
			get { return _absoluteIndex; }
			set { _absoluteIndex = value; }
		}

		public int RelativeIndex
		{
			get { return _relativeIndex; }
			set { _relativeIndex = value; }
		}

		/// <summary>
		/// Setting Page here lets the composition and every area nested under it resolve the page
		/// through the Parent chain.
		/// </summary>
		public Composition AddComposition()
		{
			var composition = new Composition();
			composition.Page = this;
			_compositions.Add(composition);
			return composition;
		}

		public void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			foreach (var item in _compositions) {
				item.Draw(graphics);
			}
			// Every drawn page carries the evaluation notice, whatever the output.
			Obmevel.Misc.Eval.Draw(graphics);
		}
	}
}
