namespace Obmevel.Report.Bookmarks
{
    /// <summary>
    /// Уровень закладки
    /// </summary>
    internal class Level : ILevel
    {
        /// <summary>
		/// Открыта ли закладка
		/// </summary>
        private bool _opened;

        /// <summary>
        /// Конструктор
        /// </summary>
        public Level() { }
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="opened">Открыта ли закладка</param>
        public Level(bool opened)
        {
            // The parameterless constructor leaves the level closed, because a bool defaults to
            // false.
            _opened = opened;
        }

        /// <summary>
        /// Открыта ли закладка
        /// </summary>
        public bool Opened
        {
            get
            {
                return _opened;
            }
            set
            {
                _opened = value;
            }
        }
    }
}
