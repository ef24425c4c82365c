/*
 * Plain data models: a named point with coordinates and a point number, and a position paired with
 * left and right angles.
 */
using System;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace LandXmlInEx.Models;

public class PI
{
   public double X;
   public double Y;
   public double Z;
   public string Name;
   public int PointNumber;

   public PI() {}

   /// <summary>
   /// Element 0 goes to Y and element 1 to X. For example, {"100","200"} gives X=200, Y=100, Z=0. A
   /// one-element array throws, and an array of more than three leaves X, Y and Z at zero.
   /// </summary>
   public PI(string[] xyz, string name)
   {
      if (xyz.Count() <= 2)
      {
         X = Convert.ToDouble(xyz[1]);
         Y = Convert.ToDouble(xyz[0]);
         Z = 0.0;
      }
      else if (xyz.Count() == 3)
      {
         X = Convert.ToDouble(xyz[1]);
         Y = Convert.ToDouble(xyz[0]);
         Z = Convert.ToDouble(xyz[2]);
      }
      // A null or empty name becomes "default".
      if (!String.IsNullOrEmpty(name))
         Name = name;
      else
         Name = "default";
   }
}

public struct VectorOfPoint
{
   public Point3d Position { get; set; }
   public double LeftAngle { get; set; }
   public double RightAngle { get; set; }
}
