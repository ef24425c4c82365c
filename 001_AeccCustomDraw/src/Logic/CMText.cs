/*
 * Holds the settings of one label and draws it as a temporary MText through a world-draw context.
 * Create builds a new MText from the public fields on each call. It converts the angle from
 * degrees, wraps the string in a Standard font code and maps the alignment code to an attachment
 * point. It then draws the MText straight away, and the object is disposed when the method
 * returns.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using System;

namespace AeccCustomDraw.Logic
{
    public class CMText
    {
        /// <summary>
        /// Keypad-style code from 1 to 9: rows run top, middle, bottom and columns run left,
        /// centre, right; any other value falls back to middle centre.
        /// </summary>
        public byte Align;             
        public string TextString;
        public Point3d Location;
        /// <summary>
        /// Held in degrees; Create converts it to radians.
        /// </summary>
        public double Angle;
        public double TextHeight;
        public string LayerName;
        /// <summary>
        /// Written straight to ColorIndex, so the default 0 means ByBlock.
        /// </summary>
        public ushort Color;
        /// <summary>
        /// The doubled braces become literal braces, so "ABC" turns into {\fStandard;ABC}, an
        /// inline font switch that covers only this text.
        /// </summary>
        public const string fontName = @"{{\fStandard;{0}}}";

        public CMText()
        {
            TextString = "TEXT";
            Angle = 0;
            TextHeight = 1;
            Align = 5;
            LayerName = "";
            Color = 0;
        }

        ~CMText()
        {

        }
        public void Create(WorldDraw wd)
        {
            using MText mtxt = new MText();


            double angle = 0.0;
            // For example, 90 degrees becomes π/2, about 1.5708 radians.
            angle = Angle * Math.PI / 180;

            mtxt.Location = Location;
            mtxt.TextHeight = TextHeight;
            mtxt.Rotation = angle;
            // Braces or backslashes inside TextString are read as MText formatting codes, not
            // printed.
            mtxt.Contents = string.Format(fontName, TextString);
            // For example, Align 7 gives BottomLeft, so Location becomes the lower-left corner of
            // the text.
            switch (Align)
            {
                case 1:
                    mtxt.Attachment = AttachmentPoint.TopLeft;
                    break;
                case 2:
                    mtxt.Attachment = AttachmentPoint.TopCenter;
                    break;
                case 3:
                    mtxt.Attachment = AttachmentPoint.TopRight;
                    break;
                case 4:
                    mtxt.Attachment = AttachmentPoint.MiddleLeft;
                    break;
                case 5:
                    mtxt.Attachment = AttachmentPoint.MiddleCenter;
                    break;
                case 6:
                    mtxt.Attachment = AttachmentPoint.MiddleRight;
                    break;
                case 7:
                    mtxt.Attachment = AttachmentPoint.BottomLeft;
                    break;
                case 8:
                    mtxt.Attachment = AttachmentPoint.BottomCenter;
                    break;
                case 9:
                    mtxt.Attachment = AttachmentPoint.BottomRight;
                    break;
                default:
                    mtxt.Attachment = AttachmentPoint.MiddleCenter;//默认居中
                    break;
            }

            // A null or empty name leaves the MText on its default layer.
            if (!string.IsNullOrEmpty(LayerName))
            {
                mtxt.Layer = LayerName;
            }
            mtxt.ColorIndex = Color;
            // The MText must be drawn here, because the using declaration disposes it when the
            // method returns.
            wd.Geometry.Draw(mtxt);

        }
    }
}
