using System.Collections;
using Obmevel.Utils;
using Obmevel.Report.Measuring;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Shape;
using Obmevel.Report.Text;
using Obmevel.Drawing;
using Obmevel.PDF;

namespace Obmevel.Report.Shape
{
#region Arc

/// <summary>
/// Формирует элемент дуги.
/// Builds element of arc.
/// </summary>
public class Arc : Element, IArc
{
				/// <summary>
				/// Position and size are relative to the containing scene; Measure adds the scene
				/// offset when it builds the rotation spot.
				/// </summary>
				private float _x;
				private float _y;
				private float _width;
				private float _height;
				/// <summary>
				/// Angles are passed through to the drawing area unchanged; no range is enforced.
				/// </summary>
				private float _startAngle;
				private float _endAngle;


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public Arc() : this(0, 0, 0, 0, 0, 0)
				{
								// Sets the type after the chained constructor has run.
								_type = ElementType.Arc;
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public Arc(float x, float y, float width, float height, float startAngle, float endAngle)
				{
								_x = x;
								_y = y;
								_width = width;
								_height = height;
								_startAngle = startAngle;
								_endAngle = endAngle;
								_type = ElementType.Arc;
				}
#endregion


#region Public properties

				/// <summary>
				/// Интерфейс к координате Х.
				/// Iterface to X coordinate.
				/// </summary>
				public float X
				{
								get {
												return _x;
								}
								set {
												_x = value;
								}
				}

				/// <summary>
				/// Интерфейс к координате У.
				/// Iterface to Y coordinate.
				/// </summary>
				public float Y
				{
								get {
												return _y;
								}
								set {
												_y = value;
								}
				}

				/// <summary>
				/// Интерфейс к ширине дуги.
				/// Iterface to width of arc.
				/// </summary>
				public float Width
				{
								get {
												return _width;
								}
								set {
												_width = value;
								}
				}

				/// <summary>
				/// Интерфейс к высоте дуги.
				/// Iterface to height of arc.
				/// </summary>
				public float Height
				{
								get {
												return _height;
								}
								set {
												_height = value;
								}
				}

				/// <summary>
				/// Интерфейс к углу начала дуги.
				/// Iterface to start angle of arc.
				/// </summary>
				public float StartAngle
				{
								get {
												return _startAngle;
								}
								set {
												_startAngle = value;
								}
				}

				/// <summary>
				/// Интерфейс к углу конца дуги.
				/// Iterface to end angle of arc.
				/// </summary>
				public float EndAngle
				{
								get {
												return _endAngle;
								}
								set {
												_endAngle = value;
								}
				}

				/// <summary>
				/// Расположение и размер в контейнере.
				/// Location and size in container.
				/// </summary>
				public override ILocation Location
				{
								 get {
           // A new Location object is built on every read, so changing it does not change the arc.
           return new Location(_x, _y, _width, _height, _rotationAngle, _rotationBase);
								 }
				}
#endregion


#region Public methods

				/// <summary>
				/// Возвращает результат работы процедуры измерения.
				/// Returns measure process result.
				/// </summary>
				/// <param name="composition">Экземпляр представления для операции измерения.Instance of composition for measure process.</param>
				/// <param name="graphics">Графическое устройства. Graphics device.</param>
				/// <param name="flush">Признак необходимости размещения элемента вне зависимости от его размеров. Flag for instantly flush independently from element size.</param>
				/// <param name="flushing">Признак возникновение выброса. Flag of flush.</param>
				/// <returns>Результат работы процедуры измерения. Measure process result.</returns>
				public override Status Measure(Projection.IComposition composition, IGraphics graphics, bool flush, bool flushing)
    {
        // A resumable state machine: the loop continues from the stored _measureState and does
        // nothing once it is already End.
        ArcArea arcArea = null;
        while (_measureState != State.End) {
            switch (_measureState) {
                case State.Start:
                    _freshBreak = false;
                    // Outside a flush, an arc is not placed when no height remains; measuring
                    // still ends with Ok and no area is added.
                    if (!flushing) {
                        if (composition.ResidualHeight <= 0) {
                            _measureState = State.End;
                            break;
                        }
                    }
                    _measureState = State.Create;
                    break;
                case State.Create:
                    arcArea = new ArcArea();
                    // The area spans the whole scene, and the arc's own X and Y are applied at
                    // draw time.
                    arcArea.Parent = composition;
                    arcArea.Arc = this;
                    arcArea.Left = composition.Scene.Left;
                    arcArea.Top = composition.Scene.Top;
                    arcArea.Width = composition.Scene.Width;
                    arcArea.Height = composition.Scene.Height;
                    arcArea.RotationAngle = _rotationAngle;
                    arcArea.RotationBase = _rotationBase;
                    ILocation location = this.Location;
                    // The rotation spot is absolute in the scene. For example, a scene Left of 50
                    // and an arc X of 10 give a spot Left of 60.
                    arcArea.RotationSpot = new RotationSpot(arcArea.Left + location.Left, arcArea.Top + location.Top, location.Width, location.Height);
                    // Called after all the geometry is set so the area's scene reflects the final
                    // values.
                    arcArea.ResetScene();
                    composition.Content.Add(arcArea);
                    _measureState = State.End;
                    break;
            }
        }
        // Always reports Ok; an arc is never split or deferred.
        _measured = true;
        return Status.Ok;
    }

				/// <summary>
				/// Сканирует свойства изменения общих стилей.
				/// Scans for common style modifications.
				/// </summary>
				/// <param name="hash">Хэшированная таблица стилей по глобальным идентификаторам. Hashkeyed styles by global identificators.</param>
				public override void ScanStyles(Hashtable hash)
    {
    }
#endregion
}
#endregion
}
