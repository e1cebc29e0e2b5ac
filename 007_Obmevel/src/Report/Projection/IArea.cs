/*
 * Declares a positioned rectangle on a page with a parent composition, rotation settings, bounds,
 * decoration (spacings, borders, paddings, background) and three flags. Scene and both offsets are
 * read-only, so they change only through ResetScene, SaveScene and RestoreScene. Draw renders the
 * area onto an IGraphics, and the ClientToView and ViewToClient pairs map coordinates in each
 * direction, either from separate x and y values or from a PointF.
 */
namespace Obmevel.Report.Projection
{
 #region Using directives

 using System.Drawing;

 using Obmevel.Drawing;
 #endregion

 public interface IArea
 {
  IPage Page { get; set; }

  string Name { get; set; }

  IComposition Parent { get; set; }

  float RotationAngle { get; set; }

  RotationBase RotationBase { get; set; }

  IRotationSpot RotationSpot { get; set; }

  float Left { get; set; }

  float Top { get; set; }

  float Width { get; set; }

  float Height { get; set; }

  IScene Scene { get; }

  float LeftOffset { get; }

  float TopOffset { get; }

  ISpacings Spacings { get; set; }

  IBorders Borders { get; set; }

  IPaddings Paddings { get; set; }

  IBackground Background { get; set; }

  bool Empty { get; set; }

  bool AdvancedDraw { get; set; }

  bool Framed { get; set; }

  void ResetScene();
  void SaveScene(IScene scene);
  IScene RestoreScene();

  void Draw(IGraphics graphics);

  PointF ClientToView(float x, float y);
  PointF ClientToView(PointF position);
  PointF ViewToClient(float x, float y);
  PointF ViewToClient(PointF position);
 }
}
