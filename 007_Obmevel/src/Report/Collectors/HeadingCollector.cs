/*
 * Collects heading entries from a visited report: each time a Text node is processed, a text
 * marked H1 through H9 is appended as a Heading whose level is that digit, and normal text is
 * skipped. Entries accumulate in the order Process is called, and the Headings property exposes
 * the result.
 */
using Obmevel.Report.Headings;

namespace Obmevel.Report.Collectors
{
	/// <summary>
	/// Сбор заголовков
	/// </summary>
    internal class HeadingCollector : Visitor
    {
		/// <summary>
		/// Собранные заголовки
		/// </summary>
        private HeadingCollection _headings;

		/// <summary>
		/// Конструктор
		/// </summary>
        public HeadingCollector()
        {
            // Created only once per collector and never cleared, so reusing one instance for a
            // second pass appends to the earlier headings.
            _headings = new HeadingCollection();
        }

		/// <summary>
		/// Собранные заголовки
		/// </summary>
		public HeadingCollection Headings
        {
            get
            {
                // Returns the collector's own list, so headings added by later Process calls show
                // up through a reference taken earlier.
                return _headings;
            }
        }

        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="text">Объект для обработки</param>
        public override void Process(Obmevel.Report.Text.Text text)
        {
            switch (text.Heading)
            {
                // Normal text adds nothing; a value matching no case below is skipped the same
                // way.
                case TextHeading.Normal:
                    break;
                // The level passed is the heading's digit, so H3 becomes Heading(3, text) holding
                // the processed text object.
                case TextHeading.H1:
                    _headings.Add(new Heading(1, text));
                    break;
                case TextHeading.H2:
                    _headings.Add(new Heading(2, text));
                    break;
                case TextHeading.H3:
                    _headings.Add(new Heading(3, text));
                    break;
                case TextHeading.H4:
                    _headings.Add(new Heading(4, text));
                    break;
                case TextHeading.H5:
                    _headings.Add(new Heading(5, text));
                    break;
                case TextHeading.H6:
                    _headings.Add(new Heading(6, text));
                    break;
                case TextHeading.H7:
                    _headings.Add(new Heading(7, text));
                    break;
                case TextHeading.H8:
                    _headings.Add(new Heading(8, text));
                    break;
                case TextHeading.H9:
                    _headings.Add(new Heading(9, text));
                    break;
            }
        }
    }
}
