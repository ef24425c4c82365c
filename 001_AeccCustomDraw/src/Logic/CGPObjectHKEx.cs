/*
 * Draws temporary graphics into an AutoCAD WorldDraw from public fields that the caller fills
 * before calling Create. DrawType chooses the shape. With 0, it draws a vertical stroke through
 * Position plus two more strokes picked by CircleType. With 1, it draws a segment from Position to
 * Position1 with one ShowString label above its midpoint and one below. Each entity is built, gets
 * LayerName (if set) and IneColor, is drawn, and is then disposed by its using declaration.
 */
#region

using AeccCustomDraw.Common;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

#endregion

namespace AeccCustomDraw.Logic;

/// <summary>
/// Nothing is validated; for DrawType 1, ShowString must hold at least two elements because indexes
/// 0 and 1 are read directly.
/// </summary>
public class CGPObjectHKEx
{
    public Point3d Position;
    public Point3d Position1;
    public double Length;
    public double Radius;
    public double TextHeight;
    public bool IsLiftUp;

    /// <summary>
    /// Only 0 and 1 produce output; any other value makes Create draw nothing.
    /// </summary>
    public long DrawType;
    /// <summary>
    /// 1 draws both diagonals, 0 draws strokes from the right corners to the centre, 2 from the
    /// left corners; any other value leaves only the vertical stroke.
    /// </summary>
    public long CircleType;
    public string[] ShowString;
    public ushort IneColor;

    public string LayerName;
    private const string StyleNameStandard = "STANDARD";
    private const string StyleSizeStandard = "1000.000";

    public CGPObjectHKEx()
    {
        Radius = 0;
        Length = 0;
        TextHeight = 0;
        // Two empty slots mean DrawType 1 never feeds null contents to MText when the caller sets
        // no labels.
        ShowString = new string[2];
        ShowString[0] = string.Empty;
        ShowString[1] = string.Empty;
        IneColor = 256; //默认随层
        DrawType = 0;
        CircleType = 1; //默认圆圈
        LayerName = string.Empty;
    }

    public void Create(WorldDraw wd)
    {
        // Every point below takes vNormal.Z, which is 1, as its Z, so all geometry lies in the
        // plane Z = 1 whatever Position.Z is.
        var vNormal = new Vector3d(0, 0, 1); //法向量
        if (DrawType == 0)
            CreateDrawTypeIs0(wd, vNormal);
        else if (DrawType == 1)
            CreateDrawTypeIs1(wd, vNormal);
    }

    /// <summary>
    ///     DrawType==0表示 绘制管井交叉点
    /// </summary>
    private void CreateDrawTypeIs0(WorldDraw wd, Vector3d vNormal)
    {
        //管井焦点直线1
        var lineBegin = new Point3d(Position.X, Position.Y + Radius, vNormal.Z);
        // With Position (10,20) and Radius 5, the stroke runs from (10,25) to (10,15).
        var lineEnd = new Point3d(Position.X, Position.Y - Radius, vNormal.Z);
        using var line = new Line(lineBegin, lineEnd);
        if (!string.IsNullOrEmpty(LayerName))
            line.Layer = LayerName;
        line.ColorIndex = IneColor;
        wd.Geometry.Draw(line);
        // The diagonals span the square of half-size Radius centred on Position, so together with
        // the vertical stroke they cross at Position.
        if (CircleType == 1)
        {
            //绘制 + 管井焦点
            lineBegin = new Point3d(Position.X - Radius, Position.Y + Radius, vNormal.Z);
            lineEnd = new Point3d(Position.X + Radius, Position.Y - Radius, vNormal.Z);
            using var line1 = new Line(lineBegin, lineEnd);

            lineBegin = new Point3d(Position.X - Radius, Position.Y - Radius, vNormal.Z);
            lineEnd = new Point3d(Position.X + Radius, Position.Y + Radius, vNormal.Z);
            using var line2 = new Line(lineBegin, lineEnd);

            if (!string.IsNullOrEmpty(LayerName))
            {
                line1.Layer = LayerName;
                line2.Layer = LayerName;
            }

            line1.ColorIndex = IneColor;
            line2.ColorIndex = IneColor;

            wd.Geometry.Draw(line1);
            wd.Geometry.Draw(line2);
        }
        else if (CircleType == 0)
        {
            //绘制从右上角和右下角到中心的线
            lineBegin = new Point3d(Position.X + Radius, Position.Y + Radius, vNormal.Z);
            lineEnd = new Point3d(Position.X, Position.Y, vNormal.Z);
            using var line1 = new Line(lineBegin, lineEnd);

            lineBegin = new Point3d(Position.X + Radius, Position.Y - Radius, vNormal.Z);
            lineEnd = new Point3d(Position.X, Position.Y, vNormal.Z);
            using var line2 = new Line(lineBegin, lineEnd);

            if (!string.IsNullOrEmpty(LayerName))
            {
                line1.Layer = LayerName;
                line2.Layer = LayerName;
            }

            line1.ColorIndex = IneColor;
            line2.ColorIndex = IneColor;

            wd.Geometry.Draw(line1);
            wd.Geometry.Draw(line2);
        }
        else if (CircleType == 2)
        {
            //绘制从左上角和左下角到中心的线
            lineBegin = new Point3d(Position.X - Radius, Position.Y + Radius, vNormal.Z);
            lineEnd = new Point3d(Position.X, Position.Y, vNormal.Z);
            using var line1 = new Line(lineBegin, lineEnd);

            lineBegin = new Point3d(Position.X - Radius, Position.Y - Radius, vNormal.Z);
            lineEnd = new Point3d(Position.X, Position.Y, vNormal.Z);
            using var line2 = new Line(lineBegin, lineEnd);

            if (!string.IsNullOrEmpty(LayerName))
            {
                line1.Layer = LayerName;
                line2.Layer = LayerName;
            }

            line1.ColorIndex = IneColor;
            line2.ColorIndex = IneColor;

            wd.Geometry.Draw(line1);
            wd.Geometry.Draw(line2);
        }
    }

