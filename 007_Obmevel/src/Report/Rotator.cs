using Obmevel.Report.Projection;

namespace Obmevel.Report
{
    /// <summary>
    /// Lays out its content turned 90 degrees inside a decorated box; Backward selects which way it
    /// turns. The content is measured in a composition whose width and height are swapped.
    /// </summary>
    internal class Rotator : DecoratedBlock, IRotator
    {
        private ContentAlignment _alignment;
        private bool _backward;
        private ElementCollection _content;

        public Rotator(Report report)
            : base(report)
        {
            _alignment = new ContentAlignment();
            _content = new ElementCollection();
        }

        #region Element Members

        public override ElementType Type
        {
            get { return ElementType.Rotator; }
        }

        #endregion

        #region IRotator Members

        /// <summary>
        /// Obtém ou define o alinhamento do conteúdo.
        /// </summary>
        public ContentAlignment Alignment
        {
            get { return _alignment; }
            set
            {
                if (value == null)
                    throw new System.ArgumentNullException();

                _alignment = value;
            }
        }

        /// <summary>
        /// Obtém ou define um valor que indica se o conteúdo será rotacionado no sentido horário ou anti-horário.
        /// </summary>
        public bool Backward
        {
            get { return _backward; }
            set { _backward = value; }
        }

        /// <summary>
        /// Obtém o conteúdo do elemento.
        /// </summary>
        public ElementCollection Content
        {
            get { return _content; }
        }

        /// <summary>
        /// Define o alinhamento do conteúdo.
        /// </summary>
        /// <param name="value">Alinhamento horizontal e vertical do conteúdo, respectivamente, no formato {Left Top | Left Middle | Left Bottom | Center Top | Center Middle | Center Bottom | Right Top | Right Middle | Right Bottom | Left Justify | Center Justify | Right Justify | Justify Top | Justify Middle | Justify Bottom | Justify Justify}.</param>
        public void SetAlignment(string value)
        {
            _alignment = ContentAlignment.Parse(value);
        }

        /// <summary>
        /// Cria e adiciona um novo rótulo rápido ao elemento.
        /// </summary>
        /// <param name="text">A expressão literal do conteúdo.</param>
        /// <returns>Uma nova instância de IQuickText.</returns>
        public Obmevel.Report.QuickText.IQuickText AddQuickText(string text)
        {
            if (text == null)
                throw new System.ArgumentNullException("text");

            Obmevel.Report.QuickText.QuickText quickText = new Obmevel.Report.QuickText.QuickText(_report, text);
            _content.Add(quickText);
            return quickText;
        }

        /// <summary>
        /// Cria e adiciona uma nova imagem rápida ao contêiner.
        /// </summary>
        /// <param name="image">A imagem a ser utilizada.</param>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IQuickImage"/>.</returns>
        public IQuickImage AddQuickImage(Obmevel.Graphics.Image image)
        {
            if (image == null)
                throw new System.ArgumentNullException("image");

            QuickImage quickImage = new QuickImage(_report, image);
            _content.Add(quickImage);
            return quickImage;
        }

        /// <summary>
        /// Cria e adiciona uma nova lista rápida ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.QuickList.IQuickList"/>.</returns>
        public Obmevel.Report.QuickList.IQuickList AddQuickList()
        {
            Obmevel.Report.QuickList.QuickList quickList = new Obmevel.Report.QuickList.QuickList(_report);
            _content.Add(quickList);
            return quickList;
        }

        /// <summary>
        /// Cria e adiciona uma nova tabela rápida ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.QuickTable.IQuickTable"/>.</returns>
        public Obmevel.Report.QuickTable.IQuickTable AddQuickTable()
        {
            Obmevel.Report.QuickTable.QuickTable quickTable = new Obmevel.Report.QuickTable.QuickTable(_report);
            _content.Add(quickTable);
            return quickTable;
        }

        /// <summary>
        /// Cria e adiciona um novo parágrafo de texto ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.Text.IText"/>.</returns>
        public Obmevel.Report.Text.IText AddText()
        {
            Obmevel.Report.Text.Text text = new Obmevel.Report.Text.Text(_report);
            _content.Add(text);
            return text;
        }

