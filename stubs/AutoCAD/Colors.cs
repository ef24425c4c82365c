// Stand-in for Autodesk.AutoCAD.Colors (AcDbMgd): ACI, by-layer, by-block and true colours.
using System;

namespace Autodesk.AutoCAD.Colors
{
    public enum ColorMethod { ByLayer = 192, ByBlock = 193, ByColor = 194, ByAci = 195, ByPen = 196, Foreground = 197, LayerOff = 198, LayerFrozen = 199, None = 200 }

    public sealed class Color
    {
        public ColorMethod ColorMethod { get; private set; }
        public short ColorIndex { get; private set; }
        public byte Red { get; private set; }
        public byte Green { get; private set; }
        public byte Blue { get; private set; }

        public static Color FromColorIndex(ColorMethod method, short index)
        {
            var c = new Color { ColorMethod = method, ColorIndex = index };
            if (method == ColorMethod.ByLayer) c.ColorIndex = 256;
            if (method == ColorMethod.ByBlock) c.ColorIndex = 0;
            return c;
        }
        public static Color FromRgb(byte r, byte g, byte b) => new Color { ColorMethod = ColorMethod.ByColor, ColorIndex = -1, Red = r, Green = g, Blue = b };
        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        public bool IsByColor => ColorMethod == ColorMethod.ByColor;
        public EntityColor EntityColor => new EntityColor(ColorMethod, ColorIndex);
        /// <summary>"256" by layer, "0" by block, the ACI number, or "r,g,b".</summary>
        public override string ToString() => IsByColor ? $"{Red},{Green},{Blue}" : ColorIndex.ToString();
        public static Color Parse(string s)
        {
            var parts = s.Split(',');
            if (parts.Length == 3) return FromRgb(byte.Parse(parts[0]), byte.Parse(parts[1]), byte.Parse(parts[2]));
            short i = short.Parse(s);
            return i == 256 ? FromColorIndex(ColorMethod.ByLayer, 256) : i == 0 ? FromColorIndex(ColorMethod.ByBlock, 0) : FromColorIndex(ColorMethod.ByAci, i);
        }
        public override bool Equals(object obj) => obj is Color c && c.ToString() == ToString();
        public override int GetHashCode() => ToString().GetHashCode();
    }

    public struct EntityColor
    {
        public EntityColor(ColorMethod method, short index) { ColorMethod = method; ColorIndex = index; }
        /// <summary>
        /// The red, green and blue arguments are dropped in this stub, unlike AutoCAD's
        /// EntityColor, which keeps them.
        /// </summary>
        public EntityColor(byte r, byte g, byte b) { ColorMethod = ColorMethod.ByColor; ColorIndex = -1; }
        public ColorMethod ColorMethod { get; }
        public short ColorIndex { get; }
    }
}
