// Stand-in for Civil 3D's superelevation import from a CSV file
// (SuperelevationCurveCollection.ImportSuperelevationDataFromFile): the file's header names the columns;
// each row is a critical station of the region its first column names, with the station ("123.45m" or
// "1+23.45m") and the eight cross-segment slopes in percent. Rows without a region (the alignment's begin
// and end) make a curve of their own.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class SuperelevationCurveCollection
    {
        static readonly SuperelevationCrossSegmentType[] Columns =
        {
            SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, SuperelevationCrossSegmentType.LeftOutLaneCrossSlope,
            SuperelevationCrossSegmentType.LeftInLaneCrossSlope, SuperelevationCrossSegmentType.LeftInShoulderCrossSlope,
            SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, SuperelevationCrossSegmentType.RightOutLaneCrossSlope,
            SuperelevationCrossSegmentType.RightInLaneCrossSlope, SuperelevationCrossSegmentType.RightInShoulderCrossSlope,
        };

        /// <summary>Reads the file into the alignment's superelevation curves (replacing them when asked).</summary>
        public static void ImportSuperelevationDataFromFile(string filePath, ObjectId alignmentId, bool removeExisting)
        {
            var al = (Alignment)alignmentId.GetObject(OpenMode.ForWrite);
            var lines = File.ReadAllLines(filePath, System.Text.Encoding.GetEncoding("shift_jis")).Where(l => l.Trim().Length > 0).ToList();
            if (lines.Count == 0 || !lines[0].StartsWith("Superelevation Region,Station")) throw new ArgumentException("not a superelevation file: " + filePath);
            if (removeExisting) al.superelevation.Clear();
            var curves = new Dictionary<string, SuperelevationCurve>();
            foreach (var line in lines.Skip(1))
            {
                var f = line.Split(',');
                if (f.Length < 12) throw new FormatException("superelevation row with " + f.Length + " fields: " + line);
                if (!curves.TryGetValue(f[0], out var c))
                {
                    c = new SuperelevationCurve { Name = f[0].Length == 0 ? "" : "Curve." + f[0] };
                    curves[f[0]] = c;
                    al.superelevation.Add(c);
                }
                var cs = new SuperelevationCriticalStation { Station = ParseStation(f[1]) };
                for (int i = 0; i < Columns.Length; i++) cs.SetSlope(Columns[i], double.Parse(f[4 + i].Trim().TrimEnd('%'), CultureInfo.InvariantCulture) / 100);
                cs.SetSlope(SuperelevationCrossSegmentType.SuperLeft, cs.GetSlope(SuperelevationCrossSegmentType.LeftOutLaneCrossSlope));
                cs.SetSlope(SuperelevationCrossSegmentType.SuperRight, cs.GetSlope(SuperelevationCrossSegmentType.RightOutLaneCrossSlope));
                c.stations.Add(cs);
            }
        }

        /// <summary>"123.45m" or "1+23.45m" (the plus form counts hundreds).</summary>
        static double ParseStation(string s) => double.Parse(s.Trim().TrimEnd('m').Replace("+", ""), CultureInfo.InvariantCulture);
    }
}