        /// <summary>
        /// Cria e adiciona uma nova imagem ao contêiner.
        /// </summary>
        /// <param name="image">A imagem a ser utilizada.</param>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IImage"/>.</returns>
        public IImage AddImage(Obmevel.Graphics.Image image)
        {
            if (image == null)
                throw new System.ArgumentNullException("image");

            Image imageElement = new Image(_report, image);
            _content.Add(imageElement);
            return imageElement;
        }

        /// <summary>
        /// Cria e adiciona um novo metaarquivo ao contêiner.
        /// </summary>
        /// <param name="metafile">O metaarquivo a ser utilizado.</param>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IMetafile"/>.</returns>
        public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
        {
            if (metafile == null)
                throw new System.ArgumentNullException("metafile");

            Metafile metafileElement = new Metafile(_report, metafile);
            _content.Add(metafileElement);
            return metafileElement;
        }

        /// <summary>
        /// Cria e adiciona uma nova régua ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IRule"/>.</returns>
        public IRule AddRule()
        {
            Rule rule = new Rule(_report);
            _content.Add(rule);
            return rule;
        }

        /// <summary>
        /// Cria e adiciona uma nova lacuna ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IGap"/>.</returns>
        public IGap AddGap()
        {
            Gap gap = new Gap(_report);
            _content.Add(gap);
            return gap;
        }

        /// <summary>
        /// Cria e adiciona um novo grupo ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IGroup"/>.</returns>
        public IGroup AddGroup()
        {
            Group group = new Group(_report);
            _content.Add(group);
            return group;
        }

        /// <summary>
        /// Cria e adiciona uma nova banda de dados ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.Band.IBand"/>.</returns>
        public Obmevel.Report.Band.IBand AddBand()
        {
            Obmevel.Report.Band.Band band = new Obmevel.Report.Band.Band(_report);
            _content.Add(band);
            return band;
        }

        /// <summary>
        /// Cria e adiciona uma nova tabela de dados ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.Table.ITable"/>.</returns>
        public Obmevel.Report.Table.ITable AddTable()
        {
            Obmevel.Report.Table.Table table = new Obmevel.Report.Table.Table(_report);
            _content.Add(table);
            return table;
        }

        /// <summary>
        /// Cria e adiciona uma nova grade de dados ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.Grid.IGrid"/>.</returns>
        public Obmevel.Report.Grid.IGrid AddGrid()
        {
            Obmevel.Report.Grid.Grid grid = new Obmevel.Report.Grid.Grid(_report);
            _content.Add(grid);
            return grid;
        }

        /// <summary>
        /// Cria e adiciona um novo fluxo de dados ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.Flow.IFlow"/>.</returns>
        public Obmevel.Report.Flow.IFlow AddFlow()
        {
            Obmevel.Report.Flow.Flow flow = new Obmevel.Report.Flow.Flow(_report);
            _content.Add(flow);
            return flow;
        }

        /// <summary>
        /// Cria e adiciona um nova lista de dados ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.List.IList"/>.</returns>
        public Obmevel.Report.List.IList AddList()
        {
            Obmevel.Report.List.List list = new Obmevel.Report.List.List(_report);
            _content.Add(list);
            return list;
        }

        /// <summary>
        /// Cria e adiciona um nova árvore de dados ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.Tree.ITree"/>.</returns>
        public Obmevel.Report.Tree.ITree AddTree()
        {
            Obmevel.Report.Tree.Tree tree = new Obmevel.Report.Tree.Tree(_report);
            _content.Add(tree);
            return tree;
        }

        /// <summary>
        /// Cria e adiciona um novo site ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.ISite"/>.</returns>
        public ISite AddSite()
        {
            Site site = new Site(_report);
            _content.Add(site);
            return site;
        }

        /// <summary>
        /// Cria e adiciona uma nova tela ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.ICanvas"/>.</returns>
        public ICanvas AddCanvas()
        {
            Canvas canvas = new Canvas(_report);
            _content.Add(canvas);
            return canvas;
        }

