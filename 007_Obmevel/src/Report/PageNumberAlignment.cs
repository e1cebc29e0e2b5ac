namespace Obmevel.Report
{
    /// <summary>
    /// Representa o alinhamento do número de páginas.
    /// </summary>
    public class PageNumberAlignment
    {
        /// <summary>
        /// Shared instances are returned by the static properties; they remain mutable through the
        /// setters.
        /// </summary>
        private static PageNumberAlignment _alignmentLeft = new PageNumberAlignment(Alignment.Left);
        private static PageNumberAlignment _alignmentCenter = new PageNumberAlignment(Alignment.Center);
        private static PageNumberAlignment _alignmentRight = new PageNumberAlignment(Alignment.Right);

        private Alignment _h;
        private Alignment _v;

        /// <summary>
        /// Inicializador padrão.
        /// </summary>
        public PageNumberAlignment()
            : this(Alignment.Right, Alignment.Bottom)
        {

        }

        /// <summary>
        /// Inicializa a instância que com css valor de alinhamento especificado.
        /// </summary>
        /// <param name="alignment">O alinhamento pelo qual atribuir as propriedades da instância.</param>
        public PageNumberAlignment(Alignment alignment)
        {
            // A single horizontal value keeps Bottom as the vertical position; a single vertical
            // value keeps Right as the horizontal position.
            switch (alignment)
            {
                case Alignment.Left:
                case Alignment.Center:
                case Alignment.Right:
                    _h = alignment;
                    _v = Alignment.Bottom;
                    break;
                case Alignment.Top:
                case Alignment.Bottom:
                    _h = Alignment.Right;
                    _v = alignment;
                    break;
                default:
                    throw new System.ArgumentException("Left, Center, Right, Top, Bottom", "alignment");
            }
        }

        /// <summary>
        /// Inicializa a instância que com css horizontal e vertical especificados.
        /// </summary>
        /// <param name="h">O alinhamento horizontal pelo qual atribuir a propriedade Horizontal da instância.</param>
        /// <param name="v">O alinhamento vertical pelo qual atribuir a propriedade Vertical da instância.</param>
        public PageNumberAlignment(Alignment h, Alignment v)
        {
            switch (h)
            {
                case Alignment.Left:
                case Alignment.Center:
                case Alignment.Right:
                    _h = h;
                    break;
                default:
                    throw new System.ArgumentException("Left, Center, Right", "h");
            }

            switch (v)
            {
                case Alignment.Top:
                case Alignment.Bottom:
                    _v = v;
                    break;
                default:
                    throw new System.ArgumentException("Top, Bottom", "v");
            }
        }

        /// <summary>
        /// Obtém um valor lógico que, quando utilizado como valor da propriedade, determina que o
        /// número de páginas seja alinhado pela esquerda.
        /// </summary>
        public static PageNumberAlignment Left
        {
            get { return _alignmentLeft; }
        }

        /// <summary>
        /// Obtém um valor lógico que, quando utilizado como valor da propriedade, determina que o
        /// número de páginas seja alinhado pelo centro.
        /// </summary>
        public static PageNumberAlignment Center
        {
            get { return _alignmentCenter; }
        }

        /// <summary>
        /// Obtém um valor lógico que, quando utilizado como valor da propriedade, determina que o
        /// número de páginas seja alinhado pela direita.
        /// </summary>
        public static PageNumberAlignment Right
        {
            get { return _alignmentRight; }
        }

        /// <summary>
        /// Obtém ou atribui a propriedade que determina o alinhamento horizontal do número de páginas.
        /// </summary>
        public Alignment Horizontal
        {
            get { return _h; }
            set
            {
                switch (value)
                {
                    case Alignment.Left:
                    case Alignment.Center:
                    case Alignment.Right:
                        _h = value;
                        break;
                    default:
                        throw new System.ArgumentException("Left, Center, Right");
                }
            }
        }

        /// <summary>
        /// Obtém ou atribui a propriedade que determina o alinhamento vertical número de páginas.
        /// </summary>
        public Alignment Vertical
        {
            get { return _v; }
            set
            {
                switch (value)
                {
                    case Alignment.Top:
                    case Alignment.Bottom:
                        _v = value;
                        break;
                    default:
                        throw new System.ArgumentException("Top, Bottom");
                }
            }
        }

        /// <summary>
        /// Analisa a cadeia de caracteres que representa o alinhamento para converter seu valor
        /// equivalente na instância desta classe.
        /// </summary>
        /// <param name="value">Texto a ser analisado.</param>
        /// <returns>A instância desta classe que contém o valor de alinhamento desta representação textual.</returns>
        public static PageNumberAlignment Parse(string value)
        {
            if (value == null)
                throw new System.ArgumentNullException("value");


            string[] tokens = Utils.Converter.Split(value);
            int length = tokens.Length;
            
            // Input with no tokens yields the default, bottom right.
            if (length == 0) return new PageNumberAlignment();

            // Enum.Parse is case-sensitive here, and unknown names throw ArgumentException.
            Alignment v1 = (Alignment)System.Enum.Parse(typeof(Alignment), tokens[0]);
            // One token is resolved through the single-value constructor. Two tokens are read as
            // horizontal then vertical, and any further tokens are ignored.
            if (length == 1) return new PageNumberAlignment(v1);

            Alignment a = v1;
            Alignment b = (Alignment)System.Enum.Parse(typeof(Alignment), tokens[1]);
            return new PageNumberAlignment(a, b);
        }
    }
}