    /// <summary>
    ///     DrawType==1表示 绘制钢筋模型
    /// </summary>
    private void CreateDrawTypeIs1(WorldDraw wd, Vector3d vNormal)
    {
        // dHeight is the vertical size of the extents the helper returns for TextHeight, and it
        // sets the gap between each label and the line.
        var ext = CADCommon.FromAcDbTextStyleAndExtents(StyleSizeStandard, TextHeight);
        double dHeight = ext.MaxPoint.Y - ext.MinPoint.Y;
        var lineBegin = new Point3d(Position.X, Position.Y, vNormal.Z);
        // Only X and Y of both points are used; the label positions below use the midpoint X but
        // always Position.Y.
        var lineEnd = new Point3d(Position1.X, Position1.Y, vNormal.Z);
        using var lineRight = new Line(lineBegin, lineEnd);
        if (!string.IsNullOrEmpty(LayerName))
            lineRight.Layer = LayerName;
        lineRight.ColorIndex = IneColor;
        wd.Geometry.Draw(lineRight);

        //文字
        double textBeginX = (Position.X + Position1.X) / 2;
        // With Position (0,0), Position1 (100,0) and dHeight 3, the upper label anchors at (50,1)
        // and the lower one at (50,-1).
        double textBeginY = Position.Y + dHeight / 3;
        var textPosUp = new Point3d(textBeginX, textBeginY, vNormal.Z);

        using var mTextUp = new MText();
        mTextUp.TextHeight = TextHeight;
        mTextUp.Contents = ShowString[0];
        mTextUp.Location = textPosUp;
        // BottomCenter makes this label extend upward from its point, while TopCenter on the lower
        // label extends it downward, so neither overlaps the line.
        mTextUp.Attachment = AttachmentPoint.BottomCenter;

        textBeginX = (Position.X + Position1.X) / 2;
        textBeginY = Position.Y - dHeight / 3;
        var textPosDown = new Point3d(textBeginX, textBeginY, vNormal.Z);

        using var mTextDown = new MText();
        mTextDown.TextHeight = TextHeight;
        mTextDown.Contents = ShowString[1];
        mTextDown.Location = textPosDown;
        mTextDown.Attachment = AttachmentPoint.TopCenter;
        // The layer is assigned only when LayerName is non-empty; otherwise the entities keep the
        // default layer a new MText has.
        if (!string.IsNullOrEmpty(LayerName))
        {
            mTextUp.Layer = LayerName;
            mTextDown.Layer = LayerName;
        }

        mTextUp.ColorIndex = IneColor;
        mTextDown.ColorIndex = IneColor;

        wd.Geometry.Draw(mTextUp);
        wd.Geometry.Draw(mTextDown);
    }
}