        /// <summary>
        /// Cria e adiciona um novo contêiner ao contêiner.
        /// </summary>
        /// <param name="name">O nome exclusivo que identificará o contêiner na coleção de elementos do relatório.</param>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IContainer"/>.</returns>
        public IContainer AddContainer(string name)
        {
            if (name == null)
                throw new System.ArgumentNullException("name");

            Container container = new Container(_report, name);
            _content.Add(container);
            return container;
        }

        /// <summary>
        /// Cria e adiciona uma nova condição ao contêiner.
        /// </summary>
        /// <param name="container">O novo contêiner a ser utilizado.</param>
        /// <param name="fit">Indica que o contêiner será ajustado conforme a quantidade de condições presentes na coleção.</param>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.ICondition"/>.</returns>
        public ICondition AddCondition(IContainer container, bool fit)
        {
            if (container == null)
                throw new System.ArgumentNullException("container");

            // The cast requires the container to be the internal Container type; any other
            // IContainer implementation throws InvalidCastException.
            Container element = (Container)container;
            Condition condition = new Condition(_report, element, fit);
            // The condition is registered both on the target container and in this element's
            // content.
            element.Conditions.Add(condition);
            _content.Add(condition);
            return condition;
        }

        /// <summary>
        /// Cria e adiciona um novo esticador de conteúdo ao contêiner.
        /// </summary>
        /// <returns>Uma nova instância de <see cref="Obmevel.Report.IStretcher"/>.</returns>
        public IStretcher AddStretcher()
        {
            Stretcher stretcher = new Stretcher(_report);
            _content.Add(stretcher);
            return stretcher;
        }

        /// <summary>
        /// Cria e adiciona um novo elemento neutro ao contêiner.
        /// </summary>
        public void AddDummy()
        {
            _content.Add(new Dummy(_report));
        }

        #endregion

        /// <summary>
        /// The second bound is the horizontal space the content will take once rotated, which is
        /// why it is stored in height.
        /// </summary>
        public override Bounds GetBounds(Composition composition, Obmevel.Graphics.IGraphics graphics)
        {
            float width = 0.0f;
            float height = 0.0f;

            float borders = _spacings.Left + _spacings.Right;

            switch (_width.Type)
            {
                case WidthType.Fixed:
                    {
                        // For a fixed width both bounds are the fixed value.
                        width = ((FixedWidth)_width).Value;
                        height = width;
                    }
                    break;
                case WidthType.Relative:
                    {
                        RelativeWidth relative = (RelativeWidth)_width;

                        // A relative width is a percentage of the scene width minus spacings. For
                        // example, 50 percent of 400 gives 200.
                        height = composition.Scene.Width - borders;
                        height *= relative.Value / 100.0f;

                        if (relative.Constraint != null)
                        {
                            // The width variable is still zero here, so only the height result
                            // matters after the constraint.
                            width = relative.Constraint.Apply(width);
                            height = relative.Constraint.Apply(height);
                        }
                    }
                    break;
                // Max and Auto report the full available width; the auto width is only known after
                // layout.
                case WidthType.Max:
                case WidthType.Auto:
                    {
                        height = composition.Scene.Width - borders;
                    }
                    break;
            }

            return new Bounds(width + borders, height + borders);
        }

