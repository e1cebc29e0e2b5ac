namespace Obmevel.Report
{
    /// <summary>
    /// Base for blocks with width, height, borders, paddings and background; none of these may be
    /// set to null.
    /// </summary>
    internal abstract class DecoratedBlock : Block
    {
        protected Width _width;
        protected Height _height;
        protected Borders _borders;
        protected Paddings _paddings;
        protected Background _background;

        public DecoratedBlock(Report report)
            : base(report)
        {
            // The defaults are the full container width and a height taken from the content.
            _width = new MaxWidth();
            _height = new AutoHeight();
            _borders = new Borders();
            _paddings = new Paddings();
            _background = new Background();
        }

        #region Block Members

        /// <summary>
        /// Obtém ou define a largura do elemento.
        /// </summary>
        public Width Width
        {
            get { return _width; }
            set
            {
                if (value == null)
                    throw new System.ArgumentNullException();

                _width = value;
            }
        }

        /// <summary>
        /// Obtém ou define a altura do elemento.
        /// </summary>
        public Height Height
        {
            get { return _height; }
            set
            {
                if (value == null)
                    throw new System.ArgumentNullException();

                _height = value;
            }
        }

        /// <summary>
        /// Obtém ou define as bordas do elemento.
        /// </summary>
        public Borders Borders
        {
            get { return _borders; }
            set
            {
                if (value == null)
                    throw new System.ArgumentNullException();

                _borders = value;
            }
        }

        /// <summary>
        /// Obtém ou define o espaçamento interno do elemento.
        /// </summary>
        public Paddings Paddings
        {
            get { return _paddings; }
            set
            {
                if (value == null)
                    throw new System.ArgumentNullException();

                _paddings = value;
            }
        }

        /// <summary>
        /// Obtém ou define o fundo do elemento.
        /// </summary>
        public Background Background
        {
            get { return _background; }
            set
            {
                if (value == null)
                    throw new System.ArgumentNullException();

                _background = value;
            }
        }

        /// <summary>
        /// Define a largura do elemento.
        /// </summary>
        /// <param name="value">Valor absoluto, relativo ou dinâmico no formato {fixed | fixed length | relative | 'max' | 'auto'}.</param>
        public void SetWidth(string value)
        {
            // Parsing replaces the whole width object; the Width setter's null check is not
            // applied here.
            _width = Width.Parse(value);
        }

        /// <summary>
        /// Define a altura do elemento.
        /// </summary>
        /// <param name="value">Valor absoluto, relativo ou dinâmico no formato {fixed | fixed length | relative | 'max' | 'auto'}.</param>
        public void SetHeight(string value)
        {
            _height = Height.Parse(value);
        }

        /// <summary>
        /// Define as bordas do elemento.
        /// </summary>
        /// <param name="value">Uma ou mais descrições de bordas (borda local, esquerda, topo, direita, base) sepadaras por espaços no formato {Pen pen | Pen pen, Brush brush | Pen pen, Brush brush, MiterJoin join | Pen pen, MiterJoin join}.</param>
        public void SetBorders(string value)
        {
            _borders = Borders.Parse(value);
        }

        /// <summary>
        /// Define o espaçamento interno do elemento.
        /// </summary>
        /// <param name="value">Um ou mais valores de espaçamento (expaçamento local, da esquerda, do topo, da direita, da base).</param>
        public void SetPaddings(string value)
        {
            _paddings = Paddings.Parse(value);
        }

        /// <summary>
        /// Define o fundo do elemento.
        /// </summary>
        /// <param name="value">Uma ou mais descrições de fundos (fundo local, esquerdo, do topo) sepadaras por espaços no formato {Brush brush | Brush brush, 'Horizontal' | Brush brush, 'Vertical' | Bitmap image | Bitmap image, 'Horizontal' | Bitmap image, 'Vertical'}.</param>
        public void SetBackground(string value)
        {
            _background = Background.Parse(value);
        }

        #endregion
    }
}
