/*
 * Defines the Primary command. It has the user pick a Civil 3D alignment, turns the alignment's
 * entities into a list of main-point rows and passes them to _Utils.IO.SaveToExcel under a fixed
 * header row. Execute opens a transaction and gets the alignment through
 * _Utils.Window.GetSelectedAlignmentId. SubdivideEntities splits each compound entity into its
 * line, arc and spiral parts. EnumerateMainPoints walks that flat list with running line, arc and
 * spiral counters, which it passes to each MainPoint constructor.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using AlignmentCalc._Windows;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace AlignmentCalc._Commands
{
    public class Primary
    {
        /// <summary>
        /// Static and shared across runs: Execute overwrites the second item with the current
        /// alignment name on every run, so it holds the last selected name.
        /// </summary>
        private static List<string> EntityName { get; set; } = new List<string>() { "線形名", "" };
        private static List<string> ListItemName { get; set; } = new List<string> { "主要点名称", "測点", "累加距離標", "X 座標", "Y 座標", "接線角", "要素長", "始点半径", "終点半径", "パラメータ A" };

        [CommandMethod("Primary")]
        public static void Execute()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            var ciDoc = CivilApplication.ActiveDocument;
            var edt = doc.Editor;
            

            using (Transaction tr = doc.Database.TransactionManager.StartTransaction())
            {
                ObjectId alignmentId = _Utils.Window.GetSelectedAlignmentId(ciDoc, edt, tr);
                // When no alignment id comes back, the using block disposes the transaction
                // without committing, and nothing is written.
                if (alignmentId == ObjectId.Null)
                {
                    return;
                }

                Alignment alignment = tr.GetObject(alignmentId, OpenMode.ForRead) as Alignment;
                double stationIndexIncrement = alignment.StationIndexIncrement;
                StationEquationCollection stationEquationCol = alignment.StationEquations;
                // Entities are sorted by start station so that the counters, the first-element
                // step and the last-element step in EnumerateMainPoints follow the alignment from
                // start to end.
                List<MainPoint> mainPointList = EnumerateMainPoints(
                    SubdivideEntities(
                        from item in alignment.Entities.Cast<AlignmentCurve>() orderby item.StartStation select item
                        ),
                    stationIndexIncrement,
                    stationEquationCol
                    );

                EntityName[1] = alignment.Name;

                _Utils.IO.SaveToExcel(
                    title: "線形主要点",
                    entityName: EntityName,
                    header: ListItemName,
                    body: mainPointList
                    );

                tr.Commit();
            }

        }

        /// <summary>
        /// Flattens the alignment into Line, Arc and Spiral parts in their station order, mixing
        /// whole entities and sub-entities in one object list.
        /// </summary>
        private static List<object> SubdivideEntities(IEnumerable<AlignmentEntity> entityCol)
        {
            var ret = new List<object>();

            foreach (AlignmentCurve item in entityCol)
            {
                switch (item.EntityType)
                {
                    case AlignmentEntityType.Line:
                    case AlignmentEntityType.Arc:
                    case AlignmentEntityType.Spiral:
                        ret.Add(item);
                        break;
                    case AlignmentEntityType.SpiralCurveSpiral:
                    case AlignmentEntityType.SpiralCurve:
                    case AlignmentEntityType.CurveSpiral:
                        // Each part is read inside its own try, so a part whose property access
                        // throws is skipped and the remaining parts are still added.
                        var SCS = item as AlignmentSCS;
                        try { ret.Add(SCS.SpiralIn); } catch { }
                        try { ret.Add(SCS.Arc); } catch { }
                        try { ret.Add(SCS.SpiralOut); } catch { }
                        break;
                    case AlignmentEntityType.SpiralSpiralCurveSpiralSpiral:
                    case AlignmentEntityType.SpiralSpiralCurve:
                    case AlignmentEntityType.CurveSpiralSpiral:
                        var SSCSS = item as AlignmentSSCSS;
                        try { ret.Add(SSCSS.Spiral1); } catch { }
                        try { ret.Add(SSCSS.Spiral2); } catch { }
                        try { ret.Add(SSCSS.Arc); } catch { }
                        try { ret.Add(SSCSS.Spiral3); } catch { }
                        try { ret.Add(SSCSS.Spiral4); } catch { }
                        break;
                    case AlignmentEntityType.SpiralLineSpiral:
                    case AlignmentEntityType.SpiralLine:
                    case AlignmentEntityType.LineSpiral:
                    case AlignmentEntityType.SpiralSpiral:
                        var STS = item as AlignmentSTS;
                        try { ret.Add(STS.SpiralIn); } catch { }
                        try { ret.Add(STS.Tangent); } catch { }
                        try { ret.Add(STS.SpiralOut); } catch { }
                        break;
                    default:
                        // Throwing here ends the command before anything is saved, and the
                        // transaction is disposed without a commit.
                        throw new NotImplementedException("Line, Arc, Spiral, SCS, SC, CS, SSCSS, SSC, CSS, STS, ST, TS, SS 以外を含む線形には対応していません。");
                }
            }

            return ret;
        }

        /// <summary>
        /// Builds the main-point list in entity order. Entities are dispatched by runtime type
        /// name, so whole entities and sub-entities of the same kind share a branch, and any other
        /// type adds nothing.
        /// </summary>
        private static List<MainPoint> EnumerateMainPoints(List<object> subdividedEntityCol, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            var ret = new List<MainPoint>();
            var countLine = 0;
            var countArc = 0;
            var countSpiral = 0;

            foreach ((object entity, int index) in subdividedEntityCol.Select((entity, index) => (entity, index)))
            {
                switch (entity.GetType().Name)
                {
                    case "AlignmentLine":
                    case "AlignmentSubEntityLine":
                        ret.Add(new MainPointLine(entity, countLine, countSpiral, stationIndexIncrement, stationEquationCol));
                        countLine++;
                        break;
                    case "AlignmentArc":
                    case "AlignmentSubEntityArc":
                        ret.Add(new MainPointArc(entity, countArc, stationIndexIncrement, stationEquationCol));
                        countArc++;
                        break;
                    case "AlignmentSpiral":
                    case "AlignmentSubEntitySpiral":
                        // The spiral counter is adjusted by MainPointSpiral both before and after
                        // construction, rather than simply incremented as the line and arc
                        // counters are.
                        countSpiral = MainPointSpiral.GetSpiralIndexBeforeAdd(entity, countSpiral);
                        ret.Add(new MainPointSpiral(entity, countSpiral, stationIndexIncrement, stationEquationCol));
                        countSpiral = MainPointSpiral.GetSpiralIndexAfterAdd(entity, countSpiral);
                        break;
                    default:
                        break;
                }

                // After the first element, every counter advances by one. For Line, Arc, Line: the
                // first Line uses countLine 0, then countLine becomes 2 and countArc becomes 1.
                // The Arc uses 1, and the second Line uses 2.
                if (index == 0)
                {
                    countLine++;
                    countArc++;
                    countSpiral++;
                }

                // The final element adds a second MainPoint, built with -1 in place of its count.
                // With a single-element list, both this branch and the first-element branch run
                // for the same element.
                if (index == subdividedEntityCol.Count - 1)
                {
                    switch (entity.GetType().Name)
                    {
                        case "AlignmentLine":
                        case "AlignmentSubEntityLine":
                            ret.Add(new MainPointLine(entity, -1, countSpiral, stationIndexIncrement, stationEquationCol));
                            break;
                        case "AlignmentArc":
                        case "AlignmentSubEntityArc":
                            ret.Add(new MainPointArc(entity, -1 , stationIndexIncrement, stationEquationCol));
                            break;
                        case "AlignmentSpiral":
                        case "AlignmentSubEntitySpiral":
                            ret.Add(new MainPointSpiral(entity, -1, stationIndexIncrement, stationEquationCol));
                            break;
                        default:
                            break;
                    }
                }
            }
            return ret;
        }
    }
}