        public override MeasureResult Measure(Composition composition, Obmevel.Graphics.IGraphics graphics, MeasureMode mode)
        {
            Composition container = null;
            Composition containerRotate = null;

            float width = 0.0f;

            switch (_width.Type)
            {
                case WidthType.Fixed: width = ((FixedWidth)_width).Value; break;
                case WidthType.Relative:
                    {
                        RelativeWidth relative = (RelativeWidth)_width;

                        width = composition.Scene.Width - _spacings.Left - _spacings.Right;
                        width *= relative.Value / 100.0f;

                        if (relative.Constraint != null)
                            width = relative.Constraint.Apply(width);
                    }
                    break;
                case WidthType.Max:
                case WidthType.Auto: width = composition.Scene.Width - _spacings.Left - _spacings.Right; break;
            }

            // Negative widths from narrow scenes or constraints are clamped to zero.
            if (width < 0.0f)
                width = 0.0f;

            float height = 0.0f;

            switch (_height.Type)
            {
                case HeightType.Fixed: height = ((FixedHeight)_height).Value; break;
                case HeightType.Relative:
                    {
                        RelativeHeight relative = (RelativeHeight)_height;

                        // A relative height is a percentage of the residual height, so it depends
                        // on where on the page the block lands.
                        height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
                        height *= relative.Value / 100.0f;

                        if (relative.Constraint != null)
                            height = relative.Constraint.Apply(height);
                    }
                    break;
                case HeightType.Max: height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom; break;
                // The auto height is the largest Max bound of any child plus the vertical paddings
                // and half of each border pen. Half is used because a stroke is centered on its
                // edge.
                case HeightType.Auto:
                    {
                        float offset = _paddings.Top + _paddings.Bottom;

                        if (_borders.Top.Pen != null)
                            offset += _borders.Top.Pen.Width / 2.0f;
                        if (_borders.Bottom.Pen != null)
                            offset += _borders.Bottom.Pen.Width / 2.0f;

                        // Children report their rotated widths through their bounds, so the widest
                        // child decides this block's height.
                        foreach (Element element in _content)
                        {
                            Bounds bounds = element.GetBounds(composition, graphics);

                            if (height < bounds.Max + offset)
                                height = bounds.Max + offset;
                        }
                    }
                    break;
            }

            if (height < 0.0f)
                height = 0.0f;

            while (true)
            {
                switch (_state)
                {
                    case MeasureState.Start:
                        {
                            _freshBreak = false;

                            switch (mode)
                            {
                                case MeasureMode.Normal: _state = MeasureState.CheckOffset; break;
                                case MeasureMode.Flush: if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }
                        }
                        break;
                    case MeasureState.FreshBreak:
                        {
                            _freshBreak = true;

                            switch (mode)
                            {
                                case MeasureMode.Normal: _state = MeasureState.CheckOffset; break;
                                case MeasureMode.Flush: if (composition.ResidualHeight > 0.0f) _state = MeasureState.Create; else _state = MeasureState.End; break;
                                case MeasureMode.MasterFlush: _state = MeasureState.Create; break;
                            }
                        }
                        break;
                    case MeasureState.CheckOffset:
                        {
                            float target = height + _spacings.Top + _spacings.Bottom;

                            if (composition.ResidualHeight < target)
                            {
                                _state = MeasureState.FreshBreak;
                                return MeasureResult.BreakBefore;
                            }

                            _state = MeasureState.Create;
                        }
                        break;
                    case MeasureState.Create:
                        {
                            container = new Composition();
                            container.Parent = composition;
                            container.Left = composition.Scene.Left + _spacings.Left;
                            container.Top = composition.Scene.Top + composition.ActiveHeight + _spacings.Top;
                            container.Width = width;
                            container.Height = height;
                            container.Borders = _borders;
                            container.Spacings = _spacings;
                            container.Paddings = _paddings;
                            container.Background = _background;
                            container.ResetScene();

                            // The inner composition swaps the scene dimensions, so the content
                            // flows along what will become the vertical axis.
                            containerRotate = new Composition();
                            containerRotate.Fake = true;
                            containerRotate.Parent = container;
                            containerRotate.Width = container.Scene.Height;
                            containerRotate.Height = container.Scene.Width;
                            containerRotate.ResetScene();

                            _state = MeasureState.Layout;
                        }
                        break;
                    case MeasureState.Layout:
                        {
                            foreach (Element element in _content)
                            {
                                // Every child is forced to place its content (MasterFlush) because
                                // the rotated content cannot break across pages.
                                element.Measure(containerRotate, graphics, MeasureMode.MasterFlush);
                            }

                            // For an auto width, the rotated composition shrinks to the height the
                            // content used. The outer width then becomes that height plus the
                            // horizontal paddings and half of each side border pen.
                            if (_width.Type == WidthType.Auto)
                            {
                                if (containerRotate.ResidualHeight > 0.0f)
                                {
                                    containerRotate.Height -= containerRotate.ResidualHeight;
                                    containerRotate.ResetScene();
                                }

                                container.Width = containerRotate.Height + _paddings.Left + _paddings.Right;

                                if (_borders.Left.Pen != null)
                                    container.Width += _borders.Left.Pen.Width / 2;
                                if (_borders.Right.Pen != null)
                                    container.Width += _borders.Right.Pen.Width / 2;

                                container.ResetScene();
                            }

                            // The rotated composition is positioned after its parent is final,
                            // because its origin depends on the container's final scene.
                            container.Content.Add(containerRotate);
                            composition.Content.Add(container);
                            composition.ActiveHeight += container.Height + _spacings.Top + _spacings.Bottom;

                            // A +90 degree rotation anchors at the top-right corner; a -90 degree
                            // rotation anchors at the bottom-left. Either way the rotated box
                            // covers the scene.
                            if (_backward)
                            {
                                containerRotate.Left = container.Scene.Left + container.Scene.Width;
                                containerRotate.Top = container.Scene.Top;
                                containerRotate.RotationAngle = 90.0f;
                            }
                            else
                            {
                                containerRotate.Left = container.Scene.Left;
                                containerRotate.Top = container.Scene.Top + container.Scene.Height;
                                containerRotate.RotationAngle = -90.0f;
                            }

                            // The requested alignment is mapped into the rotated frame. Vertical
                            // becomes horizontal and horizontal becomes vertical, with the
                            // direction flipped according to Backward.
                            ContentAlignment alignment = new ContentAlignment();

                            switch (_alignment.Vertical)
                            {
                                case Obmevel.Report.Alignment.Top:
                                    {
                                        if (_backward)
                                            alignment.Horizontal = Obmevel.Report.Alignment.Left;
                                        else alignment.Horizontal = Obmevel.Report.Alignment.Right;
                                    }
                                    break;
                                case Obmevel.Report.Alignment.Middle: alignment.Horizontal = Obmevel.Report.Alignment.Center; break;
                                case Obmevel.Report.Alignment.Bottom:
                                    {
                                        if (_backward)
                                            alignment.Horizontal = Obmevel.Report.Alignment.Right;
                                        else alignment.Horizontal = Obmevel.Report.Alignment.Left;
                                    }
                                    break;
                                case Obmevel.Report.Alignment.Justify: alignment.Horizontal = Obmevel.Report.Alignment.Justify; break;
                            }

                            switch (_alignment.Horizontal)
                            {
                                case Obmevel.Report.Alignment.Left:
                                    {
                                        if (_backward)
                                            alignment.Vertical = Obmevel.Report.Alignment.Bottom;
                                        else alignment.Vertical = Obmevel.Report.Alignment.Top;
                                    }
                                    break;
                                case Obmevel.Report.Alignment.Center: alignment.Vertical = Obmevel.Report.Alignment.Middle; break;
                                case Obmevel.Report.Alignment.Right:
                                    {
                                        if (_backward)
                                            alignment.Vertical = Obmevel.Report.Alignment.Top;
                                        else alignment.Vertical = Obmevel.Report.Alignment.Bottom;
                                    }
                                    break;
                                case Obmevel.Report.Alignment.Justify: alignment.Vertical = Obmevel.Report.Alignment.Justify; break;
                            }

                            Composition.AlignHorizontal(containerRotate, alignment, Layout.Vertical);
                            Composition.AlignVertical(containerRotate, alignment, Layout.Vertical);

                            _state = MeasureState.End;
                        }
                        break;
                    case MeasureState.End:
                        {
                            return MeasureResult.Ok;
                        }
                }
            }
        }

        /// <summary>
        /// Children are reset before the block's own state, so the next measure starts clean
        /// throughout the tree.
        /// </summary>
        public override void Reset()
        {
            foreach (Element element in _content)
            {
                element.Reset();
            }

            base.Reset();
        }

        public override void Process(Visitor visitor)
        {
            visitor.Process(this);

            foreach (Element element in _content)
            {
                element.Process(visitor);
            }

            visitor.Exit(this);
        }
    }
}
