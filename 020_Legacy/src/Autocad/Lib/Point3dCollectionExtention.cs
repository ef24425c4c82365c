/*
 * Adds list-style helpers to Point3dCollection: duplicate removal, appending, reversal, first and
 * last access, extent queries, filtering and averaging. Most queries copy the collection into a
 * List<Point3d> through ToList and then use LINQ. The private FindMin and FindMax helpers return
 * the point that holds an extreme coordinate.
 */
using Autodesk.AutoCAD.Geometry;

using System;
using System.Collections.Generic;
using System.Linq;

namespace Legacy.Autocad.Lib
{
    public static class Point3dCollectionExtention
    {
        /// <summary>
        /// Removes repeated points in place and keeps the first occurrence of each in its original
        /// order. Each point is checked against the points already kept, so the cost grows with the
        /// square of the count.
        /// </summary>
        public static void Normalize(this Point3dCollection self)
        {
            if (self.Count > 0)
            {
                // The points are copied before Clear, because after Clear the loop would have
                // nothing left to read.
                var arryList = new Point3dCollection(self.ToList().ToArray());

                self.Clear();

                foreach (var pt in arryList)
                {
                    if (!self.Contains((Point3d)pt))
                    {
                        self.Add((Point3d)pt);
                    }
                }
            }
        }

        public static void AddRange(this Point3dCollection self, Point3dCollection other)
        {
            foreach (var pt in other)
            {
                self.Add((Point3d)pt);
            }
        }

        /// <summary>
        /// Builds a new collection in reverse order and leaves self unchanged.
        /// </summary>
        public static Point3dCollection Reverse(this Point3dCollection self)
        {
            var retPts = new Point3dCollection();

            for (int i = self.Count - 1; i >= 0; i--)
            {
                retPts.Add(self[i]);
            }

            return retPts;
        }

        /// <summary>
        /// Throws IndexOutOfRangeException on an empty collection. FirstOrDefault returns
        /// default(Point3d) instead, which is the origin.
        /// </summary>
        public static Point3d First(this Point3dCollection self)
        {
            if (self.Count > 0)
            {
                return self[0];
            }
            else
            {
                throw new IndexOutOfRangeException();
            }
        }

        public static Point3d FirstOrDefault(this Point3dCollection self)
        {
            return self.Count > 0 ? self[0] : default(Point3d);
        }

        public static Point3d Last(this Point3dCollection self)
        {
            if (self.Count > 0)
            {
                return self[self.Count - 1];
            }
            else
            {
                throw new IndexOutOfRangeException();
            }
        }

        public static Point3d LastOrDefault(this Point3dCollection self)
        {
            return self.Count > 0 ? self[self.Count - 1] : default(Point3d);
        }

        public static List<Point3d> ToList(this Point3dCollection self)
        {
            var list = new List<Point3d>();

            foreach(Point3d p in self)
            {
                list.Add(p);
            }

            return list;
        }

        /// <summary>
        /// On an empty collection First throws InvalidOperationException. The same holds for the
        /// other Min and Max methods.
        /// </summary>
        public static double MinX(this Point3dCollection self)
        {
            return self.ToList().FindMin(c => c.X).X;
        }
        public static double MaxX(this Point3dCollection self)
        {
            return self.ToList().FindMax(c => c.X).X;
        }
        public static double MinY(this Point3dCollection self)
        {
            return self.ToList().FindMin(c => c.Y).Y;
        }
        public static double MaxY(this Point3dCollection self)
        {
            return self.ToList().FindMax(c => c.Y).Y;
        }
        public static double MinZ(this Point3dCollection self)
        {
            return self.ToList().FindMin(c => c.Z).Z;
        }
        public static double MaxZ(this Point3dCollection self)
        {
            return self.ToList().FindMax(c => c.Z).Z;
        }

        /// <summary>
        /// Filters a snapshot list, so later changes to self do not affect the result.
        /// </summary>
        public static IEnumerable<Point3d> Where(this Point3dCollection self, Func<Point3d, bool> predicate)
        {
            return self.ToList().Where(predicate);
        }
        /// <summary>
        /// Averages the points that match predicate. Example: (0,0,0) and (2,4,0) give (1,2,0).
        /// InvalidOperationException is thrown when no point matches.
        /// </summary>
        public static Point3d GetMidPoint(this Point3dCollection self, Func<Point3d, bool> predicate)
        {
            var pts = self.ToList().Where(predicate).ToList();

            if (pts.Count == 0)
            {
                throw new InvalidOperationException();
            }

            double x = 0.0;
            double y = 0.0;
            double z = 0.0;

            pts.ForEach(p => { x += p.X; y += p.Y; z += p.Z; });

            return new Point3d(x / pts.Count, y / pts.Count, z / pts.Count);
        }

        /// <summary>
        /// Returns the earliest element whose key equals the minimum. Min is re-evaluated for each
        /// element tested, which makes the work quadratic.
        /// </summary>
        static TSource FindMin<TSource, TResult>(this IEnumerable<TSource> self, Func<TSource, TResult> selector)
        {
            return self.First(c => selector(c).Equals(self.Min(selector)));
        }
        static TSource FindMax<TSource, TResult>(this IEnumerable<TSource> self, Func<TSource, TResult> selector)
        {
            return self.First(c => selector(c).Equals(self.Max(selector)));
        }
    }
}
